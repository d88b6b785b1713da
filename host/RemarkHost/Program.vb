''' <summary>
''' Does the part of the suite's main program for the hosted parts: one command a job.
''' Usage: RemarkHost [--serial S] [--code C] command [arguments]
''' </summary>
Module Program

    ''' <summary>The serial number and authentication code handed to each Authenticate call.</summary>
    Public Serial As String = ""
    Public Code As String = ""

    Private ReadOnly Commands As New SortedDictionary(Of String, Func(Of String(), Integer))(StringComparer.OrdinalIgnoreCase)

    Public Sub Add(name As String, run As Func(Of String(), Integer))
        Commands(name) = run
    End Sub

    Function Main(args As String()) As Integer
        ' Each part adds its commands here.
        ImageCommands.Register()
        NormeRaCommands.Register()
        IOUtilsCommands.Register()
        UtilityCommands.Register()
        XLSIo14Commands.Register()
        IOCommands.Register()
        LocalizationCommands.Register()
        CloudVisionCommands.Register()
        AnswerKeyCommands.Register()
        TemplateCommands.Register()
        OverprintCommands.Register()
        SPSSCommands.Register()
        AnswerKey45Commands.Register()
        ExamCsvCommands.Register()
        FillableFormCommands.Register()
        TemplateInteropCommands.Register()
        DataValidationCommands.Register()
        ExcelReportCommands.Register()
        ScannerCommands.Register()
        LicensingCommands.Register()
        SendCommands.Register()
        FtpUtilityCommands.Register()
        Excel36Commands.Register()

        Dim rest As New List(Of String)(args)
        While rest.Count >= 2 AndAlso rest(0).StartsWith("--")
            Select Case rest(0)
                Case "--serial" : Serial = rest(1)
                Case "--code" : Code = rest(1)
            End Select
            rest.RemoveRange(0, 2)
        End While
        If rest.Count = 0 OrElse Not Commands.ContainsKey(rest(0)) Then
            Console.WriteLine("Usage: RemarkHost [--serial S] [--code C] command [arguments]")
            Console.WriteLine("Commands: " & String.Join(", ", Commands.Keys))
            Return 2
        End If
        Try
            Return Commands(rest(0))(rest.Skip(1).ToArray())
        Catch ex As Exception
            Console.WriteLine("Failed: " & ex.ToString())
            Return 1
        End Try
    End Function

End Module
