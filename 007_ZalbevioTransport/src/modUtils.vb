Imports System.Text.RegularExpressions

Module modUtils

    ''' <summary>
    ''' A module-level field, so one Font reference is shared by all code in the assembly.
    ''' </summary>
    Friend oFont As Drawing.Font

#Region "UTILITY FUNCTIONS"

    ''' <summary>
    ''' Get a uinque filename in the user temp directory to avoid collision in the event multiple processes are running concurrently
    ''' </summary>
    ''' <param name="sBaseName"></param>
    ''' <param name="sExtension"></param>
    ''' <param name="sDir">Optional directory</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUniqueFileName(Optional ByVal sBaseName As String = Nothing, _
                                          Optional ByVal sExtension As String = Nothing, Optional sDir As String = Nothing) As String
        Try
            ' A null or empty directory falls back to the current user's temp folder.
            If String.IsNullOrEmpty(sDir) Then
                sDir = IO.Path.GetTempPath()
            End If

            Dim sTestName As String
            ' Decided once from the caller's argument. When no extension was given, a new random
            ' one is drawn on each pass of the loop below.
            Dim bGetExtension As Boolean = String.IsNullOrEmpty(sExtension)
            Dim lCtx As Integer = System.Threading.Thread.CurrentContext.ContextID

            ' Len returns 0 for Nothing as well as for "", so either case falls back to the first
            ' five characters of the assembly name.
            If Len(sBaseName) = 0 Then
                sBaseName = Left$(My.Application.Info.AssemblyName, 5)
            End If

            Do
                If bGetExtension Then
                    ' Hex of a number from 0 to 4095 has one to three digits. For example, 2748
                    ' gives ".abc".
                    sExtension = "." & LCase$(Hex(RandomNumber(0, 4095)))
                End If

                ' The candidate name is the base, then the first three hex digits of the context
                ' ID in lower case, then an upper-case hex random number of up to five digits,
                ' then the extension. For example, base "rpt", context 0, random 255 and ".tmp"
                ' give "rpt0FF.tmp". The loop repeats until no file or directory exists with that
                ' name.
                sTestName = IO.Path.Combine(sDir, (sBaseName & LCase$(Left$(Hex(lCtx), 3)) & Hex(RandomNumber(0, 1048575))) & sExtension)

            Loop While (IO.File.Exists(sTestName) Or IO.Directory.Exists(sTestName))
            Return sTestName

        Catch ex As Exception
            ' The new exception has an empty message, so the detail is only in InnerException.
            Throw New Exception(String.Empty, ex)
        End Try
    End Function
    Public Function RandomNumber(ByVal lMinValue As Integer, ByVal lMaxValue As Integer) As Integer

        Try
            ' Reseeds on every call from the clock ticks plus the milliseconds, revision and
            ' build. Rnd returns a value in [0,1), so Int((max-min+1)*Rnd()+min) spans min to max
            ' inclusive. For 0 to 4095 that is Int(4096*r), which is 0 to 4095.
            Randomize(Now.Ticks + Now.Millisecond + My.Application.Info.Version.Revision + My.Application.Info.Version.Build)

            'Generate random value between the MinValue and MaxValue  
            Return CType(Int(((lMaxValue - lMinValue + 1) * Rnd()) + lMinValue), Integer)

        Catch _Exception As Exception
            Throw New Exception(String.Empty, _Exception)
        End Try

    End Function

    Public Function RTFToHTML(ByVal sRichText As String) As String
        Dim _Html As String

        Try
            ' The converter takes its options as "yes"/"no" strings rather than Booleans.
            Dim _Converter As New EasyByte.RTF2HTMLv8
            With _Converter
                .LicenseKey = "YOUR-EASYBYTE-LICENSE-KEY"
                .Generator = My.Application.Info.AssemblyName.ToString
                .CleanRTF = "yes"
                .CleanHTML = "no"
                .XHTMLOutput = "no"
                .Links = "yes"
                .ConvertImages = "no"
            End With

            If String.Compare(_Converter.ConvertImages, "yes", True) = 0 Then
                _Converter.ImageFolder = IO.Path.GetTempPath
                _Converter.ImageFormat = "png"
                _Converter.ImageName = IO.Path.GetRandomFileName
            End If

            _Converter.RTF_Text = sRichText
            ' Strips both forms of the RTF \protect control word, with its trailing space, before
            ' conversion, so protected-text markers do not reach the converter.
            _Converter.RTF_Text = _Converter.RTF_Text.Replace("\protect0 ", String.Empty)
            _Converter.RTF_Text = _Converter.RTF_Text.Replace("\protect ", String.Empty)

            _Html = _Converter.ConvertNoBody
            ' Rewrites every link so it opens in a new browser window or tab.
            _Html = _Html.Replace("<a href=", "<a target=""_blank"" href=")
            _Html = _Html.Replace("</span> ", "</span>")

            'Remove line breaks
            _Html = _Html.Replace(vbCrLf, " ")
            ' Runs after the vbCrLf replacement, so each CR+LF pair becomes one space rather than
            ' two.
            _Html = _Html.Replace(vbCr, " ")
            _Html = _Html.Replace(vbLf, " ")

            'Check for Item Title bolding tag
            Dim lBoldStart As Integer = _Html.LastIndexOf("<b>", StringComparison.OrdinalIgnoreCase)
            ' If the last "<b>" comes after the last "</b>", that opening tag is unclosed, and
            ' only it is removed. For example, "<b>A</b> x <b>y" becomes "<b>A</b> x y".
            If lBoldStart >= 0 Then
                Dim lBoldStop As Integer = _Html.LastIndexOf("</b>", StringComparison.OrdinalIgnoreCase)
                If lBoldStart > lBoldStop Then
                    'Remove bold tag from inside comment text
                    _Html = _Html.Substring(0, lBoldStart) + _Html.Substring(lBoldStart + "<b>".Length)
                End If
            End If

            ' Only the last occurrence is removed. The line breaks have already become single
            ' spaces, which is the spacing this pattern expects.
            Dim lCRPosn As Integer = _Html.LastIndexOf("</span> <br> </font>", StringComparison.OrdinalIgnoreCase)
            If lCRPosn >= 0 Then
                'REMOVE TRAIL BREAK
                _Html = _Html.Substring(0, lCRPosn) + _Html.Substring(lCRPosn + "</span> <br> </font>".Length)
            End If

            ' Trim removes the spaces left at either end by the line-break replacement.
            Return _Html.Trim
        Catch _Exception As Exception
            Throw New Exception(String.Empty, _Exception)
        End Try
    End Function

    Public Function IsValidEmailAddress(ByVal sEmailAddress As String, ByVal bCursory As Boolean) As Boolean
        Try
            If bCursory = False Then
                'CASE-INSENSITIVE, permitted characters and pattern payment for exact address
                Return System.Text.RegularExpressions.Regex.IsMatch(sEmailAddress, _
                                "^([0-9a-zA-Z]([-+\w]*|(\.?[-+\w]*)[0-9a-zA-Z])*@(([0-9a-zA-Z][-\w]*)*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$")
            Else
                'CASE-INSENSITIVE, permitted characters and pattern payment for IndexOf Address Only
                Return System.Text.RegularExpressions.Regex.IsMatch(sEmailAddress, "\S+@\S+\.\S+")
            End If
        Catch _Exception As Exception
            Throw New Exception(String.Empty, _Exception)
        End Try
    End Function

    Public Function CDblQuote(ByVal sString As String) As String
        Try
            ' Null and empty both yield a pair of quote characters; "abc" becomes "abc" wrapped in
            ' quotes.
            If String.IsNullOrEmpty(sString) Then
                Return ControlChars.Quote & ControlChars.Quote
            Else
                Return ControlChars.Quote & sString & ControlChars.Quote
            End If
        Catch ex As Exception
            ' Any failure returns an empty string instead of throwing.
            CDblQuote = String.Empty
        End Try
    End Function

    ' Returns 8 byte modulus of sIn: Leading or Trailing Nulls or Spaces
    '  are Added or Truncated for Pad sIn out to 8 bytes (64 bits)
    ' By Default the String is padded out in 64bit chunks when
    '   bMultipleOf = True,
    ' Sometimes, such as with arrays of UDTs 8 bytes is needed irrespective
    '   of original String length.
    '   To Always Return Exactly 8 bytes set bMultipleOf = False.
    Public Function EightBytes(ByVal sIn As String, Optional ByVal bMultipleOf As Boolean = True) As String
        Dim lngL As Integer
        ' In multiple-of mode, trailing Chr(0) characters pad the string to the next multiple of
        ' 8: length 10 gives 10 Mod 8 = 2, then 6 nulls, for 16. Otherwise the result is exactly
        ' 8: shorter strings are null-padded, and longer ones keep their rightmost 8, so
        ' "ABCDEFGHIJ" becomes "CDEFGHIJ". A Nothing input throws on .Length in the first mode but
        ' yields 8 nulls in the second, because Len(Nothing) is 0.
        If bMultipleOf Then
            lngL = sIn.Length Mod 8
            If 0 = lngL Then
                EightBytes = sIn     ' Do Nothing.
            Else
                EightBytes = sIn & New String(Chr(0), 8 - lngL)
            End If
            Return EightBytes
        Else
            lngL = Len(sIn)
            Select Case lngL
                Case Is < 8
                    EightBytes = sIn & New String(Chr(0), 8 - lngL)
                Case Is > 8
                    EightBytes = Right$(sIn, 8)
                Case Else
                    EightBytes = sIn ' Do Nothing.
            End Select
        End If

    End Function

    Public Function RemoveIllegalFileNameChars(ByVal sFileName As String, Optional ByVal sReplaceChar As String = Nothing, _
                                               Optional ByVal bBeepOnReplace As Boolean = True, _
                                               Optional ByVal bAllowWildCards As Boolean = True) As String
        'BY DEFAULT THIS PROCEDURE IS NAIVE TO WILDCARD CHARS (*,?) UNLESS  bAllowWildCards  IS SET TO  FALSE
        'NOTE: SPACES ARE NOT REPLACED HERE

        RemoveIllegalFileNameChars = sFileName
        ' Null or empty input is returned unchanged with no beep. Each listed character is
        ' replaced in turn, and passing Nothing as sReplaceChar removes the characters instead.
        If Not String.IsNullOrEmpty(RemoveIllegalFileNameChars) Then
            If InStr(1, RemoveIllegalFileNameChars, "\", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="\", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, ":", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:=":", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, "/", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="/", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, ":", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:=":", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, "<", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="<", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, ">", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:=">", _
                  Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, Chr(34), vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:=Chr(34), _
                  Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, "|", vbBinaryCompare) > 0 Then
                RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="|", _
                  Replacement:=sReplaceChar)
            End If
            ' ? and * are kept by default, so a wildcard pattern passes through; they are replaced
            ' only when bAllowWildCards is False.
            If bAllowWildCards = False Then
                If InStr(1, RemoveIllegalFileNameChars, "?", vbBinaryCompare) > 0 Then
                    RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="?", _
                      Replacement:=sReplaceChar)
                End If
                If InStr(1, RemoveIllegalFileNameChars, "*", vbBinaryCompare) > 0 Then
                    RemoveIllegalFileNameChars = Replace(expression:=RemoveIllegalFileNameChars, Find:="*", _
                      Replacement:=sReplaceChar)
                End If
            End If
            If bBeepOnReplace Then
                ' Beeps once if anything changed, by comparing the result with the original
                ' argument.
                If StrComp(sFileName, RemoveIllegalFileNameChars, vbBinaryCompare) <> 0 Then Beep()
            End If
        End If
    End Function

    Public Function RemoveIllegalPathNameChars(ByVal sPathName As String, Optional ByVal sReplaceChar As String = Nothing, _
                                               Optional ByVal bBeepOnReplace As Boolean = True) As String

        RemoveIllegalPathNameChars = sPathName
        If Not String.IsNullOrEmpty(RemoveIllegalPathNameChars) Then
            If InStr(1, RemoveIllegalPathNameChars, "/", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:="/", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, ":", vbBinaryCompare) > 0 Then
                ' Replace with Start:=3 returns only the text from the third character on, so the
                ' first two characters are put back in front, which keeps a drive colon. For
                ' example, "C:\a:b" with "_" gives "C:\a_b". Backslashes are left alone here
                ' because they separate path parts.
                RemoveIllegalPathNameChars = Left$(RemoveIllegalPathNameChars, 2) & Replace(expression:=RemoveIllegalPathNameChars, _
                                                Find:=":", Replacement:=sReplaceChar, Start:=3)
            End If
            If InStr(1, RemoveIllegalPathNameChars, "?", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:="?", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, "*", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:="*", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, "<", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:="<", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, ">", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:=">", Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, Chr(34), vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:=Chr(34), Replacement:=sReplaceChar)
            End If
            If InStr(1, RemoveIllegalPathNameChars, "|", vbBinaryCompare) > 0 Then
                RemoveIllegalPathNameChars = Replace(expression:=RemoveIllegalPathNameChars, Find:="|", Replacement:=sReplaceChar)
            End If
            If bBeepOnReplace Then
                If StrComp(sPathName, RemoveIllegalPathNameChars, vbBinaryCompare) <> 0 Then Beep()
            End If
        End If
    End Function

    Public Sub WriteEvent(ByVal sMessage As String, ByVal oEventType As EventLogEntryType, ByVal iEventID As Integer)
        Try
            ' Opens the Application log on this machine under a source name taken from resources,
            ' writes the entry and disposes the log. Any failure is swallowed, so logging never
            ' throws to the caller.
            Dim oEventLog As New System.Diagnostics.EventLog("Application", My.Computer.Name, My.Resources.resUIMessages.REMARK_SENDER_NAME)
            oEventLog.WriteEntry(sMessage, oEventType, iEventID)
            oEventLog.Dispose()
        Catch
        End Try
    End Sub

#End Region

#Region "EMAIL TEMPLATES"

    Friend Function LoadEmailTemplateFromFile(ByVal sFileName As String, ByRef sBody As String, ByRef sSubject As String) As Boolean
        Try
            ' A missing file shows an error box and the function returns False without changing
            ' sBody or sSubject.
            If IO.File.Exists(sFileName) Then
                Using _XMLReader As New Xml.XmlTextReader(sFileName)
                    ' With no resolver, external resources such as DTDs and entities referenced by
                    ' the file are not fetched.
                    _XMLReader.XmlResolver = Nothing
                    While _XMLReader.Read
                        ' Stops at the first start element named MessageBody, compared
                        ' case-insensitively, wherever it is nested. If no such element is found,
                        ' the function returns False and leaves both outputs unchanged.
                        If _XMLReader.IsStartElement AndAlso String.Compare(_XMLReader.LocalName, EMAIL_TEMPLATE_BODY_XML_ELEMENT, True) = 0 Then
                            ' GetAttribute returns Nothing when the subject attribute is absent,
                            ' which is the case for templates saved with an empty subject.
                            sSubject = _XMLReader.GetAttribute(EMAIL_TEMPLATE_SUBJECT_XML_ELEMENT)
                            sBody = _XMLReader.ReadElementContentAsString()
                            Return True
                        End If
                    End While
                End Using
            Else
                MessageBox.Show("The email template has been moved or no longer exists." & vbCrLf & vbCrLf & "File: " & sFileName, My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch _Exception As Exception
            ' A bare Throw passes the original exception on with its stack trace.
            Throw
        End Try
    End Function

    Friend Function SaveEmailTemplateToFile(ByVal sFileName As String, ByVal sSubject As String, ByVal sBody As String) As Boolean

        Dim _XMLWriter As Xml.XmlTextWriter = Nothing

        Try
            ' An empty or null file name writes nothing and returns False.
            If String.IsNullOrEmpty(sFileName) = False Then
                ' Passing Nothing as the encoding makes the writer use UTF-8 and leave the
                ' encoding attribute out of the declaration.
                _XMLWriter = New Xml.XmlTextWriter(sFileName, Nothing)

                _XMLWriter.WriteStartDocument()

                _XMLWriter.WriteStartElement(EMAIL_TEMPLATE_XML_ELEMENT)
                _XMLWriter.WriteStartElement(EMAIL_TEMPLATE_BODY_XML_ELEMENT)

                If String.IsNullOrEmpty(sSubject) = False Then
                    ' The subject is trimmed and left out entirely when empty, which is why
                    ' loading can return Nothing for it.
                    _XMLWriter.WriteAttributeString(EMAIL_TEMPLATE_SUBJECT_XML_ELEMENT, sSubject.Trim)
                End If

                _XMLWriter.WriteValue(sBody)

                ' The two end calls close MessageBody and then EmailTemplate, in reverse order of
                ' opening.
                _XMLWriter.WriteEndElement()
                _XMLWriter.WriteEndElement()

                _XMLWriter.WriteEndDocument()

                ' Close flushes the buffered XML to disk and releases the file, so a reader sees
                ' the full document only after this call.
                _XMLWriter.Close()

                Return True
            End If
        Catch _Exception As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Explicit values 0 and 1, so an unset variable of this type holds MD5.
    ''' </summary>
    Public Enum EncryptionTypes
        MD5 = 0
        Base64 = 1
    End Enum

End Module
