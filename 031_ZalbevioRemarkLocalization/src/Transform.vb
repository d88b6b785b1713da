' Rewrites VB6 source files and report scripts in place, wrapping translatable string literals in
' LoadString calls on a fixed object. A solution file leads to its projects, and each project
' leads to its form, user control, module and class files. Each file's code then goes line by line
' through TransformVBCode, which tracks 'VBLM directives and procedure boundaries, while
' TransformLine rewrites the literals of a single line. Output goes first to a temporary file,
' which is copied over the original only when at least one literal changed. Change counts add up
' from line to file to project to solution.
Imports System.IO

Module Transform

    ''' <summary>
    ''' Transforms the Visual Basic 6 solution's constituent projects by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="solutionFile">The origin .sln file's path.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6Solution(solutionFile As String) As Integer
        Return TransformVB6Solution(New FileInfo(solutionFile))
    End Function

    ''' <summary>
    ''' Transforms the Visual Basic 6 solution's constituent projects by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="solutionFileInfo">The origin .sln file.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6Solution(solutionFileInfo As FileInfo) As Integer

        Try

            If solutionFileInfo Is Nothing Then Throw New ArgumentNullException(NameOf(solutionFileInfo))
            If Not solutionFileInfo.Exists Then Throw New InvalidOperationException("The specified VB6 solution file does not exist: " & solutionFileInfo.FullName)

            ' Project paths in the solution are relative to the .sln file's folder. GetFullPath
            ' turns the combined path into an absolute one.
            Dim directory As String = solutionFileInfo.Directory.FullName
            Dim changes As Integer

            Using fs As FileStream = solutionFileInfo.OpenRead

                Using sr As New StreamReader(fs)

                    Do Until sr.EndOfStream

                        Dim line As String = sr.ReadLine

                        If Not String.IsNullOrWhiteSpace(line) Then

                            ' Any line containing "Project=" qualifies, and the text after the
                            ' first "=" is taken as the project path.
                            If line.Contains("Project=") Then

                                Dim projectFullName As String = line.Substring(line.IndexOf("=") + 1)
                                Dim projectFile As String = Path.GetFullPath(Path.Combine(directory, projectFullName))

                                changes += TransformVB6Project(projectFile)

                            End If

                        End If

                    Loop

                End Using

            End Using

            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Transforms the Visual Basic 6 project's constituent files by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="projectFile">The origin .vbp file's path.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6Project(projectFile As String) As Integer
        Return TransformVB6Project(New FileInfo(projectFile))
    End Function

    ''' <summary>
    ''' Transforms the Visual Basic 6 project's constituent files by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="projectFileInfo">The origin .vbp file.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6Project(projectFileInfo As FileInfo) As Integer

        Try

            If projectFileInfo Is Nothing Then Throw New ArgumentNullException(NameOf(projectFileInfo))
            If Not projectFileInfo.Exists Then Throw New InvalidOperationException("The specified VB6 project file does not exist: " & projectFileInfo.FullName)

            Dim directory As String = projectFileInfo.Directory.FullName
            Dim changes As Integer

            Using fs As FileStream = projectFileInfo.OpenRead

                Using sr As New StreamReader(fs)

                    Do Until sr.EndOfStream

                        Dim line As String = sr.ReadLine

                        If Not String.IsNullOrWhiteSpace(line) Then

                            Select Case True

                                ' Form and UserControl entries hold a bare relative path right
                                ' after the "=".
                                Case line.StartsWith("Form="), line.StartsWith("UserControl=")
                                    Dim formFileName As String = line.Substring(line.IndexOf("=") + 1)
                                    Dim formFile As String = Path.GetFullPath(Path.Combine(directory, formFileName))

                                    changes += TransformVB6File(formFile)

                                ' Module and Class entries have the form name; path, so the path
                                ' starts two characters past the semicolon: "Module=Helpers;
                                ' Helpers.bas" gives "Helpers.bas".
                                Case line.StartsWith("Module="), line.StartsWith("Class=")
                                    Dim modFileName As String = line.Substring(line.IndexOf(";") + 2)
                                    Dim modFile As String = Path.GetFullPath(Path.Combine(directory, modFileName))

                                    changes += TransformVB6File(modFile)

                            End Select


                        End If

                    Loop

                End Using

            End Using

            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Transforms the Visual Basic 6 file by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="file">The origin VB6 file's path.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6File(file As String) As Integer
        Return TransformVB6File(New FileInfo(file))
    End Function

    ''' <summary>
    ''' Transforms the Visual Basic 6 file by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="sourceFileInfo">The origin VB6 file.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformVB6File(sourceFileInfo As FileInfo) As Integer

        Try

            ' The object whose LoadString call wraps each literal. TransformLine also uses it to
            ' recognise lines that are already converted.
            Const transformObjectName As String = "oError"

            ' The rewritten copy goes to this temp file, and the source stays untouched unless at
            ' least one literal changes.
            Dim tempFileInfo As New FileInfo(Path.GetTempFileName)
            Dim changes As Integer
            Dim isClass As Boolean

            Using fs As FileStream = sourceFileInfo.OpenRead

                ' Reading and writing with the same Encoding.Default keeps the ANSI bytes of VB6
                ' files unchanged on lines that are not rewritten.
                Using sr As New StreamReader(fs, Text.Encoding.Default)

                    Using fs2 As FileStream = tempFileInfo.OpenWrite

                        Using sw As New StreamWriter(fs2, Text.Encoding.Default)

                            Do Until sr.EndOfStream

                                Dim line As String = sr.ReadLine

                                ' Header lines such as form layout are copied unchanged until the
                                ' code section begins.
                                sw.WriteLine(line)

                                ' The first "Attribute VB_Name =" line ends the header.
                                ' TransformVBCode then reads the rest of the stream and writes
                                ' every line itself, so this loop must stop right after.
                                If (Not String.IsNullOrWhiteSpace(line)) AndAlso (line.StartsWith("Attribute VB_Name =")) Then isClass = True

                                If isClass Then

                                    changes = TransformVBCode(sr, sw, transformObjectName)

                                    Exit Do

                                End If

                            Loop

                        End Using

                    End Using

                End Using

            End Using

            ' A file with no "Attribute VB_Name =" line, or with no converted literal, is left as
            ' it was.
            If changes > 0 Then

                tempFileInfo.CopyTo(sourceFileInfo.FullName, True)

            End If

            tempFileInfo.Delete()

            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Copies lines from streamReader to streamWriter, rewriting literals, until the stream ends or
    ''' a "&lt;/Script&gt;" line outside a comment appears. scriptOn goes false after 'VBLM OFF and
    ''' comes back at the next procedure boundary. autoTransformEnabled goes false after 'VBLM OFF!
    ''' and comes back only with 'VBLM ON. Ordinary lines are converted only while both flags are
    ''' true. Returns the number of literals replaced.
    ''' </summary>
    Private Function TransformVBCode(streamReader As StreamReader, streamWriter As StreamWriter, Optional transformObjectName As String = "oError") As Integer

        Try

            Dim scriptOn As Boolean = True
            Dim autoTransformEnabled As Boolean = True

            Dim changes As Integer

            Do Until streamReader.EndOfStream

                Dim line As String = streamReader.ReadLine

                If Not String.IsNullOrEmpty(line) Then

                    ' The first apostrophe is treated as the comment start. A keyword counts only
                    ' when it comes before that position or the line has no apostrophe.
                    Dim commentPosition As Integer = line.IndexOf("'")

                    ' Select Case True takes the first case that matches, so GET=, SKIP= and OFF!
                    ' must be tested before the shorter directives they begin with.
                    Select Case True

                        ' The closing line is written here because Exit Do skips the WriteLine at
                        ' the end of the loop. Control then returns to TransformReport, which
                        ' copies the rest of the file.
                        Case (line.Contains("</Script>")) AndAlso ((commentPosition < 0) OrElse (commentPosition > line.IndexOf("</Script>")))

                            streamWriter.WriteLine(line)

                            Exit Do

                        ' Declare statements, Attribute lines and CDATA openers are written
                        ' unchanged, even when they also carry a VBLM directive, because these
                        ' cases are tested first.
                        Case (line.Contains(" Declare ")) AndAlso ((commentPosition < 0) OrElse (commentPosition > line.IndexOf(" Declare ")))

                            ' ignore

                        Case (line.StartsWith("Attribute ")) AndAlso ((commentPosition < 0) OrElse (commentPosition > line.IndexOf("Attribute ")))

                            ' ignore

                        Case (line.StartsWith("<![CDATA[")) AndAlso ((commentPosition < 0) OrElse (commentPosition > line.IndexOf("<![CDATA[")))

                            ' ignore

                        Case line.Contains("'VBLM GET=")

                            ' While automatic conversion is active, the GET list adds nothing and
                            ' the whole line is converted. Otherwise only the listed item numbers
                            ' are converted.
                            If scriptOn AndAlso autoTransformEnabled Then

                                changes += TransformLine(line, Nothing, Nothing, transformObjectName)

                            Else

                                Dim getPattern As HashSet(Of Integer) = Common.GetPattern(line, "'VBLM GET=")

                                changes += TransformLine(line, Nothing, getPattern, transformObjectName)

                            End If

                        ' A GET directive with no list converts the whole line even after OFF or
                        ' OFF!.
                        Case line.Contains("'VBLM GET") ' just a naked GET

                            changes += TransformLine(line, Nothing, Nothing, transformObjectName)

                        ' Skip lists only apply while both flags are on. Otherwise the line is
                        ' left as it is.
                        Case line.Contains("'VBLM SKIP=")

                            If scriptOn Then

                                If autoTransformEnabled Then

                                    Dim skipPattern As HashSet(Of Integer) = Common.GetPattern(line, "'VBLM SKIP=")

                                    changes += TransformLine(line, skipPattern, Nothing, transformObjectName)

                                End If

                            End If

                        Case line.Contains("'VBLM SKIP")

                            ' ignore line

                        Case line.Contains("'VBLM ON")

                            ' ON is the only directive that restores autoTransformEnabled.
                            scriptOn = True
                            autoTransformEnabled = True

                        Case line.Contains("'VBLM OFF!")

                            autoTransformEnabled = False

                        Case line.Contains("'VBLM OFF")

                            ' Lasts only until the next line that starts or ends a procedure or
                            ' class, handled by the cases below.
                            scriptOn = False

                        ' StartsWith means only "End ..." lines that begin at column one turn
                        ' scripting back on here.
                        Case line.StartsWith("End Function")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf("End Function")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        Case line.StartsWith("End Sub")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf("End Sub")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        Case line.StartsWith("End Property")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf("End Property")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        Case line.StartsWith("End Class")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf("End Class")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        ' Declaration lines containing " Sub ", " Function " or " Property " turn
                        ' scripting back on after OFF. Without a VBLM directive they are never
                        ' converted, so literals in default parameter values stay as they are.
                        Case line.Contains(" Sub ")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf(" Sub ")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        Case line.Contains(" Function ")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf(" Function ")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        Case line.Contains(" Property ")

                            If Not scriptOn Then

                                Dim pos As Integer = line.IndexOf(" Property ")

                                If (commentPosition < 0) OrElse (commentPosition > pos) Then

                                    scriptOn = True

                                End If

                            End If

                        ' Ordinary code is converted only while neither OFF nor OFF! is in effect.
                        Case Else

                            If scriptOn AndAlso autoTransformEnabled Then

                                changes += TransformLine(line, Nothing, Nothing, transformObjectName)

                            End If

                    End Select

                End If

                ' Every line except the closing script line is written here, rewritten or not, and
                ' empty lines are included.
                streamWriter.WriteLine(line)

            Loop

            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Rewrites line in place (ByRef), replacing each eligible double-quoted literal with
    ''' objectName.LoadString("literal"), and returns the number replaced. Item numbers start at 1
    ''' and count the non-blank literals before any comment. skipPattern excludes the numbers it
    ''' lists, and getPattern keeps only the numbers it lists.
    ''' </summary>
    Private Function TransformLine(ByRef line As String, Optional skipPattern As HashSet(Of Integer) = Nothing, Optional getPattern As HashSet(Of Integer) = Nothing, Optional objectName As String = "oError") As Integer

        Try

            Dim loadStringOpening As String = objectName & ".LoadString("
            Dim replacementPattern As String = objectName & ".LoadString(""{0}"")"

            ' A line that already holds a LoadString call on this object is returned unchanged, so
            ' running the tool again does not wrap literals twice.
            If line.Contains(loadStringOpening) Then Return 0 ' no changes

            ' Doubled quotes, VB's escaped quote or empty literal, are hidden as vertical tabs so
            ' the quote scanner does not treat them as delimiters. For example, "Say ""hi""" stays
            ' one item.
            Dim tempLine As String = line.Replace("""""", vbVerticalTab) ' protect replacing empty strings
            Dim nextItemPosition As Integer

            Dim openerPos As Integer
            Dim closerPos As Integer

            Dim changes As Integer
            Dim itemNumber As Integer

            ' The scan stops when nextItemPosition turns negative or when a literal is found
            ' inside a comment.
            Do Until nextItemPosition < 0

                Dim searchPosition As Integer = nextItemPosition
                Dim item As String = Common.GetItemFromString(tempLine, nextItemPosition, """", """", openerPos, closerPos)

                ' Blank literals are neither converted nor counted in itemNumber.
                If Not String.IsNullOrWhiteSpace(item) Then

                    ' is the item within a comment?
                    Dim commentLocation As Integer = Common.GetCommentDirectiveLocation(tempLine, searchPosition, openerPos, closerPos)

                    ' A comment marker before the literal's opening quote means this literal and
                    ' everything after it are comment text.
                    If (commentLocation >= 0) AndAlso (commentLocation < openerPos) Then

                        Exit Do

                    End If

                    ' Untranslatable and skipped literals still take a number, so directive
                    ' numbers match the literal's position on the line.
                    itemNumber += 1

                    If (skipPattern IsNot Nothing) AndAlso skipPattern.Contains(itemNumber) Then

                        ' ignore this item

                    ElseIf (getPattern IsNot Nothing) AndAlso Not getPattern.Contains(itemNumber) Then

                        ' ignore this item

                    Else

                        If Common.IsTranslatable(item) Then

                            Dim replacement As String = String.Format(replacementPattern, item)

                            ' The slice from the opening quote to the closing quote, both
                            ' included, is replaced by the LoadString call.
                            tempLine = tempLine.Substring(0, openerPos) & replacement & tempLine.Substring(closerPos + 1)

                            commentLocation = tempLine.IndexOf("'")

                            ' Shifts the scan past the inserted text. For "Hello" with quotes 6
                            ' apart, the 26-character replacement moves it by 26 - 6 - 1 = 19.
                            nextItemPosition += (replacement.Length - (closerPos - openerPos)) - 1

                            changes += 1

                        End If

                    End If

                End If

            Loop

            ' unprotect empty strings
            line = tempLine.Replace(vbVerticalTab, """""")

            If changes > 0 Then

                If line.Contains(" Const ") Then
                    line = "TODO=" & line
                End If

            End If


            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Transforms the Crystal Reports native format or Remark XML file by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="file">The origin .rpt or .xml file's path.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformReport(file As String) As Integer
        Return TransformReport(New FileInfo(file))
    End Function

    ''' <summary>
    ''' Transforms the Crystal Reports native format or Remark XML file by changing or adding localization methods calls in place of hard coded strings.
    ''' </summary>
    ''' <param name="sourceFileInfo">The origin .rpt or .xml file.</param>
    ''' <returns>The number of string references changed or added.</returns>
    Public Function TransformReport(sourceFileInfo As FileInfo) As Integer

        Try

            ' Report scripts call LoadString on this object instead of the VB6 one.
            Const transformObjectName As String = "ReportScript"

            Dim tempFileInfo As New FileInfo(Path.GetTempFileName)
            Dim changes As Integer
            Dim isScript As Boolean

            Using fs As FileStream = sourceFileInfo.OpenRead

                ' Unlike TransformVB6File, the report is read and written with the StreamReader
                ' and StreamWriter default encodings.
                Using sr As New StreamReader(fs)

                    Using fs2 As FileStream = tempFileInfo.OpenWrite

                        Using sw As New StreamWriter(fs2)

                            Do Until sr.EndOfStream

                                Dim line As String = sr.ReadLine

                                sw.WriteLine(line)

                                ' The "<Script>" line itself is copied first, and the following
                                ' lines go to TransformVBCode.
                                If (Not String.IsNullOrWhiteSpace(line)) AndAlso (line.Contains("<Script>")) Then isScript = True

                                If isScript Then

                                    ' TransformVBCode returns after writing "</Script>". Resetting
                                    ' isScript lets this loop go on copying and then pick up any
                                    ' later script block, adding up the changes from all blocks.
                                    changes += TransformVBCode(sr, sw, transformObjectName)
                                    isScript = False

                                End If

                            Loop

                        End Using

                    End Using

                End Using

            End Using

            ' The report is overwritten only when some literal changed, and the temp file is
            ' deleted either way.
            If changes > 0 Then

                tempFileInfo.CopyTo(sourceFileInfo.FullName, True)

            End If

            tempFileInfo.Delete()

            Return changes

        Catch ex As Exception
            Throw

        End Try

    End Function

End Module
