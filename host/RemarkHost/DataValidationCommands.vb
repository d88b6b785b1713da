Imports Zalbevio.Remark.Data.Validation
Imports Zalbevio.Remark.TemplateInterop

''' <summary>
''' 003: edit a validation profile in the rule editor window, and validate one record (one data
''' value and one flags value per template question) against a profile. The template is opened
''' through OfficeTemplate and authenticated with --serial/--code first.
''' </summary>
Module DataValidationCommands

    Sub Register()
        ' validation-edit <template.omr> [profile.json]
        Add("validation-edit", Function(a)
                                   Dim ot = OpenOfficeTemplate(a(0))
                                   If ot Is Nothing Then Return 1
                                   Dim editor As New Editor()
                                   editor.Show(ot, If(a.Length > 1, a(1), ""))
                                   Console.WriteLine("Profile: {0}; run on exit: {1}", editor.ActiveProfileName, editor.AutoRunProfileOnExit)
                                   Return 0
                               End Function)
        ' validation-run <template.omr> <profile.json> <data, tab separated> <flags, tab separated>
        Add("validation-run", Function(a)
                                  Dim ot = OpenOfficeTemplate(a(0))
                                  If ot Is Nothing Then Return 1
                                  Dim v As New Validator()
                                  Dim compatibility As Validator.ProfileCompatibility
                                  v.Initialize(ot, a(1), compatibility)
                                  Dim data As String() = a(2).Split(ControlChars.Tab), flags As String() = a(3).Split(ControlChars.Tab)
                                  Dim changed As Boolean = v.Validate(data, flags)
                                  Console.WriteLine("Profile {0}; changed: {1}", compatibility, changed)
                                  Console.WriteLine("Data:  " & String.Join(" | ", data))
                                  Console.WriteLine("Flags: " & String.Join(" | ", flags))
                                  Return 0
                              End Function)
    End Sub

    ''' <summary>An OfficeTemplate authenticated with the command line's serial and code and read, or Nothing.</summary>
    Private Function OpenOfficeTemplate(file As String) As OfficeTemplate
        Dim ot As New OfficeTemplate()
        If Not ot.Authenticate(Program.Serial, Program.Code) Then
            Console.WriteLine("Template not authenticated: " & If(ot.AuthenticationStatus = "", "a serial number of 8 and a code of 32 characters are needed.", ot.AuthenticationStatus))
            Return Nothing
        End If
        ot.Read(file)
        Return ot
    End Function

End Module
