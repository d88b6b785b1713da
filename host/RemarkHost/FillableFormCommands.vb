''' <summary>
''' 029: the COM Utility that turns a template into a fillable PDF, created the way the main
''' program creates it. It reads the template behind Template's licence gate and has no
''' Authenticate of its own, so here the job ends at the gate's refusal.
''' </summary>
Module FillableFormCommands

    Sub Register()
        ' fillable-generate <template.omr> <out.pdf> [base.pdf]: writes the fillable PDF, over
        ' base.pdf when it has the template's page count.
        Add("fillable-generate", Function(a)
                                     Dim utility As New Zalbevio.Remark.Office.Fillable.Form.Interop.Utility()
                                     Dim used As Boolean
                                     Dim written As String = utility.Generate(a(0), If(a.Length > 2, a(2), String.Empty), a(1), used)
                                     Console.WriteLine("Wrote {0}{1}", written, If(used, " over " & a(2), ""))
                                     Return 0
                                 End Function)
    End Sub

End Module
