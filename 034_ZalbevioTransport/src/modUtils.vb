Imports System.Xml
Imports System.IO

Module modUtils

    Friend oFont As Font

    Public Enum EncryptionTypes
        MD5 = 0
        Base64 = 1
    End Enum

    Friend Sub GetSMTPSettings(ByVal fSendWizard As frmSendWizard, ByVal smtpSettings As SMTPSettings)

        Dim TDes As Zalbevio.Remark.Security.TDes = GetTDes()

        smtpSettings.Server = fSendWizard.txtSMTPServer.Text
        smtpSettings.Port = CInt(fSendWizard.updSMTPPort.Value)
        smtpSettings.UserName = TDes.Encrypt(EightBytes(fSendWizard.txtSMTPUsername.Text.Trim), _
        basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
        smtpSettings.Password = TDes.Encrypt(EightBytes(fSendWizard.txtSMTPPassword.Text.Trim), _
         basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
        smtpSettings.ThrottleRate = CInt(fSendWizard.updThrottle.Value)
        smtpSettings.EnableSSL = fSendWizard.chkEnableSSL.Checked
        smtpSettings.UseDefaultCredentials = fSendWizard.chkDefaultCredentials.Checked

    End Sub

    Friend Sub GetSettings(ByVal fSendWizard As frmSendWizard, _
                                   ByVal smtpSettings As SMTPSettings, _
                                   ByVal ftpSettings As FTPSettings)

        Dim TDes As Zalbevio.Remark.Security.TDes = GetTDes()

        If fSendWizard.chkEmail.Checked = True Then

            smtpSettings.Server = fSendWizard.txtSMTPServer.Text
            smtpSettings.Port = CInt(fSendWizard.updSMTPPort.Value)
            smtpSettings.UserName = TDes.Encrypt(EightBytes(fSendWizard.txtSMTPUsername.Text.Trim), _
            basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
            smtpSettings.Password = TDes.Encrypt(EightBytes(fSendWizard.txtSMTPPassword.Text.Trim), _
             basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
            smtpSettings.ThrottleRate = CInt(fSendWizard.updThrottle.Value)
            smtpSettings.EnableSSL = fSendWizard.chkEnableSSL.Checked
            smtpSettings.UseDefaultCredentials = fSendWizard.chkDefaultCredentials.Checked

        End If

        If fSendWizard.chkFTP.Checked = True Then

            ftpSettings.ServerAddress = fSendWizard.txtServerAddress.Text
            ftpSettings.Username = TDes.Encrypt(EightBytes(fSendWizard.txtUsername.Text.Trim), _
              basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
            ftpSettings.Password = TDes.Encrypt(EightBytes(fSendWizard.txtPassword.Text.Trim), _
              basPublic.TDES1, basPublic.TDES2, basPublic.TDES3)
            ftpSettings.TargetDirectory = fSendWizard.txtTargetDirectory.Text
            ftpSettings.MaxFileSize = IIf(fSendWizard.chkUseMaxFileSize.Checked, fSendWizard.updMaxFileSize.Value, 0)
            ftpSettings.FileLockTimeOut = CShort(fSendWizard.updFileLockTimeout.Value)
            ftpSettings.TransferType = fSendWizard.cboTransferType.SelectedIndex
            ftpSettings.FileExistsAction = fSendWizard.cboFileExistsAction.SelectedIndex

        End If

        ftpSettings.Sites = fSendWizard.GetFTPSites

    End Sub

    ''' <summary>
    ''' One TDes serves every caller once the licence library has authenticated it; until then each
    ''' call asks the library again.
    ''' </summary>
    Private oTDes As Zalbevio.Remark.Security.TDes

    Friend Function GetTDes() As Zalbevio.Remark.Security.TDes

        If oTDes Is Nothing OrElse Not oTDes.Authenticated Then
            oTDes = New Zalbevio.Remark.Security.TDes()
            oTDes.Authenticate("YOUR_TDES_AUTH_KEY")
        End If

        Return oTDes

    End Function

    Public Sub WriteToBinaryFile(Of T)(filePath As String, objectToWrite As T, Optional append As Boolean = False)
        Using stream As Stream = File.Open(filePath, If(append, FileMode.Append, FileMode.Create))
            Dim binaryFormatter As Object = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            binaryFormatter.Serialize(stream, objectToWrite)
        End Using
    End Sub

    Public Function ReadFromBinaryFile(Of T)(filePath As String) As T
        Using stream As Stream = File.Open(filePath, FileMode.Open)
            Dim binaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            binaryFormatter.Binder = New Binder
            Return CType(binaryFormatter.Deserialize(stream), T)
        End Using
    End Function

    Public Function GetUniqueFileName( _
     Optional ByVal sBaseName As String = Nothing, _
     Optional ByVal sExtension As String = Nothing, _
     Optional ByVal sDir As String = Nothing) As String

        'Purpose:   Return unique filename in possibly supplied dir.

        '           Uses provided base filename, extension and dir where possible to
        '           create filename. Base filename computed from part of assembly name.
        '           Extension is formed as hex of a random number.
        '           Last segment of name has hex of context ID plus random number to guard
        '           against duplicate names (e.g. after app restart). Ensures no
        '           filename or dir name conflict.

        '           To use multiple instances of one app need to shorten base filename
        '           further by at least 1 char to allow more context IDs to be coded.
        '           Possibly can shorten extension and random number segments.

        '           Mods:   28 Dec 2005 - Leave any supplied extension alone
        '                   6 Sep 2006  - Use path.gettemppath if no dir supplied
        '                   15 Jul 2007 - Use hex for first part of context ID

        Dim sTempFile As String
        Dim bNeedExtension As Boolean
        Dim lContext As Integer

        Try
            '-Allow for no supplied dir
            If String.IsNullOrEmpty(sDir) Then
                sDir = Path.GetTempPath
            End If

            bNeedExtension = String.IsNullOrEmpty(sExtension)
            lContext = System.Threading.Thread.CurrentContext.ContextID

            '-Allow for no supplied filename
            If Len(sBaseName) = 0 Then
                '-Note risk of conflict with other apps in same process!
                sBaseName = Left(My.Application.Info.AssemblyName, 5)
            End If

            Do
                '-Use hex 5 digits to maximize number of files possible. Randomly pick
                '-one to guard against duplicate in different app instance!
                If bNeedExtension Then
                    sExtension = "." & LCase(Hex(RandomNumber(0, 4095)))
                End If
                sTempFile = Path.Combine(sDir, sBaseName & LCase(Left(Hex(lContext), 3)) _
                 & Hex(RandomNumber(0, 1048575)) & sExtension)

            Loop While File.Exists(sTempFile) Or Directory.Exists(sTempFile)

            GetUniqueFileName = sTempFile

        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

    Public Function RandomNumber(ByVal lMinValue As Integer, ByVal lMaxValue As Integer) As Integer

        'Purpose:   Generate a random number within specified range.

        'Arguments: lMinValue = lowest possible returned value
        '           lMaxValue = highest

        'Comments:  Rnd is randomized from the clock and the app version on each call,
        '           otherwise returned values would repeat every time app run.

        'Mods:      11 Sep 2006

        Try
            Randomize(CDbl(Now.Ticks + Now.Millisecond + My.Application.Info.Version.Revision + My.Application.Info.Version.Build))

            'Produces a random number between the min and max. NB: Add 1 since lMaxValue not included.
            RandomNumber = CInt(Int((lMaxValue - lMinValue + 1) * Rnd() + lMinValue))

        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

    Public Function RTFToHTML(ByVal sRichText As String) As String
        'Purpose:   Convert Rich Text to HTML

        Const sDeleteLineBreaks As String = "</span> <br> </font>"

        Dim sHTML As String
        Dim oConvert As EasyByte.RTF2HTMLv8
        Dim iBoldMarkup As Integer 'position in string
        Dim iDeleteBreaks As Integer

        Try
            oConvert = New EasyByte.RTF2HTMLv8
            With oConvert

                'get a key at http://www.easybyte.com/products/order_rtf2htmlax.php
                .LicenseKey = "YOUR_EASYBYTE_LICENSE_KEY"

                .Generator = My.Application.Info.AssemblyName.ToString

                .CleanRTF = "yes"

                'leave js for now
                .CleanHTML = "no"

                .XHTMLOutput = "no"

                .Links = "yes"

                .ConvertImages = "no"

                'Set ImageFolder to temp directory, so images are not written to root
                If String.Compare(.ConvertImages, "yes", True) = 0 Then
                    .ImageFolder = Path.GetTempPath  'gets a terminating backslash
                    .ImageFormat = "png"
                    .ImageName = Path.GetRandomFileName() 'Randomly generate file name, so no collisions occur
                End If

                .RTF_Text = sRichText

                .RTF_Text = .RTF_Text.Replace("\protect0 ", String.Empty)
                .RTF_Text = .RTF_Text.Replace("\protect ", String.Empty)

                '<a href=http:... becomes <a target="_blank" href=http://...
                sHTML = .ConvertNoBody.Replace("<a href=", "<a target=""_blank"" href=")

                'remove the space after closing spans
                sHTML = sHTML.Replace("</span> ", "</span>")

                'replace line breaks with spaces
                sHTML = sHTML.Replace(vbCrLf, " ")
                sHTML = sHTML.Replace(vbCr, " ")
                sHTML = sHTML.Replace(vbLf, " ")

                'This bug will appear for strings with separate enclosing of "<b>Heading</b> <br> ". The
                'RTF2HTML control moves the <b> up to the front of next-generated
                'paragraph. Same applies for italic size-change underline etc. In general it means
                'moving the enclosing for the first character(s) to the previous paragraph regardless
                'of what actual enclosing type or types were applied. Below assumes we are looking for
                'a string always encased in single markups, but it has been separated w/ its own line.
                'NB the text in each paragraph is sequentially enclosed, so the last occurence
                'of the open bold <b> marker in a string will supply the start of the previously
                'sequential-but-unenclosed string if is not closed.
                iBoldMarkup = sHTML.LastIndexOf("<b>", StringComparison.OrdinalIgnoreCase)
                If iBoldMarkup >= 0 Then
                    'if the last open markup is unclosed, remove it. Assumes only one markup type checked.
                    Dim iEndBold As Integer = sHTML.LastIndexOf("</b>", StringComparison.OrdinalIgnoreCase)
                    If iBoldMarkup > iEndBold Then
                        sHTML = sHTML.Substring(0, iBoldMarkup) & sHTML.Substring(iBoldMarkup + "<b>".Length)
                    End If
                End If

                'remove weird final markups
                iDeleteBreaks = sHTML.LastIndexOf(sDeleteLineBreaks, StringComparison.OrdinalIgnoreCase)
                If iDeleteBreaks >= 0 Then
                    'remove the last trailing break markup
                    sHTML = sHTML.Substring(0, iDeleteBreaks) & sHTML.Substring(iDeleteBreaks + sDeleteLineBreaks.Length)
                End If

            End With

            RTFToHTML = sHTML.Trim

        Catch ex As Exception
            Throw New Exception(String.Empty, ex)
        End Try

    End Function

    Public Function CDblQuote(ByVal sString As String) As String

        'Purpose:   Enclose supplied string in double quotes.
        'Comments:  translated from vb6. lots of mods!
        '           In vb6, replacing embedded quotes w/ chr(34) circumvented native-string handling problems w/ chr(), eg chr(13) gets converted to nul.
        '           But not sure if that is still needed in .net.

        Try
            If String.IsNullOrEmpty(sString) Then
                CDblQuote = Chr(34) & Chr(34)
            Else
                'We must use ASCII representation, not VB native characters
                CDblQuote = Chr(34) & sString & Chr(34)
            End If

        Catch
            CDblQuote = String.Empty
        End Try

    End Function

    Public Function EightBytes(ByVal sIn As String, Optional ByVal bMultipleOf As Boolean = True) As String

        'Purpose:   Return string ready for encryption. Handles both 8 char multiples retaining
        '           original or else exact 8 char. In short, other than Access apps, can
        '           now get full capacity of 64 character passwords. bMultipleOf True gives
        '           a 256, or other multiple of 8, byte password. Max used to hold in an Oracle
        '           db table column of length 512 bytes.

        'Arguments: sIn = string to be checked for length, padded to ensure it is a multiple number of 8 bytes
        '           in length
        '           bMultipleOf = whether to pad to the next multiple of 8 characters. Otherwise
        '           the string is padded or truncated to exactly 8 characters.

        'Returns: padded string

        'Mods:      2010-Nov
        '           2011-April fix

        Dim lLen As Integer
        Dim iMod As Integer

        If bMultipleOf Then

            lLen = sIn.Length
            iMod = lLen Mod 8 'will be 0 to 7

            If iMod = 0 Then
                Return sIn
            Else
                ' return exact length multiple of 8, not longer
                Return sIn & New String(ChrW(0), 8 - iMod)

            End If

        Else

            Dim lNewLen As Integer

            lLen = Len(sIn)
            lNewLen = lLen

            Select Case lNewLen
                Case Is < 8
                    Return sIn & New String(ChrW(0), 8 - lLen)
                Case Is > 8
                    Return Right(sIn, 8)
                Case Else
                    EightBytes = sIn
            End Select

        End If

    End Function

    Public Function RemoveIllegalFileNameChars( _
    ByVal sFileName As String, _
    Optional ByVal sReplaceChar As String = Nothing, _
      Optional ByVal bBeepOnReplace As Boolean = True, Optional ByVal bAllowWildCards As Boolean = True) As String

        'Purpose:   Remove any unsavory characters from a Windows filename.
        'Arguments: sFileName = filename to be fixed
        '           sReplaceChar = character to use for replacement
        '           bBeepOnReplace = set to True to alert the user that invalid chars were removed.
        '           bAllowWildCards = whether to allow wildcards
        'Returns:   Valid filename with no path
        'Comments: vb/gltempFiles.BuildFileNameX, CheckSave in frmSendFiles
        'Mods:      Aug 19 13 - handle nulls. Fix up wild card handling.

        RemoveIllegalFileNameChars = sFileName

        If String.IsNullOrEmpty(RemoveIllegalFileNameChars) Then Exit Function

        ' check for illegal dir chars
        If InStr(1, RemoveIllegalFileNameChars, "\") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "\", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, ":") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, ":", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, "/") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "/", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, ":") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, ":", sReplaceChar)
        End If

        ' check for other illegal chars
        If InStr(1, RemoveIllegalFileNameChars, "<") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "<", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, ">") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, ">", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, Chr(34)) > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, Chr(34), sReplaceChar)
        End If
        If InStr(1, RemoveIllegalFileNameChars, "|") > 0 Then
            RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "|", sReplaceChar)
        End If

        If Not bAllowWildCards Then
            If InStr(1, RemoveIllegalFileNameChars, "?") > 0 Then
                RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "?", sReplaceChar)
            End If
            If InStr(1, RemoveIllegalFileNameChars, "*") > 0 Then
                RemoveIllegalFileNameChars = Replace(RemoveIllegalFileNameChars, "*", sReplaceChar)
            End If
        End If

        ' !!! applies to zip files with wildcards in the name, yielding a valid name for the zip, while for regular file w/ wildcard, will trap errors upstream, first in send wizard, then @ sftp upload time if a pattern.

        If bBeepOnReplace Then
            If StrComp(sFileName, RemoveIllegalFileNameChars, vbBinaryCompare) <> 0 Then
                Beep()
            End If
        End If

    End Function

    Public Function RemoveIllegalPathNameChars( _
      ByVal sPathName As String, _
      Optional ByVal sReplaceChar As String = Nothing, _
      Optional ByVal bBeepOnReplace As Boolean = True) As String

        'Purpose:   Remove any unsavory characters from a Windows path.
        'Arguments: sPathName = path part of filename to be fixed
        '           sReplaceChar = character to use for replacement
        '           bBeepOnReplace = set to True to alert the user that invalid chars were removed.
        'Returns:   Just the path portion of the filename
        'Mods:      Aug 13 13 and re-arr code shuffling. Handle nulls. Fix invalid replace.
        'Comments: vb/gltempFiles.BuildDirx

        RemoveIllegalPathNameChars = sPathName

        If String.IsNullOrEmpty(RemoveIllegalPathNameChars) Then Exit Function

        ' check for illegal path chars
        If InStr(1, RemoveIllegalPathNameChars, "/") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, "/", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalPathNameChars, ":") > 0 Then
            RemoveIllegalPathNameChars = Left(RemoveIllegalPathNameChars, 2) & Replace(RemoveIllegalPathNameChars, ":", sReplaceChar, 3)
        End If

        ' check for wildcards
        If InStr(1, RemoveIllegalPathNameChars, "?") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, "?", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalPathNameChars, "*") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, "*", sReplaceChar)
        End If

        If InStr(1, RemoveIllegalPathNameChars, "<") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, "<", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalPathNameChars, ">") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, ">", sReplaceChar)
        End If
        If InStr(1, RemoveIllegalPathNameChars, Chr(34)) > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, Chr(34), sReplaceChar)
        End If

        If InStr(1, RemoveIllegalPathNameChars, "|") > 0 Then
            RemoveIllegalPathNameChars = Replace(RemoveIllegalPathNameChars, "|", sReplaceChar)
        End If

        If bBeepOnReplace Then
            If StrComp(sPathName, RemoveIllegalPathNameChars, vbBinaryCompare) <> 0 Then
                Beep()
            End If
        End If

    End Function

    Public Sub WriteEvent(ByVal sMessage As String, ByVal oEventType As System.Diagnostics.EventLogEntryType, _
        ByVal iEventID As Integer)
        'Major revision of basPublic procedure originally passed 2 parameters (for our in-house app), this procedure passes 3 parameters. The
        'third is the EventID of the entry.
        'Revised:   8 March 2005

        Dim oEvent As EventLog

        Try
            oEvent = New EventLog("Application", My.Computer.Name, My.Resources.resUIMessages.REMARK_SENDER_NAME)
            oEvent.WriteEntry(sMessage, oEventType, iEventID)
            oEvent.Dispose()
        Catch
            '-Ignore
        End Try

    End Sub

    Friend Function LoadEmailTemplateFromFile( _
   ByVal sFileName As String, ByRef sBody As String, ByRef sSubject As String) As Boolean

        'Purpose:   Retrieve rich text from XML text and return as string.
        'Comments:
        '<EmailTemplate>
        '<MessageBody MessageSubject="Template Subject">The text of the email body for the formatted email template.</MessageBody>
        '</EmailTemplate>

        If File.Exists(sFileName) Then
            Using tr As New XmlTextReader(sFileName)
                tr.XmlResolver = Nothing

                While tr.Read
                    If tr.IsStartElement() AndAlso (String.Compare(tr.LocalName, "MessageBody", True) = 0) Then
                        sSubject = tr.GetAttribute("MessageSubject")
                        sBody = tr.ReadElementContentAsString
                        Return True
                    End If
                End While
            End Using

        Else
            MessageBox.Show("The email template has been moved or no longer exists." & ControlChars.NewLine & ControlChars.NewLine & _
             "File: " & sFileName, My.Settings.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Function

    Friend Function SaveEmailTemplateToFile( _
       ByVal sFileName As String, ByVal sSubject As String, ByVal sBody As String) As Boolean
        'Purpose:   Save subject and rich text of an email template to an XML file.

        Dim tw As XmlTextWriter = Nothing

        If Not String.IsNullOrEmpty(sFileName) Then

            tw = New XmlTextWriter(sFileName, Nothing)

            tw.WriteStartDocument()
            tw.WriteStartElement("EmailTemplate")
            tw.WriteStartElement("MessageBody")

            If Not String.IsNullOrEmpty(sSubject) Then
                tw.WriteAttributeString("MessageSubject", sSubject.Trim)
            End If

            tw.WriteValue(sBody)
            tw.WriteEndElement()
            tw.WriteEndElement()

            tw.WriteEndDocument()

            tw.Close()

            Return True

        End If

    End Function

End Module
