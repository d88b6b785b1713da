Imports System.IO
Imports System.Text
Partial Friend Module Utilities

#Region "Batch Templates"
    ''' <summary>
    ''' Creates a Batch Template based on the given Template File names
    ''' </summary>
    ''' <param name="sBatchTemplate">Path to where the new batch template file will be created.</param>
    ''' <param name="sTemplate">The path to the main template.</param>
    ''' <param name="sHeaderTemplatesArr">Array containing all the header templates to be included.</param>
    ''' <returns>Boolean indicating success.</returns>
    Friend Function SaveBatchTemplate(sBatchTemplate As String, sTemplate As String, sHeaderTemplatesArr() As String) As Boolean
        ' The content is written to a temp file first, so an exception while writing leaves any
        ' existing batch file untouched.
        Dim sTemp As String = Path.GetTempFileName()
        Try

            'Validate
            For Each sHeader As String In sHeaderTemplatesArr
                ' Everything is validated before any writing. A missing file throws instead of
                ' returning False, headers being checked before the main template.
                If File.Exists(sHeader) = False Then
                    Throw New ArgumentException(String.Format(My.Resources.ExceptionMissingHeaderTemplate, sHeader))
                End If
            Next
            If File.Exists(sTemplate) = False Then
                Throw New ArgumentException(String.Format(My.Resources.ExceptionMissingBaseTemplate, sTemplate))
            End If

            'Write the file
            Using sw As New StreamWriter(sTemp, False, Encoding.Default)
                sw.WriteLine(DebugDetection.EmbeddedStringTable.ReadString(10648))
                sw.WriteLine(DebugDetection.EmbeddedStringTable.ReadString(8497) & sTemplate)
                ' The main section comes first and the header section last, because the reader
                ' treats every line after the header section line as a header path.
                sw.WriteLine()
                sw.WriteLine(DebugDetection.EmbeddedStringTable.ReadString(10669))
                For Each sHeader As String In sHeaderTemplatesArr
                    sw.WriteLine(DebugDetection.EmbeddedStringTable.ReadString(8497) & sHeader)
                Next
            End Using

            'Save the file to the sBatchTemplate Path
            If File.Exists(sBatchTemplate) Then
                File.Delete(sBatchTemplate)
            End If
            ' Overwrite is set even though the target was just deleted, so the copy still succeeds
            ' if the file reappears in between.
            File.Copy(sTemp, sBatchTemplate, True)
            File.Delete(sTemp)
            Return File.Exists(sBatchTemplate)

        Catch Ex As Exception
            Throw
        Finally
            Try
                ' On success the temp file is already gone. This covers the paths where an
                ' exception skipped the delete above.
                If File.Exists(sTemp) Then
                    File.Delete(sTemp)
                End If
            Catch ex As Exception
                'Swallow
                'Can't delete the temp file.  At the worst, this will leave
                'one behind in the system temp folder, which isn't anything
                'to lose sleep over.
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Static method that may be called outside of a template to read
    ''' the contents of a batch template.  If successfull, template
    ''' files will be read and added to the oBatchTemplate passed as
    ''' a parameter.
    ''' </summary>
    ''' <param name="oBatchTemplate">Template object that will contain an aggregate of all
    ''' header and main templates listed in the batch template.</param>
    ''' <param name="sBatchTemplate">Path to the batch template file.</param>
    ''' <returns>Boolean value indicating whether or not the template was successfully
    ''' read and merged into the Template class.</returns>
    Friend Function ReadBatchTemplate(oBatchTemplate As Template, _
                                      sBatchTemplate As String) As Boolean
        Return ReadBatchTemplate(oBatchTemplate, sBatchTemplate, String.Empty)
    End Function

    ''' <summary>
    ''' Static method that may be called outside of a template to read
    ''' the contents of a batch template.  If successfull, template
    ''' files will be read and added to the oBatchTemplate passed as
    ''' a parameter.
    ''' </summary>
    ''' <param name="oBatchTemplate">Template object that will contain an aggregate of all
    ''' header and main templates listed in the batch template.</param>
    ''' <param name="sBatchTemplate">Path to the batch template file.</param>
    ''' <param name="sTemplatesDir">Directory where the next templates exist.</param>
    ''' <returns>Boolean value indicating whether or not the template was successfully
    ''' read and merged into the Template class.</returns>
    Friend Function ReadBatchTemplate(oBatchTemplate As Template, _
                                      sBatchTemplate As String, _
                                      sTemplatesDir As String) As Boolean
        Try
            Dim sLine As String = String.Empty
            Dim vHeaders As New List(Of String)
            Dim sMainTemplate As String = String.Empty
            Dim vTemplates As New List(Of Template)
            Dim sTemplate As String

            'Load the batch template file
            If File.Exists(sBatchTemplate) = False Then
                Throw New ArgumentException(My.Resources.ExceptionTemplateDoesNotExist)
            End If

            'Read the batch template file
            Using sr As New StreamReader(sBatchTemplate, System.Text.Encoding.Default)
                Do While (sr.EndOfStream = False)
                    ' Case Else may already have read the next line. A line that starts with this
                    ' prefix is kept for the Select rather than replaced, so a section line read
                    ' ahead is not skipped.
                    If sLine.StartsWith(DebugDetection.EmbeddedStringTable.ReadString(7644)) = False Then
                        ' Section lines are trimmed and upper-cased before matching. Entry lines
                        ' below are only trimmed, because they hold paths.
                        sLine = sr.ReadLine.Trim.ToUpper
                    End If
                    Select Case sLine
                        Case DebugDetection.EmbeddedStringTable.ReadString(10688)
                            sLine = sr.ReadLine.Trim
                            ' The path is taken from after the first '='. With no '=' IndexOf
                            ' gives -1, so Substring(0) keeps the whole line.
                            sMainTemplate = sLine.Substring(sLine.IndexOf("="c) + 1)
                            ' Lookup order is the recorded path, then the batch file's folder,
                            ' then sTemplatesDir, then back to the recorded path. When
                            ' sTemplatesDir does not exist, the batch-folder candidate is kept
                            ' even if no file is there.
                            If Not File.Exists(sMainTemplate) Then
                                'Maybe the user just moved the directory without editing the BatchTemplate in a text editor.
                                sLine = Path.Combine(Path.GetDirectoryName(sBatchTemplate), Path.GetFileName(sMainTemplate))
                                If Not File.Exists(sLine) Then
                                    'Do we a path for that?
                                    If Directory.Exists(sTemplatesDir) Then
                                        sLine = Path.Combine(sTemplatesDir, Path.GetFileName(sMainTemplate))
                                        If Not File.Exists(sLine) Then
                                            'Don't bother pointing at it now..  check the template's logic handles missing templates..
                                            sLine = sMainTemplate
                                        End If
                                    End If
                                End If
                                sMainTemplate = sLine
                            End If
                        Case DebugDetection.EmbeddedStringTable.ReadString(10709)
                            ' This inner loop reads to end of file, so every remaining line, blank
                            ' ones included, becomes a header path. The header section must
                            ' therefore stay last, as SaveBatchTemplate writes it.
                            Do While (sr.EndOfStream = False)
                                sLine = sr.ReadLine.Trim
                                sTemplate = sLine.Substring(sLine.IndexOf("="c) + 1)
                                If Not File.Exists(sTemplate) Then
                                    'Maybe the user just moved the directory without editing the BatchTemplate in a text editor.
                                    sLine = Path.Combine(Path.GetDirectoryName(sBatchTemplate), Path.GetFileName(sTemplate))
                                    If Not File.Exists(sLine) Then
                                        'Do we happen to have a path for that?
                                        If Directory.Exists(sTemplatesDir) Then
                                            sLine = Path.Combine(sTemplatesDir, Path.GetFileName(sTemplate))
                                            If Not File.Exists(sLine) Then
                                                'Don't bother pointing at it now..  check the template's logic handles missing templates..
                                                sLine = sTemplate
                                            End If
                                        End If
                                    End If
                                    sTemplate = sLine
                                End If
                                vHeaders.Add(sTemplate)
                            Loop
                        Case Else
                            If sr.EndOfStream = False Then
                                sLine = sr.ReadLine.Trim.ToUpper
                            End If

                    End Select
                Loop
            End Using

            'HeaderTemplates
            For Each sHeaderTemplate As String In vHeaders
                Dim oHeader As New Template
                'The Batch Template has already been authenticated, so push along
                'the Authenticated=True quibble..
                oHeader.SetAuthenticated(True)
                ' A header that fails to read is left out without an error, so the merge sees
                ' fewer templates than the batch file lists.
                If ReadTemplate(sHeaderTemplate, oHeader, False) = True Then
                    vTemplates.Add(oHeader)
                End If
            Next

            'MainTemplate
            Dim oTemplate As New Template
            'The Batch Template has already been authenticated, so push along
            'the Authenticated=True quibble..
            oTemplate.SetAuthenticated(True)
            ' The main template is added after every header. MergeBatch treats the last list entry
            ' as the main template and takes its settings and respondent ID from it.
            If ReadTemplate(sMainTemplate, oTemplate, False) = True Then
                vTemplates.Add(oTemplate)
            Else
                Return False
            End If

            'Merge into the Batch Template
            Dim bMerged As Boolean = MergeBatch(vTemplates, oBatchTemplate)
            If bMerged Then
                ' FileName is set only when the merge succeeded.
                oBatchTemplate.FileName = sBatchTemplate
            End If
            Return bMerged

        Catch Ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Merges two or more templates together into a Batch.
    ''' </summary>
    ''' <param name="oUnmergedTemplates">The templates to be merged</param>
    ''' <param name="oMergedTemplate">The Merged Template</param>
    ''' <returns>Boolean value indicating success.</returns>
    Friend Function MergeBatch(oUnmergedTemplates As List(Of Template), _
                               oMergedTemplate As Template) As Boolean
        Try
            'Hornswoggle- Make sure the passed parameters are valid
            If oUnmergedTemplates Is Nothing OrElse oUnmergedTemplates.Count <= 1 OrElse oMergedTemplate Is Nothing Then
                Throw New ArgumentNullException
            End If

            'First, clear the merged template
            oMergedTemplate.Clear()

            'Collect some template info from the last template
            Dim pageHeight As Double = oUnmergedTemplates.Last.PageHeight
            Dim pageWidth As Double = oUnmergedTemplates.Last.PageWidth
            Dim orientation As Template.rooFormOrientation = Template.rooFormOrientation.None
            Dim readType As Template.rooTemplateReadType = Template.rooTemplateReadType.None
            orientation = oUnmergedTemplates.Last.Orientation
            readType = oUnmergedTemplates.Last.ReadType

            'Copy the pages of each template into the merged template.
            'The last template establishes the respondent ID values.
            For Each oTemplate As Template In oUnmergedTemplates
                If oTemplate.Authenticated = False Then
                    Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
                End If
                'Hornswoggle, Make sure the pageID fields exist
                If Not oTemplate.IDFieldsExist(Template.rooIDType.Page) Then
                    Throw New ArgumentException(My.Resources.ExceptionMergeMissingPageID)
                End If
                'Hornswoggle- Make sure that we don't have multiple respondent IDs
                If oUnmergedTemplates.IndexOf(oTemplate) + 1 < oUnmergedTemplates.Count Then
                    If oTemplate.IDFieldsExist(Template.rooIDType.Respondent) Then
                        Throw New ArgumentException(My.Resources.ExceptionMergeInvalidRespondentID)
                    End If
                End If
                'Hornswoggle- Make sure that all pages have the same height, width and orientiation
                If pageHeight <> oTemplate.PageHeight OrElse _
                    pageWidth <> oTemplate.PageWidth OrElse _
                    orientation <> oTemplate.Orientation Then
                    Throw New ArgumentException(My.Resources.ExceptionMergeDifferentSizes)
                End If
                'Hornswoggle- Make sure that all templates are identical in their type (i.e. VarForm)
                If readType <> oTemplate.ReadType Then
                    Throw New ArgumentException(My.Resources.ExceptionMergeDifferentTemplateTypes)
                End If

                'Merge the templates (make a deep copy)
                For Each oPage As Page In oTemplate.Pages
                    ' Pages are deep-copied so the merged template does not share page objects
                    ' with the source templates.
                    oMergedTemplate.Pages.Add(oPage.Copy(True, True))
                Next
            Next

            'Make sure it's handled correctly
            If oMergedTemplate.Attributes.ContainsKey(DebugDetection.EmbeddedStringTable.ReadString(7827)) Then
                oMergedTemplate.Attributes.Remove(DebugDetection.EmbeddedStringTable.ReadString(7827))
            End If
            If oMergedTemplate.Attributes.ContainsKey(DebugDetection.EmbeddedStringTable.ReadString(7792)) Then
                oMergedTemplate.Attributes.Remove(DebugDetection.EmbeddedStringTable.ReadString(7792))
            End If
            If oMergedTemplate.Attributes.ContainsKey(DebugDetection.EmbeddedStringTable.ReadString(7862)) Then
                oMergedTemplate.Attributes.Remove(DebugDetection.EmbeddedStringTable.ReadString(7862))
            End If
            'Copy over the other template information
            oMergedTemplate.Columns = oUnmergedTemplates.Last.Columns
            oMergedTemplate.ColumnWidth = oUnmergedTemplates.Last.ColumnWidth
            oMergedTemplate.Duplex = oUnmergedTemplates.Last.Duplex
            oMergedTemplate.Editable = oUnmergedTemplates.Last.Editable
            oMergedTemplate.HardwareScore = oUnmergedTemplates.Last.HardwareScore
            oMergedTemplate.Orientation = oUnmergedTemplates.Last.Orientation
            oMergedTemplate.PageHeight = oUnmergedTemplates.Last.PageHeight
            oMergedTemplate.PageWidth = oUnmergedTemplates.Last.PageWidth
            oMergedTemplate.ReadType = oUnmergedTemplates.Last.ReadType
            oMergedTemplate.RowBottomMargin = oUnmergedTemplates.Last.RowBottomMargin
            oMergedTemplate.RowTopMargin = oUnmergedTemplates.Last.RowTopMargin
            oMergedTemplate.Valid = oUnmergedTemplates.Last.Valid
            ' With three headers and a main template, HeaderCount is 3. If the headers have 2
            ' pages each and the main has 4, the merge holds 10 pages and HeaderPageCount is 6.
            oMergedTemplate.HeaderCount = oUnmergedTemplates.Count - 1
            oMergedTemplate.HeaderPageCount = oMergedTemplate.Pages.Count - oUnmergedTemplates.Last.Pages.Count
            oMergedTemplate.HeaderItemCount = oMergedTemplate.ItemCount() - oUnmergedTemplates.Last.ItemCount()

            ' Success needs more than one page in total, not merely a merge without errors.
            Return oMergedTemplate.Pages.Count > 1
        Catch Ex As Exception
            Throw
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Helper Class For Sorting The Read Marks
    ''' </summary>
    Public Structure rooReadMark
        Public TopLeft As rooReadPoint
        Public BottomRight As rooReadPoint
        Public Height As Short
        Public Width As Short
        Public PercentFilled As Short
        Public IsGrouped As Boolean
        Public LargeMark As Short
        Public NumFilledPixels As Short
        Public Group As Short
        Public Normal As Boolean


    End Structure

    Public Structure rooReadPoint
        Public x As Short
        Public y As Short

    End Structure

End Module
