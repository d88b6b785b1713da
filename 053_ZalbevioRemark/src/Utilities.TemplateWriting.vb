' Writes a Template to a text stream as INI-style sections: one [Form] section, then a [Page]
' section for each page, and under each page an optional [Link] header, [Field] sections and their
' [Question] sections, each made of Key=value lines. Before writing, it checks the Form, Page and
' Respondent ID fields. For Office-type templates with registerFields set, it also rebuilds each
' page's ID attributes and registers OMR and auto-detect image fields against the page image.
' Validation problems do not throw. They set isTemplateInvalid and warningMessage, which later
' become the Valid and InvalidReason lines. Free-text values have their line breaks replaced so
' every value stays on a single line.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO
Imports Open.Collections
Imports ResourcesTools = Zalbevio.Remark.My.Resources.Resources

Imports Zalbevio.Remark.Cloud.Common
Imports Zalbevio.Remark.Security.Manager
Imports Zalbevio.Remark.Image


Partial Friend Module Utilities

    ''' <summary>
    ''' Only a null stream or template, or a page collection that shrinks during validation, throws
    ''' directly from this method. The incoming isTemplateInvalid value is the starting state. The
    ''' Page and Respondent checks run only while it is False, and the Form check overwrites it only
    ''' when Form ID fields exist. The result is reported through the ByRef flag and message; the
    ''' return value is True whenever the method reaches the end.
    ''' </summary>
    Private Function SaveTemplate(ByVal stream As StreamWriter, ByVal template As Template, ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String, ByVal registerFields As Boolean) As Boolean
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If template Is Nothing Then Throw New ArgumentNullException("template")
        ' The page count is taken before validation and registration so the guard after them can
        ' detect pages lost along the way.
        Dim pageCount As Integer = template.Pages.Count
        Dim idField As Field = Nothing
        Dim idQuestion As Question = Nothing
        ' The checks form a chain: each later ID type is checked only if no earlier check failed.
        ' warningMessage therefore holds the reason from the first failing check.
        If template.IDFieldsExist(Template.IDType.Form) Then
            isTemplateInvalid = Not template.IDFieldsValid(Template.IDType.Form, warningMessage)
        End If
        If Not isTemplateInvalid AndAlso template.IDFieldsExist(Template.IDType.Page) Then
            isTemplateInvalid = Not template.IDFieldsValid(Template.IDType.Page, warningMessage)
        End If
        If Not isTemplateInvalid AndAlso template.IDFieldsExist(Template.IDType.Respondent) Then
            isTemplateInvalid = Not template.IDFieldsValid(Template.IDType.Respondent, warningMessage)
        End If
        ' The cached Form and Page validity flags are cleared so they are rebuilt below, either in
        ' the Office branch or just before the [Form] section is written.
        If template.Attributes.ContainsKey(PageIDFieldsValid) Then template.Attributes.Remove(PageIDFieldsValid)
        If template.Attributes.ContainsKey(FormIDFieldsValid) Then template.Attributes.Remove(FormIDFieldsValid)
        ' NOTE: Read Template does not need to write this info (the Read Doc contains it) - this segment exists to handle legacy Remark Office OMR Templates.
        If template.Type = Template.ReadType.Office Then
            ' Field registration and the per-page ID attributes are rebuilt only when the caller
            ' asks for it. Other Office templates are written with the page attributes they
            ' already carry.
            If registerFields Then
                ' ONLY TRANSFER PAGE IDs IF THEY ARE NOT TEMPLATE IDs... (uses the new Attributes (before the tests used to have IDFields...we have to read from attributes at this point)
                If template.FieldCount(Function(f) Not f.Read) = 0 Then
                    ' This is the fully built case, where no field has Read turned off. Here
                    ' validity is computed for every ID type. When Form ID fields are absent,
                    ' formValid stays False.
                    Dim formValid As Boolean
                    If template.IDFieldsExist(Template.IDType.Form) Then
                        formValid = template.IDFieldsValid(Template.IDType.Form)
                    End If
                    ' CInt of a Boolean gives -1 for True and 0 for False, so the attribute holds
                    ' "-1" or "0". The page loop below reads it back with CBoolean.
                    template.Attributes(FormIDFieldsValid) = CStr(CInt(formValid))
                    If template.IDFieldsExist(Template.IDType.Page) Then
                        ' The Page flag is stored whether it is valid or not. The Respondent flag
                        ' depends on it.
                        Dim pageValid As Boolean = template.IDFieldsValid(Template.IDType.Page)
                        template.Attributes(PageIDFieldsValid) = CStr(CInt(pageValid))
                        ' The Respondent flag is True only when the Page ID is valid and
                        ' Respondent ID fields both exist and are valid. For example, a valid
                        ' Respondent ID under an invalid Page ID is stored as "0".
                        Dim respondentValid As Boolean
                        If pageValid AndAlso template.IDFieldsExist(Template.IDType.Respondent) Then
                            respondentValid = template.IDFieldsValid(Template.IDType.Respondent)
                        End If
                        template.Attributes(RespondentIDFieldsValid) = CStr(CInt(respondentValid))
                    Else
                        ' When there are no Page ID fields, both Page and Respondent are marked
                        ' "0", so the page loop writes no Page or Respondent ID positions.
                        template.Attributes(PageIDFieldsValid) = CStr(CInt(False))
                        template.Attributes(RespondentIDFieldsValid) = CStr(CInt(False))
                    End If
                Else
                    ' For those that are evaluating Templates that are in the middle of creation, set these fields to false if they did not exist
                    If Not template.IDFieldsExist(Template.IDType.Form) Then template.Attributes(FormIDFieldsValid) = CStr(CInt(False))
                    ' Here the template is partly built. Only ID types that lack fields are forced
                    ' to "0". Flags for types that do have fields are not set here. The Form and
                    ' Page flags therefore stay absent after the clearing above, and the page loop
                    ' treats absent as False.
                    If Not template.IDFieldsExist(Template.IDType.Page) Then
                        template.Attributes(PageIDFieldsValid) = CStr(CInt(False))
                        template.Attributes(RespondentIDFieldsValid) = CStr(CInt(False))
                    End If
                End If
                ' ONLY TRANSFER PAGE IDs IF THEY ARE NOT TEMPLATE IDs...
                Dim currentimage As String = String.Empty
                ' This flag is sticky. Once any page with an existing image file is missing its
                ' width, height or either DPI, SetTemplateImageAttributes runs after the loop.
                Dim setImageAttributes As Boolean
                For Each page As Page In template.Pages.Values
                    ' Stale ID positions are removed from every page reached by the loop. Only
                    ' pages that still carry a valid ID field get them written back below.
                    If page.Attributes.ContainsKey(FormIDField) Then page.Attributes.Remove(FormIDField)
                    If page.Attributes.ContainsKey(FormIDQuestion) Then page.Attributes.Remove(FormIDQuestion)
                    If page.Attributes.ContainsKey(FormIDIndex) Then page.Attributes.Remove(FormIDIndex)
                    If page.Attributes.ContainsKey(FormIDValue) Then page.Attributes.Remove(FormIDValue)
                    If page.Attributes.ContainsKey(FormIDAdd) Then page.Attributes.Remove(FormIDAdd)

                    If page.Attributes.ContainsKey(PageIDField) Then page.Attributes.Remove(PageIDField)
                    If page.Attributes.ContainsKey(PageIDQuestion) Then page.Attributes.Remove(PageIDQuestion)
                    If page.Attributes.ContainsKey(PageIDIndex) Then page.Attributes.Remove(PageIDIndex)
                    If page.Attributes.ContainsKey(PageIDValue) Then page.Attributes.Remove(PageIDValue)
                    If page.Attributes.ContainsKey(PageIDAdd) Then page.Attributes.Remove(PageIDAdd)

                    If page.Attributes.ContainsKey(RespondentIDField) Then page.Attributes.Remove(RespondentIDField)
                    If page.Attributes.ContainsKey(RespondentIDQuestion) Then page.Attributes.Remove(RespondentIDQuestion)
                    If page.Attributes.ContainsKey(RespondentIDIndex) Then page.Attributes.Remove(RespondentIDIndex)
                    If page.Attributes.ContainsKey(RespondentIDAdd) Then page.Attributes.Remove(RespondentIDAdd)

                    ' An ID field's position is stored as 1-based numbers. For example, a field at
                    ' index 2 whose question is at index 0 gives FormIDField "3" and
                    ' FormIDQuestion "1". FormIDIndex is the item index of that question within
                    ' the field, plus one.
                    If If(template.Attributes.ContainsKey(FormIDFieldsValid), CBoolean(template.Attributes(FormIDFieldsValid)), False) Then
                        ' Attributes are written only when both the returned field and idQuestion
                        ' are non-Nothing.
                        idField = page.IDField(Template.IDType.Form, idQuestion)
                        If idField IsNot Nothing AndAlso idQuestion IsNot Nothing Then
                            page.Attributes(FormIDField) = CStr(idField.ReturnIndex() + 1)
                            page.Attributes(FormIDQuestion) = CStr(idQuestion.ReturnIndex() + 1)
                            page.Attributes(FormIDIndex) = CStr(idField.GetItemIndex(idQuestion.ReturnIndex()) + 1)
                            page.Attributes(FormIDValue) = idQuestion.IDValue
                            page.Attributes(FormIDAdd) = CStr(CInt(idQuestion.IDAdd))
                        End If
                    End If

                    ' Page ID positions are written when the Page flag is True. Respondent
                    ' positions are looked up only inside this block, so a page without a Page ID
                    ' never gets Respondent positions. idField and idQuestion are reused and
                    ' overwritten at each level.
                    If If(template.Attributes.ContainsKey(PageIDFieldsValid), CBoolean(template.Attributes(PageIDFieldsValid)), False) Then
                        idField = page.IDField(Template.IDType.Page, idQuestion)
                        If idField IsNot Nothing AndAlso idQuestion IsNot Nothing Then
                            page.Attributes(PageIDField) = CStr(idField.ReturnIndex() + 1)
                            page.Attributes(PageIDQuestion) = CStr(idQuestion.ReturnIndex() + 1)
                            page.Attributes(PageIDIndex) = CStr(idField.GetItemIndex(idQuestion.ReturnIndex()) + 1)
                            page.Attributes(PageIDValue) = idQuestion.IDValue
                            page.Attributes(PageIDAdd) = CStr(CInt(idQuestion.IDAdd))
                            If If(template.Attributes.ContainsKey(RespondentIDFieldsValid), CBoolean(template.Attributes(RespondentIDFieldsValid)), False) Then
                                idField = page.IDField(Template.IDType.Respondent, idQuestion)
                                If idField IsNot Nothing AndAlso idQuestion IsNot Nothing Then
                                    page.Attributes(RespondentIDField) = CStr(idField.ReturnIndex() + 1)
                                    page.Attributes(RespondentIDQuestion) = CStr(idQuestion.ReturnIndex() + 1)
                                    page.Attributes(RespondentIDIndex) = CStr(idField.GetItemIndex(idQuestion.ReturnIndex()) + 1)
                                    ' Unlike Form and Page, no value attribute is written for the
                                    ' Respondent ID.
                                    page.Attributes(RespondentIDAdd) = CStr(CInt(idQuestion.IDAdd))
                                End If
                            End If
                        End If
                    End If

                    currentimage = page.ImageFile
                    ' There are two registration paths. With an image file on disk, fields are
                    ' registered against the loaded image. Without one, OMR fields must already
                    ' hold registered bounds.
                    If File.Exists(currentimage) Then
                        ' The check runs only until the flag first becomes True, since the flag is
                        ' never reset.
                        If Not setImageAttributes Then setImageAttributes = (page.ImageWidth = 0 OrElse page.ImageHeight = 0 OrElse page.XDPI = 0 OrElse page.YDPI = 0)
                        ' A page with no fields skips image loading entirely.
                        If page.Fields.Any() Then
                            ' LoadImage, CalculateFilledPixels, the Register calls and
                            ' Externs.CUnloadImage all work on one image loaded through native
                            ' calls. The shared lock keeps another thread from swapping that image
                            ' mid-registration. The unload runs after the Try, so it happens
                            ' whether or not registration failed.
                            SyncLock Template.ImageLock
                                Try
                                    ' A failed load is reported with the 1-based page number.
                                    ' Through the Catch below, it becomes the warning message
                                    ' rather than an exception leaving the method.
                                    If Not LoadImage(currentimage) Then Throw New InvalidOperationException(String.Format(CultureInfo.InvariantCulture, ResourcesTools.ExceptionInvalidTemplatePageImage, page.ReturnIndex() + 1))
                                    CalculateFilledPixels(page)
                                    For Each currField As Field In page.Fields.Values
                                        ' Only OMR fields and auto-detect image fields are
                                        ' registered. In VB a Dim inside a loop keeps its value
                                        ' between iterations. Any other field leaves registerTest
                                        ' at its previous value, which is 0, because a nonzero
                                        ' value throws before the next iteration.
                                        Dim registerTest As Integer
                                        Select Case currField.RecognitionType
                                            Case Template.RecognitionType.OMR
                                                registerTest = RegisterOMR(DirectCast(currField, OMRField), True)
                                            Case Template.RecognitionType.Image
                                                Dim _MarkField As ImageField = DirectCast(currField, ImageField)
                                                If _MarkField.AutoDetect Then
                                                    registerTest = RegisterImage(_MarkField)
                                                End If
                                        End Select
                                        ' A nonzero registration code aborts the page's
                                        ' registration. The message carries the 1-based field
                                        ' number, the 1-based page number and the raw code.
                                        If registerTest <> 0 Then Throw New InvalidOperationException(String.Format(CultureInfo.InvariantCulture, ResourcesTools.ExceptionFieldRegistrationFailed, currField.ReturnIndex() + 1, page.ReturnIndex() + 1, registerTest))
                                    Next
                                Catch ex As Exception
                                    ' Any exception in the load or registration becomes the
                                    ' template's invalid reason. The remaining fields on the page
                                    ' are skipped.
                                    isTemplateInvalid = True
                                    warningMessage = ex.Message
                                End Try
                                Externs.CUnloadImage()
                            End SyncLock
                        End If
                    Else
                        ' Without an image, only OMR fields are checked. Image, barcode, OCR and
                        ' ICR fields pass without any registration test.
                        Try
                            For Each currField As Field In page.Fields.Values
                                If currField.RecognitionType = Template.RecognitionType.OMR Then
                                    ' Description: Does each page's OMR fields' register bounds -coordinates not (0,0) up to image width x height?
                                    ' Result: The page fails with 'Template is NOT registered. NO image for OMR fields.'.
                                    If Not CType(currField, OMRField).IsRegistered() Then
                                        ' The first unregistered OMR field stops the check. Its
                                        ' 1-based field and page numbers go into the warning.
                                        Throw New InvalidOperationException(String.Format(CultureInfo.InvariantCulture, ResourcesTools.ExceptionFieldRegistrationFailedNoImage, currField.ReturnIndex() + 1, page.ReturnIndex() + 1))
                                    End If
                                End If
                            Next
                        Catch ex As Exception
                            isTemplateInvalid = True
                            warningMessage = ex.Message
                        End Try
                    End If
                    ' The loop stops at the first page that makes the template invalid. Later
                    ' pages are neither registered nor have their ID attributes refreshed.
                    If isTemplateInvalid Then
                        Exit For
                    End If
                Next
                ' Image attributes are still filled in even when the loop stopped early on an
                ' invalid page.
                If setImageAttributes Then
                    SetTemplateImageAttributes(template)
                End If
            End If
        End If

        If Not isTemplateInvalid Then

            ' Trigger fields are checked only when every earlier check passed. The same ByRef flag
            ' and message are passed in, so ValidateTriggerFields can still mark the template
            ' invalid.
            ValidateTriggerFields(template, isTemplateInvalid, warningMessage)

        End If

        ' Validation and registration must not remove pages. A smaller count than before means the
        ' page collection was changed, and nothing is written.
        If template.Pages.Count < pageCount Then Throw New Exception(ResourcesTools.ExceptionCorruptTemplatePagesCollection)

        ' This fills in the flags that the Office branch did not set, such as for non-Office
        ' templates or when registerFields is False. The validity is computed directly without
        ' storing a "-1" or "0" string.
        If Not template.Attributes.ContainsKey(FormIDFieldsValid) Then template.Attributes(FormIDFieldsValid) = template.IDFieldsValid(Template.IDType.Form)
        If Not template.Attributes.ContainsKey(PageIDFieldsValid) Then template.Attributes(PageIDFieldsValid) = template.IDFieldsValid(Template.IDType.Page)
        ' Valid mirrors the outcome of all the checks above, and it is written as the last line of
        ' the [Form] section.
        template.Valid = Not isTemplateInvalid
        ' These newline sequences are replaced in free-text values so that each Key=value entry
        ' stays on one physical line. Otherwise a line-based reader would treat the rest of a
        ' value as a new key.
        Dim lines As List(Of String) = New List(Of String) From {vbCrLf, vbCr, vbLf}
        stream.WriteLine("[Form]")
        ' The attribute dictionary is flattened with DictionaryToString using tab and pipe
        ' separators. The line is omitted when there are no attributes.
        If template.Attributes.Any() Then stream.WriteLine("Attributes=" & Utilities.Methods.ReplaceAll(DictionaryToString(template.Attributes, vbTab, "|"), lines, Space(1)))
        stream.WriteLine("Columns=" & template.Columns)
        ' Floating-point values go through DoubleToInvariantString, so the decimal separator does
        ' not depend on the current culture. Integers and enums are concatenated directly.
        stream.WriteLine("ColumnWidth=" & DoubleToInvariantString(template.ColumnWidth))
        stream.WriteLine("Description=" & Utilities.Methods.ReplaceAll(template.Description, lines, Space(1)))
        stream.WriteLine("Duplex=" & CInt(template.Duplex))
        stream.WriteLine("HeaderCount=" & template.HeaderCount)
        stream.WriteLine("HeaderItemCount=" & template.HeaderItemCount)
        stream.WriteLine("HeaderPageCount=" & template.HeaderPageCount)
        stream.WriteLine("Name=" & template.FileName)
        ' The page, field and item counts are computed from the current collections at write time,
        ' not taken from stored values.
        stream.WriteLine("NumPages=" & template.Pages.Count)
        stream.WriteLine("NumFields=" & template.FieldCount())
        stream.WriteLine("NumItems=" & template.ItemCount())
        stream.WriteLine("Orientation=" & CInt(template.Orientation))
        stream.WriteLine("PageHeight=" & DoubleToInvariantString(template.PageHeight))
        stream.WriteLine("PageWidth=" & DoubleToInvariantString(template.PageWidth))
        stream.WriteLine("RDDName=" & template.KeyName)
        stream.WriteLine("ReadType=" & CInt(template.Type))
        stream.WriteLine("RowBottomMargin=" & DoubleToInvariantString(template.RowBottomMargin))
        stream.WriteLine("RowTopMargin=" & DoubleToInvariantString(template.RowTopMargin))
        stream.WriteLine("SelfScore=" & CInt(template.HardwareScore))
        stream.WriteLine("Tag=" & Utilities.Methods.ReplaceAll(template.Tag, lines, Space(1)))
        stream.WriteLine("Version=" & CInt(VersionType.Current))
        ' CompatibleVersion depends on field content. If even one field reports IsAsync, the file
        ' is marked CompatibleWithCloudAsync; otherwise it is marked CompatibleWithoutCloudAsync.
        stream.WriteLine("CompatibleVersion=" & CInt(If(template.FieldCount(Function(_Field) _Field.IsAsync()) > 0, VersionType.CompatibleWithCloudAsync, VersionType.CompatibleWithoutCloudAsync)))
        ' The reason is written only for an invalid template with a non-blank message. A valid
        ' template never gets an InvalidReason line.
        If Not template.Valid AndAlso Not String.IsNullOrWhiteSpace(warningMessage) Then stream.WriteLine("InvalidReason=" & Utilities.Methods.ReplaceAll(warningMessage, lines, Space(1)))
        stream.WriteLine("Valid=" & CInt(template.Valid))

        ' linkcounter is declared outside the page loop, so a link group's countdown carries
        ' across page boundaries. It counts the fields still remaining in the current group.
        Dim linkcounter As Integer
        For Each page As Page In template.Pages.Values
            stream.WriteLine()
            stream.WriteLine("[Page]")
            If page.Attributes.Any Then stream.WriteLine("Attributes=" & Utilities.Methods.ReplaceAll(DictionaryToString(page.Attributes, vbTab, "|"), lines, Space(1)))
            stream.WriteLine("ColumnWidth=" & DoubleToInvariantString(page.ColumnWidth))
            stream.WriteLine("DropOutColor=" & CInt(page.DropOutColor))
            stream.WriteLine("DropOutThreshold=" & page.DropOutThreshold)
            stream.WriteLine("Key=" & page.Key)
            ' + binds tighter than &, so the index is incremented before being appended. For
            ' example, a largest field at index 4 writes "LargeField=5".
            stream.WriteLine("LargeField=" & page.LargestFieldIndex() + 1)
            stream.WriteLine("NumFields=" & page.Fields.Count)
            stream.WriteLine("NumItems=" & page.ItemCount())
            stream.WriteLine("Tag=" & Utilities.Methods.ReplaceAll(page.Tag, lines, Space(1)))
            ' TimingMarks is written only when the page has timing marks.
            If page.TimingMarks.Any() Then stream.WriteLine("TimingMarks=" & page.TimingMarks.AsString())
            stream.WriteLine("WeightedRotate=" & page.WeightedRotate)
            stream.WriteLine("XDPI=" & page.XDPI)
            stream.WriteLine("YDPI=" & page.YDPI)
            stream.WriteLine("ImageWidth=" & page.ImageWidth)
            stream.WriteLine("ImageHeight=" & page.ImageHeight)
            stream.WriteLine("FilledPixels=" & page.FilledPixels)
            For Each field As Field In page.Fields.Values
                ' A [Link] header is written before the first field of a linked OMR group and not
                ' before the other members of that group. For example, if LinkCount returns 3, the
                ' header says LinkedFields=3 and the counter drops to 2. The next two fields only
                ' decrement it, and the fourth field may start a new group.
                If linkcounter = 0 Then
                    If field.RecognitionType = Template.RecognitionType.OMR AndAlso DirectCast(field, OMRField).IsLinked Then
                        linkcounter = LinkCount(DirectCast(field, OMRField))
                        If linkcounter > 0 Then
                            stream.WriteLine()
                            stream.WriteLine("[Link]")
                            stream.WriteLine("LinkedFields=" & linkcounter)
                            linkcounter -= 1
                        End If
                    End If
                Else
                    linkcounter -= 1
                End If

                ' Write the field.
                stream.WriteLine()
                stream.WriteLine("[Field]")
                ' The field's attribute dictionary is passed to FilterOutLegacyFieldAttributes
                ' before it is serialized, and only when it has entries.
                If field.Attributes.Count > 0 Then
                    FilterOutLegacyFieldAttributes(field.Attributes)
                    stream.WriteLine("Attributes=" & Utilities.Methods.ReplaceAll(DictionaryToString(field.Attributes, vbTab, "|"), lines, Space(1)))
                End If
                stream.WriteLine("Name=" & Utilities.Methods.ReplaceAll(field.FieldName, lines, Space(1)))
                ' The item count is taken with the False argument, which can differ from the
                ' template-wide NumItems count above.
                stream.WriteLine("NumItems=" & field.ItemCount(False))
                stream.WriteLine("RecogType=" & CInt(field.RecognitionType))
                stream.WriteLine("DataType=" & CInt(field.DataType))
                stream.WriteLine("Orient=" & CInt(field.Orientation))
                stream.WriteLine("Read=" & CInt(field.Read))
                stream.WriteLine("Key=" & field.Key)
                stream.WriteLine("Tag=" & Utilities.Methods.ReplaceAll(field.Tag, lines, Space(1)))
                ' Pattern is written only when it is non-blank. Its line breaks are replaced with
                ' Nothing instead of a space, unlike the other free-text values.
                If Not String.IsNullOrWhiteSpace(field.Pattern) Then stream.WriteLine("Pattern=" & Utilities.Methods.ReplaceAll(field.Pattern, lines, Nothing))
                ' The trigger key is written as LinkQuestionKey. LinkValue follows only when a key
                ' exists and the value is non-empty.
                If Len(field.TriggerKey) > 0 Then
                    stream.WriteLine("LinkQuestionKey=" & field.TriggerKey)
                    If Len(field.TriggerValue) > 0 Then stream.WriteLine("LinkValue=" & field.TriggerValue)
                End If
                ' Keys such as FieldType, Threshold and Extra mean different things for each
                ' recognition type. A reader must interpret them using the RecogType line written
                ' earlier in the same section.
                Select Case field.RecognitionType
                    Case Template.RecognitionType.OMR
                        Dim omr As OMRField = DirectCast(field, OMRField)
                        stream.WriteLine("FieldType=" & CInt(omr.Type))
                        stream.WriteLine("Extra=" & omr.Extra.AsString())
                        stream.WriteLine("ColGap=" & CInt(omr.ColGap))
                        stream.WriteLine("NumCols=" & CInt(omr.NumCols))
                        stream.WriteLine("NumRows=" & CInt(omr.NumRows))
                        stream.WriteLine("RowGap=" & CInt(omr.RowGap))
                        stream.WriteLine("StartCol=" & CInt(omr.StartCol))
                        stream.WriteLine("StartRow=" & CInt(omr.StartRow))
                        stream.WriteLine("Threshold=" & CInt(omr.Threshold))
                    Case Template.RecognitionType.Image
                        Dim markField As ImageField = DirectCast(field, ImageField)
                        stream.WriteLine("FieldType=" & CInt(markField.Type))
                        ' Clip fields write the clip keys, DataEntry fields write only
                        ' ImageFillPrompt, and ClipData fields write both sets. Other image types
                        ' write none of them.
                        If markField.Type = Template.ImageFieldType.Clip Then
                            stream.WriteLine("ImageClipFile=" & markField.ClipFile)
                            stream.WriteLine("ImageClipType=" & CInt(markField.ClipType))
                            stream.WriteLine("ImageClipCompression=" & CInt(markField.ClipCompression))
                            stream.WriteLine("ImageClipAddColumn=" & CInt(markField.ClipAddColumn))
                        ElseIf markField.Type = Template.ImageFieldType.DataEntry Then
                            stream.WriteLine("ImageFillPrompt=" & CInt(markField.FillPrompt))
                        ElseIf markField.Type = Template.ImageFieldType.ClipData Then
                            stream.WriteLine("ImageClipFile=" & markField.ClipFile)
                            stream.WriteLine("ImageClipType=" & CInt(markField.ClipType))
                            stream.WriteLine("ImageClipCompression=" & CInt(markField.ClipCompression))
                            stream.WriteLine("ImageClipAddColumn=" & CInt(markField.ClipAddColumn))
                            stream.WriteLine("ImageFillPrompt=" & CInt(markField.FillPrompt))
                        End If
                        ' AutoIncrement settings are written only with a non-blank DefaultFill.
                        ' Without one, they are not saved at all.
                        If Not String.IsNullOrWhiteSpace(markField.DefaultFill) Then
                            stream.WriteLine("DefaultFill=" & Utilities.Methods.ReplaceAll(markField.DefaultFill, lines, Space(1)))
                            stream.WriteLine("AutoIncrement=" & CInt(markField.AutoIncrement))
                            stream.WriteLine("AutoIncrementSpansTemplates=" & CInt(markField.AutoIncrementSpansTemplates))
                        End If
                        stream.WriteLine("AutoDetect=" & CInt(markField.AutoDetect))
                        ' For auto-detect image fields, the Extra key carries FillValue, while for
                        ' OMR fields it carries the Extra collection.
                        If markField.AutoDetect Then
                            stream.WriteLine("Extra=" & markField.FillValue)
                            stream.WriteLine("Threshold=" & CInt(markField.Threshold))
                        End If
                    Case Template.RecognitionType.Barcode
                        Dim barcode As BarcodeField = DirectCast(field, BarcodeField)
                        stream.WriteLine("FieldType=" & CInt(barcode.Type))
                        stream.WriteLine("NumCols=" & CInt(barcode.NumCols))
                        ' The delimiter is converted to text by GetBarcodeDelimiter and then has
                        ' its line breaks replaced like other free text.
                        stream.WriteLine("BarcodeDelimiter=" & Utilities.Methods.ReplaceAll(GetBarcodeDelimiter(barcode.Delimiter), lines, Space(1)))
                    Case Template.RecognitionType.OCR
                        stream.WriteLine("FieldType=" & CInt(DirectCast(field, OCRField).Type))
                        stream.WriteLine("Threshold=" & CInt(field.Threshold))
                    Case Template.RecognitionType.ICR
                        stream.WriteLine("FieldType=" & CInt(DirectCast(field, ICRField).Type))
                        stream.WriteLine("Threshold=" & CInt(field.Threshold))
                End Select
                ' For fractional values, CInt rounds to the nearest integer with halves going to
                ' the even number. For example, 10.5 becomes 10 and 11.5 becomes 12.
                stream.WriteLine("Left=" & CInt(field.Left))
                stream.WriteLine("Right=" & CInt(field.Right))
                stream.WriteLine("Top=" & CInt(field.Top))
                stream.WriteLine("Bottom=" & CInt(field.Bottom))
                ' Add dataase writes, if necessary.
                If field.DBVerify Then
                    stream.WriteLine("DBName=" & field.DB.Name)
                    stream.WriteLine("DBCatalog=" & field.DB.Catalog)
                    stream.WriteLine("DBTable=" & field.DB.Table)
                    stream.WriteLine("DBField=" & field.DB.LookupField)
                    stream.WriteLine("DBReplace=" & field.DB.ReplaceField)
                    ' Return field names are joined with tabs, and the key is omitted when there
                    ' are none.
                    If field.DB.ReturnFields.Any Then stream.WriteLine("DBReturn=" & Join(field.DB.ReturnFields.ToArray, vbTab))
                    stream.WriteLine("DBType=" & field.DB.Type)
                    stream.WriteLine("DBDSNBased=" & CInt(field.DB.DSNBased))
                    stream.WriteLine("DBDirectoryBased=" & CInt(field.DB.DirectoryBased))
                    stream.WriteLine("DBDSNName=" & field.DB.DSNName)
                    ' The user, password and connect values are passed through Encrypt before
                    ' being written. DBUnicode records the Security.TDes IsUnicodeInUse flag at
                    ' write time, next to those values.
                    stream.WriteLine("DBUser=" & Encrypt(field.DB.User))
                    stream.WriteLine("DBPassword=" & Encrypt(field.DB.Password))
                    stream.WriteLine("DBConnect=" & Encrypt(field.DB.Connect))
                    stream.WriteLine("DBUnicode=" & CInt(Security.TDes.IsUnicodeInUse()))
                End If
                For Each question As Question In field.Questions.Values
                    ' Write the question.
                    stream.WriteLine()
                    stream.WriteLine("[Question]")
                    If question.Attributes.Count > 0 Then stream.WriteLine("Attributes=" & Utilities.Methods.ReplaceAll(DictionaryToString(question.Attributes, vbTab, "|"), lines, Space(1)))
                    stream.WriteLine("QuestionText=" & Utilities.Methods.ReplaceAll(question.QuestionText, lines, Space(1)))
                    stream.WriteLine("QuestionName=" & Utilities.Methods.ReplaceAll(question.QuestionName, lines, Space(1)))
                    stream.WriteLine("Key=" & question.Key)
                    stream.WriteLine("Tag=" & Utilities.Methods.ReplaceAll(question.Tag, lines, Space(1)))
                    Select Case field.RecognitionType
                        Case Template.RecognitionType.OMR
                            ' Choices are the answer values joined with tabs.
                            stream.WriteLine("Choices=" & Utilities.Methods.ReplaceAll(question.Answers.ValuesAsString(vbTab), lines, Space(1)))
                            Select Case DirectCast(field, OMRField).Type
                                ' Codes are written only for Mult, Boolean, List and Rank OMR
                                ' fields whose data type is Text. Other OMR types, or non-text
                                ' data, get no Codes line.
                                Case Template.OMRFieldType.Mult, Template.OMRFieldType.Boolean, Template.OMRFieldType.List, Template.OMRFieldType.Rank
                                    If field.DataType = Template.DataType.Text Then stream.WriteLine("Codes=" & Utilities.Methods.ReplaceAll(question.Answers.CodesAsString(vbTab), lines, Space(1)))
                            End Select
                            stream.WriteLine("BlanksFlag=" & CInt(question.BlanksFlag))
                            stream.WriteLine("BlanksReturn=" & Utilities.Methods.ReplaceAll(question.BlanksReturn, lines, Space(1)))
                            stream.WriteLine("DuplicateReturn=" & Utilities.Methods.ReplaceAll(question.DuplicateReturn, lines, Space(1)))
                            stream.WriteLine("ErrorReturn=" & Utilities.Methods.ReplaceAll(question.ErrorReturn, lines, Space(1)))
                            stream.WriteLine("MultsReturn=" & Utilities.Methods.ReplaceAll(question.MultsReturn, lines, Space(1)))
                            stream.WriteLine("MinMultsAllowed=" & CInt(question.MinMultsAllowed))
                            stream.WriteLine("MultsAllowed=" & CInt(question.MultsAllowed))
                            stream.WriteLine("Discriminate=" & CInt(question.Discriminate))
                            Select Case DirectCast(field, OMRField).Type
                                Case Template.OMRFieldType.Mult, Template.OMRFieldType.FlexRank, Template.OMRFieldType.FlexMult
                                    ' + is applied before &, so a zero-based NAChoice of 2 writes
                                    ' "NAChoice=3". Only Mult, FlexRank and FlexMult fields write
                                    ' this key.
                                    stream.WriteLine("NAChoice=" & question.NAChoice + 1)
                            End Select
                        ' Image questions write only Choices, optional Codes and MultsAllowed.
                        ' None of the OMR blank, duplicate or error return values are written for
                        ' them.
                        Case Template.RecognitionType.Image
                            stream.WriteLine("Choices=" & Utilities.Methods.ReplaceAll(question.Answers.ValuesAsString(vbTab), lines, Space(1)))
                            If field.DataType = Template.DataType.Text Then
                                stream.WriteLine("Codes=" & Utilities.Methods.ReplaceAll(question.Answers.CodesAsString(vbTab), lines, Space(1)))
                            End If
                            stream.WriteLine("MultsAllowed=" & CInt(question.MultsAllowed))
                    End Select
                    ' ID keys are written only for questions that take part in an ID. Questions
                    ' with IDType None have no IDType, IDValue or IDAdd lines.
                    If question.IDType <> Template.IDType.None Then
                        stream.WriteLine("IDType=" & CInt(question.IDType))
                        stream.WriteLine("IDValue=" & Utilities.Methods.ReplaceAll(question.IDValue, lines, Space(1)))
                        stream.WriteLine("IDAdd=" & CInt(question.IDAdd))
                    End If
                    stream.WriteLine("Required=" & CInt(question.Required))
                    stream.WriteLine("Tally=" & CInt(question.IsTallied))
                    stream.WriteLine("Grade=" & CInt(question.IsGradedObjective))
                    ' Point values are floating point and use the invariant format, unlike the
                    ' Boolean grading flags, which are written as -1 or 0.
                    stream.WriteLine("Correct=" & DoubleToInvariantString(question.Points.CorrectResponse))
                    stream.WriteLine("Incorrect=" & DoubleToInvariantString(question.Points.IncorrectResponse))
                    stream.WriteLine("ExtraCredit=" & CInt(question.IsExtraCredit))
                    stream.WriteLine("NoResponse=" & DoubleToInvariantString(question.Points.NoResponse))
                    stream.WriteLine("RespondentID=" & CInt(question.RespondentID))
                    stream.WriteLine("Rubric=" & CInt(question.IsGradedRubric))
                    stream.WriteLine("SubjectiveField=" & CInt(question.IsGradedSubjective))
                    ' SubjectivePoints is written only when the question is graded subjectively.
                    If question.IsGradedSubjective Then stream.WriteLine("SubjectivePoints=" & DoubleToInvariantString(question.Points.SubjectiveMaximum))
                    stream.WriteLine("TestVersionID=" & CInt(question.IsTestVersionIdentifier))
                Next question
            Next field
        Next page
        ' The stream is flushed but not closed, so the caller still owns it. True is returned even
        ' for an invalid template, whose state is reported through isTemplateInvalid and
        ' warningMessage.
        stream.Flush()
        Return True
    End Function

End Module
