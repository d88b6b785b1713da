''' <summary>051: the same Excel and text jobs through Excel12 and Text12, and the CRM export.</summary>
Module IOCommands

    Sub Register()
        XLSIo14Commands.RegisterSpreadsheet("12", Function() New Zalbevio.Remark.IO.Excel12(), Function() New Zalbevio.Remark.IO.Text12())
        ' crm-save <input.csv> <out.csv>: the first column is the respondent ID, the others answers.
        Add("crm-save", Function(a) XLSIo14Commands.SaveGrid(New Zalbevio.Remark.IO.CRMEducational12(), a(0), a(1), 0))
    End Sub

End Module
