' Loads a template file into a Template object, handling both plain XML files and
' password-protected zip archives. ReadTemplate copies the source to a temp file, unzips it into a
' private temp folder if needed, and passes a reader on the XML to the StreamReader overload of
' ReadTemplate. When editing, it also redirects page images to fresh temp copies. It then removes
' its temp folder and copy in a Finally block. The Process*Section helpers turn key/value pairs
' from ProcessSection into properties of the template, its pages, link count and OMR fields.
' Unknown keys are ignored, and non-numeric values read as 0 through Val.
Option Strict On
Imports System.IO

Partial Friend Module Utilities

#Region " Read Form Template File"


    ''' <summary>
    ''' Read the contents of a template file.
    ''' </summary>
    ''' <param name="sFileName">Name of the template file.</param>
    ''' <param name="oTemplate">Empty template instance to populate.</param>
    ''' <param name="bForEdit">Indicates whether the template is to be read for editing.</param>
    ''' <returns>True for success.</returns>
    ''' <remarks>The template may be direct xml or an
    ''' encrypted and compressed template file.
    ''' Images are extracted from compressed templates to the TEMP folder
    ''' when the template is read for editing.</remarks>
    Friend Function ReadTemplate(ByVal sFileName As String, ByVal oTemplate As Template, ByVal bForEdit As Boolean) As Boolean

        Dim bRetVal As Boolean = False

        Dim sTempFile As String = String.Empty
        Dim sFolderName As String = String.Empty

        Try

            ' Both checks run before any temp file is created, so a bad argument leaves nothing to
            ' clean up.
            If Not File.Exists(sFileName) Then Throw New System.ArgumentException(My.Resources.ExceptionTemplateDoesNotExist)

            If oTemplate Is Nothing Then Throw New System.ArgumentNullException

            ' Keeps the caller's path, because sFileName is later pointed at the temp copy or
            ' extracted XML and the template must record the original.
            Dim sTemplateFile As String = sFileName

            ' Templates files coould be encrypted and zipped. If so, unzip the template
            ' file into the TEMP folder. Otherwise, ie, if the template is direct xml, 
            ' use the template file as is:
            sTempFile = Path.GetTempFileName()
            ' All later work, including the read-only change, touches only this copy or files
            ' extracted from it, never the caller's file.
            File.Copy(sFileName, sTempFile, True)
            Dim bZippedTemplate As Boolean = Ionic.Zip.ZipFile.IsZipFile(sTempFile)
            If bZippedTemplate Then
                ' Cleared so that an archive with no XML entry reaches the existence check below
                ' and raises the "does not exist" exception.
                sFileName = String.Empty
                ' Picks random names until one is used by neither a folder nor a file, so
                ' extraction never mixes with existing content.
                Do
                    sFolderName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)
                Loop While Directory.Exists(sFolderName) OrElse File.Exists(sFolderName)
                If Directory.CreateDirectory(sFolderName) Is Nothing Then
                    Throw New System.Exception(My.Resources.ExceptionCreateTempDirectory)
                End If
                ' read zipped template file:
                Using oZip As New Ionic.Zip.ZipFile(sTempFile)
                    oZip.Encryption = Ionic.Zip.EncryptionAlgorithm.PkzipWeak
                    oZip.Password = "ZIP_PASSWORD_PLACEHOLDER"
                    ' Editing extracts every entry so page images are available; marking extracts
                    ' only XML entries.
                    oZip.ExtractSelectedEntries(If(bForEdit, "*.*", "*.xml"), Nothing, sFolderName, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                    ' Only the first XML file the enumeration returns is read; any others are
                    ' ignored.
                    For Each sFile As String In Directory.EnumerateFiles(sFolderName)
                        Dim sExt As String = Path.GetExtension(sFile).ToUpper
                        If sExt = ".XML" Then
                            sFileName = sFile
                            Exit For
                        End If
                    Next
                End Using
            Else
                sFileName = sTempFile
            End If
            If Not File.Exists(sFileName) Then Throw New System.ArgumentException(My.Resources.ExceptionTemplateDoesNotExist)
            oTemplate.Clear()
            ' make sure that the template file is not readonly:
            Try
                If (GetAttr(sFileName) And vbReadOnly) = vbReadOnly Then SetAttr(sFileName, FileAttribute.Normal)
            Catch ex As Exception
            End Try
            ' Encoding.Default is the system's default code page, so the file's text must be
            ' stored in that encoding.
            Using oStream As New StreamReader(sFileName, System.Text.Encoding.Default)
                ' On success the recorded FileName is the original path, not the temp file that
                ' was actually parsed.
                bRetVal = ReadTemplate(oStream, oTemplate, bForEdit)
                If bRetVal Then
                    oTemplate.FileName = sTemplateFile
                    oTemplate.Editable = bForEdit
                    If bForEdit Then
                        If bZippedTemplate Then
                            ' during design, a template's images may be in the temp folder and newer than the ones in the template:
                            Dim iPage As Integer
                            Dim sPageTempFile As String
                            ' The extracted images must be copied out now, because the Finally
                            ' block deletes this folder; the new temp copies belong to the pages
                            ' and are not deleted here.
                            For Each sPageFile As String In Directory.EnumerateFiles(sFolderName)
                                ' The page index comes from the numeric extension: "page.2" gives
                                ' Val("2") = 2, so index 1, the second page. Names such as
                                ' "form.xml" give Val("xml") = 0, so index -1.
                                iPage = CInt(Val(Path.GetExtension(sPageFile).Replace(".", String.Empty))) - 1
                                If oTemplate.Pages.Exists(iPage) Then
                                    sPageTempFile = Path.GetTempFileName
                                    File.Copy(Path.Combine(sFolderName, sPageFile), sPageTempFile, True)
                                    oTemplate.Pages.Item(iPage).ImageFile = sPageTempFile
                                End If
                            Next
                        End If
                    End If
                End If
            End Using

            Return bRetVal

        Catch ex As Exception
            ' Rethrows the original exception unchanged; the Finally block still runs first.
            Throw
        Finally
            ' we need to make sure we remove the temp folder:
            Try
                ' Cleanup errors are swallowed so they cannot hide the result or the exception of
                ' the read itself.
                If Directory.Exists(sFolderName) Then Directory.Delete(sFolderName, True)
            Catch ex As Exception
            End Try
            Try
                If File.Exists(sTempFile) Then File.Delete(sTempFile)
            Catch ex As Exception
            End Try
        End Try

    End Function


    ''' <summary>
    ''' Populate the Form section of a template.
    ''' </summary>
    ''' <returns>True for success.</returns>
    ''' <remarks></remarks>
    Private Function ProcessFormSection( _
                    ByVal oStream As StreamReader, _
                    ByVal oTemplate As Template, _
                    ByVal bForEdit As Boolean _
                    ) As Boolean

        Dim bRetVal As Boolean

        Try

            ' Reads one section's pairs and applies them to the template's form-level properties.
            ' It returns True only if ProcessSection succeeded and produced at least one pair.
            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New System.ArgumentNullException

            Dim oData As New Dictionary(Of String, String)

            If ProcessSection(oStream, oData) Then

                ' process data:
                For Each kvpair As KeyValuePair(Of String, String) In oData

                    ' Keys are trimmed and upper-cased, so matching ignores case and surrounding
                    ' spaces; CInt and CSng round or throw OverflowException on out-of-range
                    ' numbers.
                    Select Case kvpair.Key.Trim.ToUpper
                        Case "ATTR" : StringToDictionary(kvpair.Value.Trim, oTemplate.Attributes, ControlChars.Tab.ToString, Constants.Equals)
                        Case "COLS" : oTemplate.Columns = CInt(Val(kvpair.Value))
                        Case "COLW" : oTemplate.ColumnWidth = CSng(Val(kvpair.Value))
                        Case "DESC" : oTemplate.Description = kvpair.Value.TrimStart()
                        Case "DPLX" : oTemplate.Duplex = Val(kvpair.Value) <> 0
                        Case "HDRC" : oTemplate.HeaderCount = CInt(Val(kvpair.Value))
                        Case "HDRI" : oTemplate.HeaderItemCount = CInt(Val(kvpair.Value))
                        Case "HDRP" : oTemplate.HeaderPageCount = CInt(Val(kvpair.Value))
                        Case "MNFR" : oTemplate.Manufacturer = kvpair.Value.Trim()
                        Case "ORNT" : oTemplate.Orientation = CType(Val(kvpair.Value), Template.rooFormOrientation)
                        Case "PGHT" : oTemplate.PageHeight = Val(kvpair.Value)
                        Case "PGWD" : oTemplate.PageWidth = Val(kvpair.Value)
                        Case "SKEY" : oTemplate.KeyName = kvpair.Value.Trim()
                        Case "RTYP" : oTemplate.ReadType = CType(Val(kvpair.Value), Template.rooTemplateReadType)
                        Case "RBMR" : oTemplate.RowBottomMargin = CSng(Val(kvpair.Value))
                        Case "RTMR" : oTemplate.RowTopMargin = CSng(Val(kvpair.Value))
                        Case "SCHW" : oTemplate.HardwareScore = Val(kvpair.Value) <> 0
                        Case "TAG" : oTemplate.Tag = kvpair.Value.TrimStart
                        Case "VRSN" : oTemplate.Version = kvpair.Value.Trim()
                        Case "VALD"
                            oTemplate.Valid = Val(kvpair.Value) <> 0
                            ' An invalid template is only accepted when reading for editing;
                            ' reading for marking stops here with InvalidOperationException.
                            If Not bForEdit Then
                                ' invalid template for marking - throw an exception:
                                If Not oTemplate.Valid Then
                                    Throw New System.InvalidOperationException(My.Resources.ExceptionFormInvalid)
                                End If
                            End If
                    End Select

                Next

                bRetVal = oData.Count > 0

            End If

            ' Runs even when the section was empty. The width and height text, joined by
            ' Constants.DotCharacter, is matched exactly against fixed strings, and a match
            ' replaces the values with fixed rounded ones. Any other text leaves them unchanged.
            Select Case CStr(oTemplate.PageWidth) & Constants.DotCharacter & CStr(oTemplate.PageHeight)

                Case "8.268.11.693"
                    oTemplate.PageWidth = 8.268
                    oTemplate.PageHeight = 11.693
                Case "5.8275820000000007.268"
                    oTemplate.PageWidth = 5.827
                    oTemplate.PageHeight = 8.268
                Case "4.1345.827"
                    oTemplate.PageWidth = 4.134
                    oTemplate.PageHeight = 5.827
                Case "7.16510.1178.5F11"
                    oTemplate.PageWidth = 7.165
                    oTemplate.PageHeight = 10.118

            End Select

            Return bRetVal

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Populate a page section of a template.
    ''' </summary>
    ''' <returns>True for success.</returns>
    ''' <remarks></remarks>
    Private Function ProcessPageSection( _
                    ByVal oStream As StreamReader, _
                    ByVal oTemplate As Template _
                    ) As Boolean

        Dim bRetVal As Boolean

        Try

            ' Builds one Page from the section's pairs and appends it to the template, so pages
            ' are numbered in the order their sections are read.
            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New System.ArgumentNullException

            Dim oData As New Dictionary(Of String, String)

            If ProcessSection(oStream, oData) Then

                ' add a page for the template:
                Dim oPage As New Page(oTemplate.Pages)

                ' process data:
                For Each kvpair As KeyValuePair(Of String, String) In oData

                    Select Case kvpair.Key.Trim().ToUpper
                        Case "ATTR" : StringToDictionary(kvpair.Value.Trim(), oPage.Attributes, ControlChars.Tab.ToString, Constants.Equals)
                        Case "COLW" : oPage.ColumnWidth = CSng(Val(kvpair.Value))
                        Case "COLR" : oPage.DropOutColor = CType(Val(kvpair.Value), Template.rooTemplateDropOutColor)
                        Case "DPLX" : oPage.DropOutThreshold = CInt(Val(kvpair.Value))
                        Case "HGHT" : oPage.ImageHeight = CInt(Val(kvpair.Value))
                        Case "WDTH" : oPage.ImageWidth = CInt(Val(kvpair.Value))
                        Case "SKEY" : oPage.Key = kvpair.Value.Trim
                        Case "SQUM" : oPage.FilledPixels = CInt(Val(kvpair.Value))
                        Case "TAG" : oPage.Tag = kvpair.Value.TrimStart
                        ' TIME values are appended to the page's timing mark list rather than
                        ' replacing it.
                        Case "TIME" : oPage.TimingMarks.Add(kvpair.Value.Trim)
                        Case "WTRT" : oPage.WeightedRotate = CInt(Val(kvpair.Value))
                        Case "XDPI" : oPage.XDPI = CInt(Val(kvpair.Value))
                        Case "YDPI" : oPage.YDPI = CInt(Val(kvpair.Value))
                    End Select

                Next

                oTemplate.Pages.Add(oPage)
                ' True whenever ProcessSection succeeded, even if none of the keys were
                ' recognised.
                bRetVal = True

            End If

            Return bRetVal

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Populate the link section of the template.
    ''' </summary>
    ''' <returns>True if one or more link fields are detected.</returns>
    ''' <remarks></remarks>
    Private Function ProcessLinkSection( _
                    ByVal oStream As StreamReader, _
                    ByVal oTemplate As Template, _
                    ByRef iLinkFieldCount As Integer _
                    ) As Boolean

        Dim bRetVal As Boolean

        Try

            ' Only the link field count is taken from this section; all other keys are skipped.
            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New System.ArgumentNullException

            Dim oData As New Dictionary(Of String, String)

            If ProcessSection(oStream, oData) Then

                ' data for this section is obsolete - ignore it other than what is required for legacy purposes:
                For Each kvpair As KeyValuePair(Of String, String) In oData
                    Select Case kvpair.Key.Trim.ToUpper
                        ' iLinkFieldCount changes only if CN or CONT is present. If both are
                        ' present, the one enumerated last wins. If the section yields nothing,
                        ' the caller's value is left as it was.
                        Case "CN", "CONT" : iLinkFieldCount = CInt(Val(kvpair.Value))
                    End Select
                Next

                bRetVal = iLinkFieldCount > 1

            End If

            Return bRetVal

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Populate the OMRField instance.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ProcessOMRFieldSection( _
                    ByVal oSection As Dictionary(Of String, String), _
                    ByVal oField As OMRField, _
                    ByVal bLinkStart As Boolean, _
                    ByVal iLinkGroup As Integer) As Boolean

        Try

            ' Copies OMR field settings from an already-parsed section dictionary onto oField. It
            ' either returns True or throws.
            If oSection Is Nothing OrElse oField Is Nothing Then Throw New System.ArgumentNullException
            For Each kvpair As KeyValuePair(Of String, String) In oSection
                Select Case kvpair.Key.Trim.ToUpper
                    ' CShort throws OverflowException for values outside the Short range, which
                    ' aborts the whole read.
                    Case "CGAP" : oField.ColGap = CShort(Val(kvpair.Value))
                    ' Empty EXTR values are skipped so no empty item is added to Extra.
                    Case "EXTR" : If kvpair.Value.Length > 0 Then oField.Extra.AddDelimitedString(kvpair.Value)
                    Case "FTYP" : oField.Type = CType(Val(kvpair.Value), Template.rooOMRFieldType)
                    Case "NCOL" : oField.NumCols = CShort(Val(kvpair.Value))
                    Case "NROW" : oField.NumRows = CShort(Val(kvpair.Value))
                    Case "PTRN"
                        ' Each character with code 215 becomes a vertical tab in the stored
                        ' pattern.
                        oField.Pattern = kvpair.Value.Replace(Chr(215), ControlChars.VerticalTab)
                        ' Only when the pattern lacks Constants.QuestionCharacter is each
                        ' character with code 63 rewritten as that constant; otherwise the pattern
                        ' is left as stored.
                        If Not oField.Pattern.Contains(Constants.QuestionCharacter) Then
                            Dim sPattern As String = String.Empty
                            For Each sChar As Char In oField.Pattern
                                If Asc(sChar) = 63 Then
                                    sPattern &= Constants.QuestionCharacter
                                Else
                                    sPattern &= sChar
                                End If
                            Next
                            oField.Pattern = sPattern
                        End If
                    Case "RGAP" : oField.RowGap = CShort(Val(kvpair.Value))
                    Case "SCOL" : oField.StartCol = CShort(Val(kvpair.Value))
                    Case "SROW" : oField.StartRow = CShort(Val(kvpair.Value))
                End Select

            Next

            ' Link settings come from the caller, not from the section, and are applied after the
            ' loop so no section key can override them.
            oField.LinkStart = bLinkStart
            oField.LinkGroup = iLinkGroup

            Return True

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

End Module
