' Serializes a Template and its pages, fields and questions into a tab-separated text format of
' sections and keyed lines, written to a StreamWriter the caller supplies. SaveTemplate can first
' re-register field positions against the page images. It validates the form, page and respondent
' ID fields. For Office-read templates with registration requested, it then stamps template and
' page attributes that describe those ID fields, and re-registers OMR and auto-detect image fields
' while holding a shared image lock. Validation and registration problems do not stop the save:
' they set the ByRef invalid flag and the warning message, and the template's Valid property is
' synced from that flag before writing. Output runs as the template section, then each page, with
' optional linked-group headers, field sections and question sections nested beneath it.
Partial Friend Module Utilities

    '-----------------------------------------------------------------------------
    'SaveTemplate
    '
    '   Save the specified template into the text-based TSV file format.
    '
    '   Inputs:
    '       oStream - initialized StreamWriter
    '       oTemplate - template to save
    '       bRegisterFields - True=execute registration of the fields
    '   Outputs:
    '       bTemplateIsInvalid - True if template is marked as invalid
    '       sWarningMessage - non-blank if a warning (such as ID duplication) exists
    '   Returns:
    '       True if successful
    '-----------------------------------------------------------------------------
    Private Function SaveTemplate(ByVal oStream As IO.StreamWriter, ByVal oTemplate As Template, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean) As Boolean

        ' Only exceptions that escape the inner handlers reach the outer Catch, which rethrows
        ' them. ID-validation and registration failures are caught locally and reported through
        ' bTemplateIsInvalid and sWarningMessage, so the function still returns True for a
        ' template it marks invalid.
        Try

            ' A missing stream or template is raised as ArgumentNullException and passes through
            ' the outer rethrow to the caller before anything is written.
            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New System.ArgumentNullException

            ' Captured on entry and compared with the live count after registration; a smaller
            ' count aborts the save before any line is written.
            Dim iPageCount As Int32 = oTemplate.Pages.Count
            ' Counts the fields still to be written inside the current linked group. It is reset
            ' only once, before the page loop, so an open group carries across page boundaries.
            Dim iBarcodesRemaining As Int32
            Dim oForm As Field = Nothing
            Dim oFormItem As Question = Nothing
            Dim sImage As String = String.Empty
            ' Latches True once any page with an existing image file has a zero width, height or
            ' DPI. It is never reset, so one such page is enough to trigger
            ' SetTemplateImageAttributes after the loop.
            Dim bImageResolutionMissing As Boolean
            Dim rooRecogType As Template.rooRecogType = Template.rooRecogType.None

            'If allowed, check/set/validate the template's ID fields...
            Try
                ' The form check assigns the ByRef flag directly, so when form ID fields exist any
                ' value passed in by the caller is replaced. When they do not exist the incoming
                ' value is kept, and if it is True the page and respondent checks are skipped.
                If oTemplate.IDFieldsExist(Template.rooIDType.Form) Then bTemplateIsInvalid = Not oTemplate.IDFieldsValid(Template.rooIDType.Form)
            Catch ex As Exception
                ' An exception from the ID checks counts as invalidity and its message becomes the
                ' warning; a later failure would overwrite an earlier message rather than append
                ' to it.
                sWarningMessage = ex.Message
                bTemplateIsInvalid = True
            End Try

            Try
                ' Page ID fields are checked only while the template is still valid, so the first
                ' failing ID kind decides both the flag and the warning.
                If Not bTemplateIsInvalid Then
                    If oTemplate.IDFieldsExist(Template.rooIDType.Page) Then bTemplateIsInvalid = Not oTemplate.IDFieldsValid(Template.rooIDType.Page)
                End If
            Catch ex As Exception
                sWarningMessage = ex.Message
                bTemplateIsInvalid = True
            End Try

            Try
                ' Respondent ID fields follow the same rule and are checked only when neither the
                ' form nor the page validation failed.
                If Not bTemplateIsInvalid Then
                    If oTemplate.IDFieldsExist(Template.rooIDType.Respondent) Then bTemplateIsInvalid = Not oTemplate.IDFieldsValid(Template.rooIDType.Respondent)
                End If
            Catch ex As Exception
                sWarningMessage = ex.Message
                bTemplateIsInvalid = True
            End Try

            'Make sure we remove the older attributes if they exist...
            If oTemplate.Attributes.ContainsKey("PageIDField") Then Dim bIgnore As Boolean = oTemplate.Attributes.Remove("PageIDField")
            ' Together with the line above, this drops both keys on every save. Only the Office
            ' registration path below writes FormIDField and PageIDField back, so other saves
            ' write the attributes without them, while any RespondentIDField is left as it stands.
            If oTemplate.Attributes.ContainsKey("FormIDField") Then Dim bIgnore As Boolean = oTemplate.Attributes.Remove("FormIDField")

            ' Stamping and re-registration happen only when the template is read as Office and the
            ' caller asked for registration; every other case goes straight to the page-count
            ' check and the writing.
            If oTemplate.ReadType = Template.rooTemplateReadType.Office Then
                If bRegisterFields Then

                    'Need to calculate the index of the form/page ID fields
                    If oTemplate.FieldCount(AddressOf IsUnread) = 0 Then
                        '*** At this point, ID fields should not have been registered. ***

                        'Always add these new attributes...
                        Dim bFormIDSpecified As Boolean
                        ' Each flag stays False unless its ID fields exist and validate. An
                        ' exception from IDFieldsValid is swallowed here and leaves the flag
                        ' False; the validation blocks above already turned such exceptions into
                        ' the warning.
                        Dim bPageIDSpecified As Boolean
                        Dim bRespondentIDSpecified As Boolean

                        Try
                            If oTemplate.IDFieldsExist(Template.rooIDType.Form) Then bFormIDSpecified = oTemplate.IDFieldsValid(Template.rooIDType.Form)
                        Catch
                        End Try
                        ' In VB, CInt of a Boolean gives -1 for True and 0 for False, so the
                        ' attribute holds "-1" or "0". The page loop reads it back with Val, where
                        ' -1 converts to True.
                        oTemplate.Attributes("FormIDField") = CStr(CInt(bFormIDSpecified))

                        ' Without page ID fields, both the page and the respondent attributes are
                        ' forced to 0, because respondent stamping is nested under page stamping.
                        If oTemplate.IDFieldsExist(Template.rooIDType.Page) Then
                            Try
                                bPageIDSpecified = oTemplate.IDFieldsValid(Template.rooIDType.Page)
                            Catch
                            End Try
                            oTemplate.Attributes("PageIDField") = CStr(CInt(bPageIDSpecified))

                            ' Respondent validity is tested only when the page ID fields
                            ' validated; otherwise bRespondentIDSpecified stays False.
                            If bPageIDSpecified Then
                                If oTemplate.IDFieldsExist(Template.rooIDType.Respondent) Then
                                    Try
                                        bRespondentIDSpecified = oTemplate.IDFieldsValid(Template.rooIDType.Respondent)
                                    Catch
                                    End Try
                                End If
                            End If
                            ' Written whenever page ID fields exist, as "-1" or "0", even if no
                            ' respondent ID fields exist.
                            oTemplate.Attributes("RespondentIDField") = CStr(CInt(bRespondentIDSpecified))
                        Else
                            oTemplate.Attributes("PageIDField") = CStr(0)
                            oTemplate.Attributes("RespondentIDField") = CStr(0)
                        End If
                    Else
                        'ID fields specified in attributes must have been registered previously for this processing mode
                        If Not oTemplate.IDFieldsExist(Template.rooIDType.Form) Then oTemplate.Attributes("FormIDField") = CStr(0)
                        ' In this branch some field matched IsUnread, and only ID kinds without ID
                        ' fields get an explicit 0. The per-page stamping reads these keys through
                        ' ContainsKey and Val, so an absent key and a 0 value both skip that ID
                        ' kind.
                        If Not oTemplate.IDFieldsExist(Template.rooIDType.Page) Then
                            oTemplate.Attributes("PageIDField") = CStr(0)
                            oTemplate.Attributes("RespondentIDField") = CStr(0)
                        End If
                    End If

                    'Walk through pages and register their fields
                    For Each oPage As Page In oTemplate.Pages
                        'If already registered, make sure any previously specified ID fields are restamped.
                        If oPage.Attributes.ContainsKey("RFormID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RFormID")
                        ' With the RFormID removal above, every R* page attribute is cleared
                        ' before restamping. A page whose ID field is no longer found, or whose ID
                        ' kind is switched off, then writes no stale indices or keys.
                        If oPage.Attributes.ContainsKey("ROriginalFormID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("ROriginalFormID")
                        If oPage.Attributes.ContainsKey("RFormIDItem") Then oPage.Attributes.Remove("RFormIDItem")
                        If oPage.Attributes.ContainsKey("RFormKey") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RFormKey")
                        If oPage.Attributes.ContainsKey("RFormAdd") Then oPage.Attributes.Remove("RFormAdd")
                        If oPage.Attributes.ContainsKey("RPageID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RPageID")
                        If oPage.Attributes.ContainsKey("ROriginalPageID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("ROriginalPageID")
                        If oPage.Attributes.ContainsKey("RPageIDItem") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RPageIDItem")
                        If oPage.Attributes.ContainsKey("RPageKey") Then oPage.Attributes.Remove("RPageKey")
                        If oPage.Attributes.ContainsKey("RPageAdd") Then oPage.Attributes.Remove("RPageAdd")
                        If oPage.Attributes.ContainsKey("RRespondentID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RRespondentID")
                        If oPage.Attributes.ContainsKey("ROriginalRespondentID") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("ROriginalRespondentID")
                        If oPage.Attributes.ContainsKey("RRespondentIDItem") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RRespondentIDItem")
                        If oPage.Attributes.ContainsKey("RRespondentAdd") Then Dim bIgnore As Boolean = oPage.Attributes.Remove("RRespondentAdd")

                        ' Val parses the stored flag, and AndAlso converts the Int32 to Boolean:
                        ' "-1" gives -1 and so True, and "0" gives False. A missing key
                        ' short-circuits before Item is read.
                        If oTemplate.Attributes.ContainsKey("FormIDField") AndAlso CType(Val(oTemplate.Attributes.Item("FormIDField")), Int32) Then
                            ' The page is stamped only when IDField yields a field and oFormItem
                            ' afterwards holds a question; otherwise the cleared attributes stay
                            ' absent for this page.
                            oForm = oPage.IDField(Template.rooIDType.Form, oFormItem)
                            If Not oForm Is Nothing AndAlso Not oFormItem Is Nothing Then
                                ' Indices are stored one-based: a field with ReturnIndex 2 and a
                                ' question with ReturnIndex 5 are written as "3" and "6".
                                oPage.Attributes("RFormID") = CStr(oForm.ReturnIndex + 1)
                                oPage.Attributes("ROriginalFormID") = CStr(oFormItem.ReturnIndex + 1)
                                ' RFormIDItem is the question's position within its field as given
                                ' by GetItemIndex, made one-based, while ROriginalFormID is the
                                ' question's own ReturnIndex plus one.
                                oPage.Attributes("RFormIDItem") = CStr(oForm.GetItemIndex(oFormItem.ReturnIndex) + 1)
                                oPage.Attributes("RFormKey") = oFormItem.IDValue
                                ' IDAdd is stored as "-1" or "0" by the same Boolean-to-CInt rule
                                ' as the template flags.
                                oPage.Attributes("RFormAdd") = CStr(CInt(oFormItem.IDAdd))
                            End If
                        End If

                        If oTemplate.Attributes.ContainsKey("PageIDField") AndAlso CType(Val(oTemplate.Attributes.Item("PageIDField")), Int32) Then
                            oForm = oPage.IDField(Template.rooIDType.Page, oFormItem)
                            If Not oForm Is Nothing AndAlso Not oFormItem Is Nothing Then
                                oPage.Attributes("RPageID") = CStr(oForm.ReturnIndex + 1)
                                oPage.Attributes("ROriginalPageID") = CStr(oFormItem.ReturnIndex + 1)
                                oPage.Attributes("RPageIDItem") = CStr(oForm.GetItemIndex(oFormItem.ReturnIndex) + 1)
                                oPage.Attributes("RPageKey") = oFormItem.IDValue
                                oPage.Attributes("RPageAdd") = CStr(CInt(oFormItem.IDAdd))

                                ' Respondent stamping runs only inside a successful page stamp, so
                                ' a page without a page ID gets no respondent attributes even when
                                ' RespondentIDField is set.
                                If oTemplate.Attributes.ContainsKey("RespondentIDField") AndAlso CType(Val(oTemplate.Attributes.Item("RespondentIDField")), Int32) Then
                                    oForm = oPage.IDField(Template.rooIDType.Respondent, oFormItem)
                                    If Not oForm Is Nothing AndAlso Not oFormItem Is Nothing Then
                                        oPage.Attributes("RRespondentID") = CStr(oForm.ReturnIndex + 1)
                                        oPage.Attributes("ROriginalRespondentID") = CStr(oFormItem.ReturnIndex + 1)
                                        ' Unlike the form and page stamps, respondent stamping
                                        ' records no key value.
                                        oPage.Attributes("RRespondentIDItem") = CStr(oForm.GetItemIndex(oFormItem.ReturnIndex) + 1)
                                        oPage.Attributes("RRespondentAdd") = CStr(CInt(oFormItem.IDAdd))
                                    End If
                                End If
                            End If
                        End If

                        'Register the fields' image if it exists...
                        sImage = oPage.ImageFile
                        ' Pages with an image file on disk are re-registered against that image.
                        ' Pages without one only have their OMR fields checked for an existing
                        ' registration.
                        If IO.File.Exists(sImage) Then
                            'Only change resolution setting once...
                            If Not bImageResolutionMissing Then bImageResolutionMissing = (oPage.ImageWidth = 0 OrElse oPage.ImageHeight = 0 OrElse oPage.XDPI = 0 OrElse oPage.YDPI = 0)

                            ' A page with no fields needs no image, so loading is skipped,
                            ' although a missing resolution on that page may already have latched
                            ' the flag above.
                            If oPage.Fields.Count > 0 Then
                                ' Template.ImageLock serialises the load, fill calculation,
                                ' registration and unload of page images among callers that take
                                ' the same lock; LoadImage and CUnloadImage take no per-page
                                ' handle.
                                SyncLock (Template.ImageLock)
                                    ' iErr is declared per page and starts at 0. Any non-zero
                                    ' value throws at once, so the value carried into a later
                                    ' field that is not re-registered is always 0.
                                    Dim iErr As Int32

                                    ' Any failure inside this Try marks the template invalid and
                                    ' records the message, and the page's remaining fields are not
                                    ' registered.
                                    Try
                                        'Re-stamp this page with the image
                                        If Not LoadImage(sImage) Then Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidTemplatePageImage, oPage.ReturnIndex + 1))

                                        'Calculate FilledPixels
                                        Dim bIgnore As Boolean = CalculateFilledPixels(oPage)

                                        'Re-register OMR fields and Image fields that were AutoDetect
                                        For Each oField As Field In oPage.Fields
                                            ' Select Case True picks the first Case whose type
                                            ' test holds. OMR fields are always re-registered,
                                            ' image fields only when AutoDetect is set, and other
                                            ' field types leave iErr unchanged.
                                            Select Case True
                                                Case TypeOf oField Is OMRField
                                                    ' RegisterOMR returns a numeric code, where 0 means
                                                    ' success; on this path the second argument is
                                                    ' passed as True.
                                                    iErr = RegisterOMR(oField, True)
                                                Case TypeOf oField Is ImageField
                                                    If CType(oField, ImageField).AutoDetect Then iErr = RegisterImage(oField)
                                            End Select
                                            ' The message carries one-based field and page numbers
                                            ' plus the raw code. For example, field ReturnIndex 0
                                            ' on page ReturnIndex 1 with code 4 reports field 1,
                                            ' page 2, code 4.
                                            If iErr <> 0 Then Throw New InvalidOperationException(String.Format(My.Resources.ExceptionFieldRegistrationFailed, oField.ReturnIndex + 1, oPage.ReturnIndex + 1, iErr))
                                        Next

                                    Catch ex As Exception
                                        ' The failure becomes the template's warning, and the Exit
                                        ' For below then stops processing further pages.
                                        bTemplateIsInvalid = True
                                        sWarningMessage = ex.Message
                                    End Try
                                    ' The unload runs after the Try whether or not registration
                                    ' failed, and still inside the lock, so each LoadImage here is
                                    ' paired with an unload before the lock is released.
                                    Externs.CUnloadImage()
                                End SyncLock
                            End If
                        Else
                            ' Without an image the fields cannot be re-registered, so each OMR
                            ' field must already report IsRegistered; the first one that does not
                            ' makes the template invalid.
                            Try
                                For Each oField As Field In oPage.Fields
                                    If TypeOf oField Is OMRField Then
                                        ' Only OMR fields are checked here; image and other field
                                        ' types are accepted without an image.
                                        If Not CType(oField, OMRField).IsRegistered() Then Throw New InvalidOperationException(String.Format(My.Resources.ExceptionFieldRegistrationFailedNoImage, oField.ReturnIndex + 1, oPage.ReturnIndex + 1))
                                    End If
                                Next
                            Catch ex As Exception
                                bTemplateIsInvalid = True
                                sWarningMessage = ex.Message
                            End Try
                        End If
                        ' Stops at the first page that left the template invalid. The flag may
                        ' already be True from ID validation, and in that case only the first page
                        ' is stamped and registered.
                        If bTemplateIsInvalid Then Exit For
                    Next

                    'If images were loaded and they are missing the resolution correct this situation...
                    If bImageResolutionMissing Then SetTemplateImageAttributes(oTemplate)
                End If
            End If

            'Verify the template didn't change...
            If oTemplate.Pages.Count < iPageCount Then Throw New System.Exception(My.Resources.ExceptionCorruptTemplatePagesCollection)

            'Mark the template as valid (or editor mode marked it as invalid previously and must sync up)...
            oTemplate.Valid = Not bTemplateIsInvalid

            'Write out the template...
            oStream.WriteLine(kSectionTemplate)
            ' The page-count check and the Valid assignment run before this section header, so a
            ' shrunken Pages collection aborts with nothing written, and the Valid line below
            ' matches this save's outcome.
            If oTemplate.Attributes.Count > 0 Then
                ' Attributes, including any ID flags stamped above, are flattened by
                ' DictionaryToString using the tab and '|' separators passed in.
                oStream.WriteLine(kTemplateAttributes + DictionaryToString(oTemplate.Attributes, vbTab, "|"c))
            End If
            oStream.WriteLine(kTemplateColumns + CType(oTemplate.Columns, String))
            oStream.WriteLine(kTemplateColumnWidth + CType(oTemplate.ColumnWidth, String))
            ' Tabs in free text are replaced by kSpace, because a tab inside a value would split
            ' it in the tab-separated format.
            oStream.WriteLine(kTemplateDescription + Replace(oTemplate.Description, vbTab, kSpace))
            ' Values routed through Int32 are written as numbers; for Boolean properties that
            ' means -1 for True and 0 for False.
            oStream.WriteLine(kTemplateDuplex + CType(CType(oTemplate.Duplex, Int32), String))
            oStream.WriteLine(kTemplateHeaderCount + CType(oTemplate.HeaderCount, String))
            oStream.WriteLine(kTemplateHeaderItemCount + CType(oTemplate.HeaderItemCount, String))
            oStream.WriteLine(kTemplateHeaderPageCount + CType(oTemplate.HeaderPageCount, String))
            oStream.WriteLine(kTemplateFileName + CType(oTemplate.FileName, String))
            oStream.WriteLine(kTemplatePageCount + CType(oTemplate.Pages.Count, String))
            oStream.WriteLine(kTemplateFieldCount + CType(oTemplate.FieldCount, String))
            oStream.WriteLine(kTemplateItemCount + CType(oTemplate.ItemCount, String))
            oStream.WriteLine(kTemplateOrientation + CType(CType(oTemplate.Orientation, Int32), String))
            oStream.WriteLine(kTemplatePageHeight + CType(oTemplate.PageHeight.ToString, String))
            oStream.WriteLine(kTemplatePageWidth + CType(oTemplate.PageWidth.ToString, String))
            oStream.WriteLine(kTemplateKeyName + CType(oTemplate.KeyName, String))
            oStream.WriteLine(kTemplateReadType + CType(CType(oTemplate.ReadType, Int32), String))
            oStream.WriteLine(kTemplateRowBottomMargin + CType(oTemplate.RowBottomMargin, String))
            oStream.WriteLine(kTemplateRowTopMargin + CType(oTemplate.RowTopMargin, String))
            oStream.WriteLine(kTemplateHardwareScore + CType(CType(oTemplate.HardwareScore, Int32), String))
            oStream.WriteLine(kTemplateTag + CType(Replace(oTemplate.Tag, vbTab, kSpace), String))
            ' The format version and the minimum version are both written as the fixed value 8,
            ' whatever was loaded.
            oStream.WriteLine(kTemplateVersion + CStr(8))
            oStream.WriteLine(kTemplateMinimumVersion + CStr(8))
            ' Valid was set from bTemplateIsInvalid just before writing, so a valid template
            ' writes "-1" and an invalid one writes "0".
            oStream.WriteLine(kTemplateValid + CType(CType(oTemplate.Valid, Int32), String))

            'Pages and fields...
            iBarcodesRemaining = 0              'Count remaining barcodes of current field of linked barcode form
            ' Each page gets its own section, and its attributes carry the R* ID stamps when
            ' registration ran.
            For Each oPage As Page In oTemplate.Pages
                oStream.WriteLine()
                oStream.WriteLine(kSectionPage)
                If oPage.Attributes.Count > 0 Then
                    oStream.WriteLine(kTemplateAttributes + DictionaryToString(oPage.Attributes, vbTab, "|"c))
                End If
                oStream.WriteLine(kTemplateColumnWidth + CType(oPage.ColumnWidth, String))
                oStream.WriteLine(kPageDropOutColor + CType(CType(oPage.DropOutColor, Int32), String))
                oStream.WriteLine(kPageDropOutThreshold + CType(oPage.DropOutThreshold, String))
                oStream.WriteLine(kPageKey + CType(oPage.Key, String))
                ' LargestFieldIndex is written one-based, like the ID stamps.
                oStream.WriteLine(kPageLargestFieldIndex + CType(oPage.LargestFieldIndex + 1, String))
                oStream.WriteLine(kTemplateFieldCount + CType(oPage.Fields.Count, String))
                oStream.WriteLine(kTemplateItemCount + CType(oPage.ItemCount, String))
                oStream.WriteLine(kTemplateTag + CType(Replace(oPage.Tag, vbTab, kSpace), String))
                ' The timing-marks line is left out entirely when a page has none.
                If oPage.TimingMarks.Count > 0 Then oStream.WriteLine(kPageTimingMarks + CType(oPage.TimingMarks.AsString, String))
                oStream.WriteLine(kPageWeightedRotate + CType(oPage.WeightedRotate, String))
                oStream.WriteLine(kPageXDpi + CType(oPage.XDPI, String))
                oStream.WriteLine(kPageYDpi + CType(oPage.YDPI, String))
                oStream.WriteLine(kPageImageWidth + CType(oPage.ImageWidth, String))
                oStream.WriteLine(kPageImageHeight + CType(oPage.ImageHeight, String))
                oStream.WriteLine(kPageFilledPixels + CType(oPage.FilledPixels, String))

                ' These hold the most recent field of each class on this page and give typed
                ' access to the current field in the Selects below; they are reset to Nothing for
                ' each page.
                Dim oLastOMRField As OMRField = Nothing
                Dim oLastImageField As ImageField = Nothing
                Dim oLastBarcodeField As BarcodeField = Nothing
                Dim oLastOCRField As OCRField = Nothing

                For Each oField As Field In oPage.Fields

                    Select Case True
                        Case TypeOf oField Is OMRField : oLastOMRField = CType(oField, OMRField)
                        Case TypeOf oField Is BarcodeField : oLastBarcodeField = CType(oField, BarcodeField)
                        Case TypeOf oField Is ImageField : oLastImageField = CType(oField, ImageField)
                        Case TypeOf oField Is OCRField : oLastOCRField = CType(oField, OCRField)
                    End Select

                    ' When no linked group is open, an OMR field with LinkGroup above 0 opens one
                    ' sized by LinkCount. For example, a count of 3 writes a linked section with
                    ' count 3 and this field leaves 2 remaining. The next two fields of any type
                    ' bring the counter to 0, and the field after that may open a new group.
                    If iBarcodesRemaining = 0 Then
                        If TypeOf oField Is OMRField Then
                            'Determine if any forms need to be added...
                            If CType(oField, OMRField).LinkGroup > 0 Then
                                iBarcodesRemaining = LinkCount(CType(oField, OMRField))
                                ' A LinkCount of 0 writes no linked section and leaves the counter
                                ' at 0.
                                If iBarcodesRemaining > 0 Then
                                    oStream.WriteLine()
                                    oStream.WriteLine(kSectionLinked)
                                    oStream.WriteLine(kLinkedCount + CType(iBarcodesRemaining, String))
                                    iBarcodesRemaining -= 1
                                End If
                            End If
                        End If
                    Else
                        ' While a group is open, each field consumes one slot whatever its type.
                        iBarcodesRemaining -= 1
                    End If

                    ' The field section comes after any linked header, so the header sits
                    ' immediately before the first field of its group.
                    oStream.WriteLine()
                    oStream.WriteLine(kSectionField)
                    If oField.Attributes.Count > 0 Then
                        oStream.WriteLine(kTemplateAttributes + DictionaryToString(oField.Attributes, vbTab, "|"c))
                    End If
                    ' The field name is written under the same key constant as the template's file
                    ' name, with tabs turned into kSpace.
                    oStream.WriteLine(kTemplateFileName + Replace(oField.FieldName, vbTab, kSpace))
                    oStream.WriteLine(kTemplateItemCount + CType(oField.ItemCount, String))
                    ' The field's RecognitionType, not its class, selects which typed variable is
                    ' read in this Select, the following ones and the question section.
                    rooRecogType = oField.RecognitionType
                    Select Case rooRecogType
                        ' Each branch writes the recognition type and then the type-specific
                        ' format from the matching last-of-class variable; a recognition type
                        ' outside these four writes neither line.
                        Case Template.rooRecogType.OMR : oStream.WriteLine(kFieldType + CType(Template.rooRecogType.OMR, String)) : oStream.WriteLine(kFieldFormat + CType(oLastOMRField.Type, String))
                        Case Template.rooRecogType.Barcode : oStream.WriteLine(kFieldType + CType(Template.rooRecogType.Barcode, String)) : oStream.WriteLine(kFieldFormat + CType(oLastBarcodeField.Type, String))
                        Case Template.rooRecogType.Image : oStream.WriteLine(kFieldType + CType(Template.rooRecogType.Image, String)) : oStream.WriteLine(kFieldFormat + CType(oLastImageField.Type, String))
                        Case Template.rooRecogType.OCR : oStream.WriteLine(kFieldType + CType(Template.rooRecogType.OCR, String)) : oStream.WriteLine(kFieldFormat + CType(oLastOCRField.Type, String))
                    End Select
                    oStream.WriteLine(kFieldDataType + CType(CType(oField.DataType, Int32), String))
                    oStream.WriteLine(kFieldOrientation + CType(CType(oField.Orientation, Int32), String))
                    oStream.WriteLine(kFieldRead + CType(CType(oField.Read, Int32), String))
                    oStream.WriteLine(kPageKey + CType(oField.Key, String))
                    oStream.WriteLine(kTemplateTag + CType(Replace(oField.Tag, vbTab, kSpace), String))

                    'Write more info based on the recognition type....
                    Select Case rooRecogType
                        Case Template.rooRecogType.OMR
                            oStream.WriteLine(kOmrExtra + oLastOMRField.Extra.AsString)
                            oStream.WriteLine(kOmrColGap + CType(oLastOMRField.ColGap, String))
                            oStream.WriteLine(kOmrNumCols + CType(oLastOMRField.NumCols, String))
                            oStream.WriteLine(kOmrNumRows + CType(oLastOMRField.NumRows, String))
                            oStream.WriteLine(kOmrRowGap + CType(oLastOMRField.RowGap, String))
                            oStream.WriteLine(kOmrStartCol + CType(oLastOMRField.StartCol, String))
                            oStream.WriteLine(kOmrStartRow + CType(oLastOMRField.StartRow, String))
                            oStream.WriteLine(kOmrThreshold + CType(oLastOMRField.Threshold, String))
                            ' Pattern is written only for grid OMR fields with a non-empty
                            ' pattern, and tabs are removed from it rather than replaced with
                            ' kSpace.
                            If oLastOMRField.Type = Template.rooOMRFieldType.Grid Then
                                If Len(oLastOMRField.Pattern) > 0 Then oStream.WriteLine(kOmrPattern + Replace(oLastOMRField.Pattern, vbTab, vbNullString))
                            End If
                        Case Template.rooRecogType.Image
                            ' Clip fields write clip settings, DataEntry fields write only an
                            ' optional question link, and ClipData writes both. LinkValue is
                            ' written only when a LinkQuestionKey exists.
                            Select Case oLastImageField.Type
                                Case Template.rooImageFieldType.Clip
                                    oStream.WriteLine(kImageClipFile + oLastImageField.ClipFile)
                                    oStream.WriteLine(kImageClipType + CType(oLastImageField.ClipType, String))
                                    oStream.WriteLine(kImageClipCompress + CType(oLastImageField.ClipCompression, String))
                                    oStream.WriteLine(kImageClipField + CType(CType(oLastImageField.ClipAddColumn, Int32), String))
                                Case Template.rooImageFieldType.DataEntry
                                    If Len(oLastImageField.LinkQuestionKey) > 0 Then
                                        oStream.WriteLine(kImageClipLinkQuestion + oLastImageField.LinkQuestionKey)
                                        If Len(oLastImageField.LinkValue) > 0 Then
                                            oStream.WriteLine(kImageClipLinkValue + oLastImageField.LinkValue)
                                        End If
                                    End If
                                Case Template.rooImageFieldType.ClipData
                                    oStream.WriteLine(kImageClipFile + oLastImageField.ClipFile)
                                    oStream.WriteLine(kImageClipType + CType(oLastImageField.ClipType, String))
                                    oStream.WriteLine(kImageClipCompress + CType(oLastImageField.ClipCompression, String))
                                    oStream.WriteLine(kImageClipField + CType(CType(oLastImageField.ClipAddColumn, Int32), String))
                                    If Len(oLastImageField.LinkQuestionKey) > 0 Then
                                        oStream.WriteLine(kImageClipLinkQuestion + oLastImageField.LinkQuestionKey)
                                        If Len(oLastImageField.LinkValue) > 0 Then
                                            oStream.WriteLine(kImageClipLinkValue + oLastImageField.LinkValue)
                                        End If
                                    End If
                            End Select

                            ' AutoIncrement is written only together with a non-blank DefaultFill,
                            ' so a fill that is only whitespace leaves out both lines.
                            If String.IsNullOrWhiteSpace(oLastImageField.DefaultFill) = False Then
                                oStream.WriteLine(kImageClipFill + Replace(oLastImageField.DefaultFill, vbTab, kSpace))
                                oStream.WriteLine(kImageAutoIncrement + CType(CType(oLastImageField.AutoIncrement, Int32), String))
                            End If

                            ' The AutoDetect flag is always written for image fields; the fill
                            ' value and threshold follow only when it is set.
                            oStream.WriteLine(kImageAutoDetect + CType(CType(oLastImageField.AutoDetect, Int32), String))
                            If oLastImageField.AutoDetect Then
                                ' These reuse the OMR key constants; here they follow an image
                                ' field's type line and carry the image fill value and threshold.
                                oStream.WriteLine(kOmrExtra + CType(oLastImageField.FillValue, String))
                                oStream.WriteLine(kOmrThreshold + CType(oLastImageField.Threshold, String))
                            End If
                        Case Template.rooRecogType.Barcode
                            ' Barcode fields reuse the OMR column-count key and write their
                            ' delimiter in the form GetBarcodeDelimiter returns.
                            oStream.WriteLine(kOmrNumCols + CType(oLastBarcodeField.NumCols, String))
                            oStream.WriteLine(kBarcodeDelimiter + GetBarcodeDelimiter(oLastBarcodeField.Delimiter))
                        Case Template.rooRecogType.OCR
                            oStream.WriteLine(kOmrThreshold + CType(oLastOCRField.Threshold, String))
                    End Select

                    oStream.WriteLine(kFieldLeft + CType(oField.Left, String))
                    oStream.WriteLine(kFieldRight + CType(oField.Right, String))
                    oStream.WriteLine(kFieldTop + CType(oField.Top, String))
                    oStream.WriteLine(kFieldBottom + CType(oField.Bottom, String))

                    ' The database block appears only for fields with DBVerify set.
                    If oField.DBVerify = True Then

                        oStream.WriteLine(kFieldDBName + oField.DB.Name)
                        oStream.WriteLine(kFieldDBCatalog + oField.DB.Catalog)
                        oStream.WriteLine(kFieldDBTable + oField.DB.Table)
                        oStream.WriteLine(kFieldDBLookupField + oField.DB.LookupField)
                        oStream.WriteLine(kFieldDBReplaceField + oField.DB.ReplaceField)
                        If oField.DB.ReturnFields.Count > 0 Then
                            ' Return field names are joined with tabs onto one line, and the line
                            ' is left out when there are none.
                            oStream.WriteLine(kFieldDBReturnFields + Join(oField.DB.ReturnFields.ToArray, CType(vbTab, String)))
                        End If

                        oStream.WriteLine(kFieldDBType + CType(oField.DB.Type, String))
                        oStream.WriteLine(kFieldDBDsn + CType(CType(oField.DB.DSNBased, Int32), String))
                        oStream.WriteLine(kFieldDBDirectory + CType(CType(oField.DB.DirectoryBased, Int32), String))
                        oStream.WriteLine(kFieldDBDsnName + oField.DB.DSNName)
                        ' The user, password and connection string go through Encrypt before
                        ' writing; the other database settings are written as they are.
                        oStream.WriteLine(kFieldDBUser + Encrypt(oField.DB.User))
                        oStream.WriteLine(kFieldDBPassword + Encrypt(oField.DB.Password))
                        oStream.WriteLine(kFieldDBConnect + Encrypt(oField.DB.Connect))
                        ' The Unicode flag comes from IsUnicodeInUse rather than from the field,
                        ' so every DB-verified field in one save writes the same value.
                        oStream.WriteLine(kFieldDBUnicode + CType(CType(IsUnicodeInUse, Int32), String))
                    End If

                    ' Each question gets its own section, following its field's lines.
                    For Each oQuestion As Question In oField.Questions
                        oStream.WriteLine()
                        oStream.WriteLine(kSectionQuestion)
                        oStream.WriteLine(kQuestionText + Replace(oQuestion.QuestionText, vbTab, kSpace))
                        oStream.WriteLine(kQuestionName + Replace(oQuestion.QuestionName, vbTab, kSpace))
                        oStream.WriteLine(kPageKey + oQuestion.Key)
                        oStream.WriteLine(kTemplateTag + Replace(oQuestion.Tag, vbTab, kSpace))
                        Select Case rooRecogType
                            Case Template.rooRecogType.OMR
                                ' OMR questions write their answers, and numeric answer values
                                ' only for Mult, Boolean, List and Rank fields whose DataType is
                                ' Text.
                                oStream.WriteLine(kQuestionAnswers + Replace(oQuestion.Answers.AsString, vbTab, kSpace))
                                'Adding new capability for OMR questions with numeric values
                                Select Case oLastOMRField.Type
                                    Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Boolean, Template.rooOMRFieldType.List, Template.rooOMRFieldType.Rank
                                        If oField.DataType = Template.rooDataType.Text Then
                                            oStream.WriteLine(kQuestionAnswerNumbers + Replace(oQuestion.Answers.AsString(Answers.AnswerType.NumericValues), vbTab, kSpace))
                                        End If
                                End Select
                                oStream.WriteLine(kQuestionBlanksFlag + CType(oQuestion.BlanksFlag, String))
                                oStream.WriteLine(kQuestionBlanksReturn + Replace(oQuestion.BlanksReturn, vbTab, kSpace))
                                oStream.WriteLine(kQuestionDuplicateReturn + Replace(oQuestion.DuplicateReturn, vbTab, kSpace))
                                oStream.WriteLine(kQuestionErrorReturn + Replace(oQuestion.ErrorReturn, vbTab, kSpace))
                                oStream.WriteLine(kQuestionMultReturn + Replace(oQuestion.MultsReturn, vbTab, kSpace))
                                oStream.WriteLine(kQuestionMultsAllowed + CType(oQuestion.MultsAllowed, String))
                                oStream.WriteLine(kQuestionDiscriminate + CType(CType(oQuestion.Discriminate, Int32), String))
                                Select Case oLastOMRField.Type
                                    Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.List, Template.rooOMRFieldType.Rank
                                        ' The not-applicable choice is written one-based, and only
                                        ' for Mult, List and Rank fields; for example, NAChoice 2
                                        ' is written as 3.
                                        oStream.WriteLine(kQuestionNA + CType(oQuestion.NAChoice + 1, String))
                                End Select
                            ' Image questions write answers, numeric values when the data type is
                            ' Text, and the multiples setting, but none of the OMR return strings.
                            Case Template.rooRecogType.Image
                                oStream.WriteLine(kQuestionAnswers + Replace(oQuestion.Answers.AsString, vbTab, kSpace))
                                If oField.DataType = Template.rooDataType.Text Then
                                    oStream.WriteLine(kQuestionAnswerNumbers + Replace(oQuestion.Answers.AsString(Answers.AnswerType.NumericValues), vbTab, kSpace))
                                End If
                                oStream.WriteLine(kQuestionMultsAllowed + CType(oQuestion.MultsAllowed, String))
                        End Select
                        ' The ID type, value and add flag appear only for questions marked with an
                        ' ID type; other questions write none of the three lines.
                        If oQuestion.IDType <> Template.rooIDType.None Then
                            oStream.WriteLine(kQuestionIDType + CType(oQuestion.IDType, String))
                            oStream.WriteLine(kQuestionIDValue + Replace(oQuestion.IDValue, vbTab, kSpace))
                            oStream.WriteLine(kQuestionIDAdd + CType(CType(oQuestion.IDAdd, Int32), String))
                        End If
                        ' The flags from here on are written as -1 or 0 for every question,
                        ' whatever the recognition type.
                        oStream.WriteLine(kQuestionRequired + CType(CType(oQuestion.Required, Int32), String))
                        oStream.WriteLine(kQuestionIsTallied + CType(CType(oQuestion.IsTallied, Int32), String))
                        oStream.WriteLine(kQuestionGradeKey + CType(CType(oQuestion.IsGradedObjective, Int32), String))
                        oStream.WriteLine(kQuestionObjCorrect + oQuestion.Points.CorrectResponse.ToString)
                        oStream.WriteLine(kQuestionObjIncorrect + oQuestion.Points.IncorrectResponse.ToString)
                        oStream.WriteLine(kQuestionExtraCredit + CType(CType(oQuestion.IsExtraCredit, Int32), String))
                        oStream.WriteLine(kQuestionObjNoResponse + oQuestion.Points.NoResponse.ToString)
                        oStream.WriteLine(kQuestionRespondentID + CType(CType(oQuestion.RespondentID, Int32), String))
                        oStream.WriteLine(kQuestionIsGradedRubric + CType(CType(oQuestion.IsGradedRubric, Int32), String))
                        oStream.WriteLine(kQuestionIsGradedSubjective + CType(CType(oQuestion.IsGradedSubjective, Int32), String))
                        ' The subjective maximum is written only when subjective grading is on.
                        If oQuestion.IsGradedSubjective Then oStream.WriteLine(kQuestionSubjCorrect + oQuestion.Points.SubjectiveMaximum.ToString)
                        oStream.WriteLine(kQuestionTestVersionID + CType(CType(oQuestion.IsTestVersionIdentifier, Int32), String))
                    Next
                Next
            Next

            ' Flush pushes the buffered lines to the underlying stream; the stream is not closed
            ' here and stays with the caller who supplied it.
            oStream.Flush()

            ' True means the text was written; the template's validity is reported separately
            ' through bTemplateIsInvalid and sWarningMessage.
            Return True
        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' and any lines already written stay in the output.
            Throw
        End Try

    End Function

End Module
