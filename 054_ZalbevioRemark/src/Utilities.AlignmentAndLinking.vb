' Aligns template fields to a scanned page image, links runs of OMR fields into groups, and loads
' templates from zipped or plain streams. AlignPage loads the image under Template.ImageLock and
' aligns the largest field first. It then uses that field's shift as the preferred offset for
' every other field, falling back to AlignOMR's stepping search and AlignOMRField's native
' alignment calls. LinkOMR checks a field range with AllowLink, takes a fresh group number from
' NextLink, renumbers clashing text codes through ResetCodes and keeps only the first NA choice.
' The ReadTemplate overloads unwrap a zip entry or read text directly, then dispatch each section
' header to its processor and validate the result.
Imports System.IO
Imports Ionic.Zip

Partial Friend Module Utilities

    ''' <summary>
    ''' Attempts to align all fields of a page to a laser-scan of the original image.
    ''' </summary>
    ''' <param name="oPage">The page being aligned.</param>
    ''' <param name="iXResolution">The precise X resolution being used.</param>
    ''' <param name="iYResolution">The precise Y resolution being used.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Friend Function AlignPage(oPage As Page, iXResolution As Integer, iYResolution As Integer) As Boolean
        Try

            Dim bResult As Boolean
            Dim i, iAlignOffsetX, iAlignOffsetY As Integer
            Dim iAlignFieldIndex As Integer
            Dim sTempPage As String
            ' The Saved offsets are pixel offsets returned by AlignOMRField and reused as its
            ' starting guess on the next call; they start at zero. The Align values are those
            ' offsets scaled into field coordinates, and the Preferred pair is the shift tried
            ' first on every later field.
            Dim oField As OMRField, iSavedOffsetX, iSavedOffsetY, iFieldOffsetX, iFieldOffsetY, iAlignX, iAlignY As Short
            Dim iAlignX_Preferred, iAlignY_Preferred As Short

            ' Precondition: the page's image file must exist; otherwise an
            ' InvalidOperationException is thrown before anything is loaded.
            If Not File.Exists(oPage.ImageFile) Then Throw New InvalidOperationException(My.Resources.ExceptionPageMissingImage)
            ' The image is loaded from a temporary copy, and the Finally block deletes that copy
            ' whether loading, alignment or unloading succeeds or throws.
            sTempPage = Path.GetTempFileName()
            Try
            File.Copy(oPage.ImageFile, sTempPage, True)
            ' RegisterOMR and the alignment calls take no image argument and work against whatever
            ' LoadImage loaded, so loading, every registration and the unload are all kept under
            ' the one lock.
            SyncLock Template.ImageLock
                If (LoadImage(sTempPage, oPage.XDPI, oPage.YDPI, oPage.ImageWidth, oPage.ImageHeight)) Then
                    ' The largest field is handled first because its result becomes the preferred
                    ' offset for all the others; Exists guards against an index that is not in the
                    ' collection.
                    iAlignFieldIndex = oPage.LargestFieldIndex()
                    If oPage.Fields.Exists(iAlignFieldIndex) = True Then
                        If (TypeOf (oPage.Fields(iAlignFieldIndex)) Is OMRField) Then
                            ' A copy is shifted and tested, so the page's own field changes only
                            ' once a position that registers has been found.
                            oField = CType(oPage.Fields(iAlignFieldIndex).Copy(), OMRField)
                            If (RegisterOMR(oField) <> rooRegisterStatus.rooRegisterOK) Then
                                ' Native alignment is tried only when IsRegistered holds, starting
                                ' from the saved offsets, which are still zero for this first
                                ' field.
                                If (oField.IsRegistered()) Then
                                    iFieldOffsetX = iSavedOffsetX
                                    iFieldOffsetY = iSavedOffsetY
                                    If (AlignOMRField(iXResolution, oField, iFieldOffsetX, iFieldOffsetY)) Then
                                        ' Scales the pixel offset by resolution/100 and rounds
                                        ' into a Short; for example, an offset of 30 at resolution
                                        ' 300 gives 30 / 3 = 10, and 25 gives 8.33, stored as 8.
                                        iAlignX = iFieldOffsetX / (iXResolution / 100)
                                        iAlignY = iFieldOffsetY / (iYResolution / 100)
                                        ApplyOffsets(oField, iAlignX, iAlignY)
                                    End If
                                End If
                                ' Registration is checked again after the shift. If it now passes,
                                ' the shift becomes the preferred offset and the shift for non-OMR
                                ' fields, and it is applied to the real field. If alignment was
                                ' never attempted, that shift is zero.
                                If (RegisterOMR(oField) = rooRegisterStatus.rooRegisterOK) Then
                                    iAlignX_Preferred = iAlignX
                                    iAlignY_Preferred = iAlignY
                                    iSavedOffsetX = iFieldOffsetX
                                    iSavedOffsetY = iFieldOffsetY

                                    iAlignOffsetX = iAlignX
                                    iAlignOffsetY = iAlignY
                                    ApplyOffsets(oPage.Fields(iAlignFieldIndex), iAlignX, iAlignY)
                                Else
                                    ' Falls back to the stepping search. Its bounds are copied
                                    ' onto the page field, but the preferred offset stays zero, so
                                    ' later fields get no shift from this one.
                                    If (AlignOMR(oField, iXResolution, iYResolution)) Then
                                        oPage.Fields(iAlignFieldIndex).Top = oField.Top
                                        oPage.Fields(iAlignFieldIndex).Left = oField.Left
                                        oPage.Fields(iAlignFieldIndex).Bottom = oField.Bottom
                                        oPage.Fields(iAlignFieldIndex).Right = oField.Right
                                    Else
                                        ' Marking the index as -1 means the loop below does not
                                        ' skip this field and processes it again with the
                                        ' still-zero preferred offset.
                                        iAlignFieldIndex = -1
                                    End If
                                End If
                            Else
                                ' The largest field already registers where it is. Clearing the
                                ' index lets the loop revisit it, where a passing registration
                                ' leaves it untouched and no preferred offset is set.
                                iAlignFieldIndex = -1
                            End If
                        End If
                    End If
                    ' Every other OMR field that fails registration tries the preferred shift,
                    ' then native alignment on top of it, then the stepping search. Non-OMR fields
                    ' just receive the largest field's shift.
                    For i = 0 To oPage.Fields.Count - 1
                        If (i <> iAlignFieldIndex) Then
                            If (TypeOf (oPage.Fields(i)) Is OMRField) Then
                                oField = CType(oPage.Fields(i).Copy(), OMRField)
                                If (RegisterOMR(oField) <> rooRegisterStatus.rooRegisterOK) Then
                                    ' The preferred shift is tried first on the copy; if it
                                    ' registers, the same shift is applied to the real field and
                                    ' nothing else is tried.
                                    ApplyOffsets(oField, iAlignX_Preferred, iAlignY_Preferred)
                                    If (RegisterOMR(oField) = rooRegisterStatus.rooRegisterOK) Then
                                        ApplyOffsets(oPage.Fields(i), iAlignX_Preferred, iAlignY_Preferred)
                                    Else
                                        If (oField.IsRegistered()) Then
                                            iFieldOffsetX = iSavedOffsetX
                                            iFieldOffsetY = iSavedOffsetY
                                            If (AlignOMRField(iXResolution, oField, iFieldOffsetX, iFieldOffsetY)) Then
                                                iAlignX = iFieldOffsetX / (iXResolution / 100)
                                                iAlignY = iFieldOffsetY / (iYResolution / 100)
                                                ApplyOffsets(oField, iAlignX, iAlignY)
                                                ' The copy already carries the preferred shift from
                                                ' the step above, so the page field needs the sum;
                                                ' for example, a preferred 10 plus a new 3 gives 13.
                                                iAlignX += iAlignX_Preferred
                                                iAlignY += iAlignY_Preferred
                                            End If
                                        End If
                                        If (RegisterOMR(oField) = rooRegisterStatus.rooRegisterOK) Then
                                            ' Only fields with more than one cell update the
                                            ' preferred and saved offsets, so a single-cell field
                                            ' never becomes the reference for the fields after it.
                                            If (oField.NumRows * oField.NumCols > 1) Then
                                                iAlignX_Preferred = iAlignX
                                                iAlignY_Preferred = iAlignY
                                                iSavedOffsetX = iFieldOffsetX
                                                iSavedOffsetY = iFieldOffsetY
                                            End If
                                            ApplyOffsets(oPage.Fields(i), iAlignX, iAlignY)
                                        Else
                                            If (AlignOMR(oField, iXResolution, iYResolution)) Then
                                                oPage.Fields(i).Top = oField.Top
                                                oPage.Fields(i).Left = oField.Left
                                                oPage.Fields(i).Bottom = oField.Bottom
                                                oPage.Fields(i).Right = oField.Right
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Non-OMR fields take the shift found for the largest field, or
                                ' zero if that field was not aligned through the offset path.
                                ApplyOffsets(oPage.Fields(i), iAlignOffsetX, iAlignOffsetY)
                            End If
                        End If
                    Next i
                Else
                    ' If the image cannot be loaded, an exception is thrown here; the Finally
                    ' block below still removes the temporary copy.
                    Throw New Exception(My.Resources.ExceptionImageLoadFailed)
                End If
                bResult = Externs.CUnloadImage()
            End SyncLock
            Finally
                File.Delete(sTempPage)
            End Try
            ' Every path that does not throw returns True; failures reach the caller only as
            ' exceptions.
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Attempts to align the fields of an OMR field to the laser-scan of the original image.
    ''' </summary>
    ''' <param name="oField">The OMR field being aligned.</param>
    ''' <param name="iXResolution">The precise X resolution being used.</param>
    ''' <param name="iYResolution">The precise Y resolution being used.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Friend Function AlignOMR(oField As OMRField, iXResolution As Integer, iYResolution As Integer) As Boolean
        Try
            Dim iOffsetX, iOffsetY As Short
            Dim iAlignX, iAlignY As Short
            Dim iOffset As Short
            Dim oTemp As OMRField
            Dim i As Integer, iStatus As Integer

            ' The search moves the box by 2 units per retry and makes at most 10 tries in each of
            ' the two passes.
            iOffset = 2
            ' All trial moves happen on oTemp; oField receives the four bounds only when
            ' RegisterOMR reports OK.
            oTemp = CType(oField.Copy(), OMRField)

            ' First, try increasing the offset:
            For i = 1 To 10
                iStatus = RegisterOMR(oTemp)
                Select Case iStatus
                    Case rooRegisterStatus.rooRegisterOK
                        ' align the fields
                        oField.Top = oTemp.Top
                        oField.Left = oTemp.Left
                        oField.Bottom = oTemp.Bottom
                        oField.Right = oTemp.Right
                        Return True
                    ' With a positive step, a bad top edge moves the box up and a bad bottom edge
                    ' moves it down, with left and right handled the same way; for example, Top
                    ' 100 with BadTop becomes 98 and Bottom moves by the same amount.
                    Case rooRegisterStatus.rooRegisterBadTop
                        oTemp.Top -= iOffset
                        oTemp.Bottom -= iOffset
                    Case rooRegisterStatus.rooRegisterBadBottom
                        oTemp.Top += iOffset
                        oTemp.Bottom += iOffset
                    Case rooRegisterStatus.rooRegisterBadLeft
                        oTemp.Left -= iOffset
                        oTemp.Right -= iOffset
                    Case rooRegisterStatus.rooRegisterBadRight
                        oTemp.Left += iOffset
                        oTemp.Right += iOffset
                    ' Row and column errors cannot be fixed by edge stepping, so native alignment
                    ' computes a shift instead. A zero result means there is nothing more to gain,
                    ' and the pass ends.
                    Case rooRegisterStatus.rooRegisterBadFirstRowBottom, _
                         rooRegisterStatus.rooRegisterBadLastRowTop, _
                         rooRegisterStatus.rooRegisterBadLastRowBottom, _
                         rooRegisterStatus.rooRegisterBadFirstColumnRight
                        If (oTemp.IsRegistered()) Then
                            ' iOffsetX and iOffsetY are passed by reference, so each call starts
                            ' from the previous result and updates it.
                            If (AlignOMRField(iXResolution, oTemp, iOffsetX, iOffsetY)) Then
                                If (iOffsetX = 0 AndAlso iOffsetY = 0) Then Exit For
                                ' This uses the same scaling as AlignPage: an offset of 30 at
                                ' resolution 300 moves every edge by 10.
                                iAlignX = iOffsetX / (iXResolution / 100)
                                iAlignY = iOffsetY / (iYResolution / 100)
                                oTemp.Left += iAlignX
                                oTemp.Right += iAlignX
                                oTemp.Top += iAlignY
                                oTemp.Bottom += iAlignY
                            End If
                        Else
                            Exit For
                        End If
                    ' In the first pass, any other status ends only this pass, so the reversed
                    ' pass is still tried.
                    Case Else
                        Exit For
                End Select
            Next i

            ' next, try decreasing the offset (since negative offsets are supported but throw off the logic):
            oTemp = CType(oField.Copy(), OMRField)
            ' The second pass restarts from the original bounds. Each edge case now steps the
            ' other way, so, for example, BadTop raises Top from 100 to 102. The native offsets
            ' are not reset and carry over from the first pass.
            iOffset = -2
            For i = 1 To 10
                iStatus = RegisterOMR(oTemp)
                Select Case iStatus
                    Case rooRegisterStatus.rooRegisterOK
                        ' align the fields
                        oField.Top = oTemp.Top
                        oField.Left = oTemp.Left
                        oField.Bottom = oTemp.Bottom
                        oField.Right = oTemp.Right
                        Return True
                    Case rooRegisterStatus.rooRegisterBadTop
                        oTemp.Top -= iOffset
                        oTemp.Bottom -= iOffset
                    Case rooRegisterStatus.rooRegisterBadBottom
                        oTemp.Top += iOffset
                        oTemp.Bottom += iOffset
                    Case rooRegisterStatus.rooRegisterBadLeft
                        oTemp.Left -= iOffset
                        oTemp.Right -= iOffset
                    Case rooRegisterStatus.rooRegisterBadRight
                        oTemp.Left += iOffset
                        oTemp.Right += iOffset
                    Case rooRegisterStatus.rooRegisterBadFirstRowBottom, _
                         rooRegisterStatus.rooRegisterBadLastRowTop, _
                         rooRegisterStatus.rooRegisterBadLastRowBottom, _
                         rooRegisterStatus.rooRegisterBadFirstColumnRight
                        If (oTemp.IsRegistered()) Then
                            If (AlignOMRField(iXResolution, oTemp, iOffsetX, iOffsetY)) Then
                                If (iOffsetX = 0 AndAlso iOffsetY = 0) Then Exit For
                                iAlignX = iOffsetX / (iXResolution / 100)
                                iAlignY = iOffsetY / (iYResolution / 100)
                                oTemp.Left += iAlignX
                                oTemp.Right += iAlignX
                                oTemp.Top += iAlignY
                                oTemp.Bottom += iAlignY
                            End If
                        Else
                            Exit For
                        End If
                    Case Else
                        ' In the second pass, any other status ends the whole search with False.
                        Return False ' non-fixable error; alignment failed
                End Select
            Next i

            ' Reached when neither pass registered within 10 steps.
            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Attempts to align the fields of an OMR field to the laser-scan of the original image.
    ''' </summary>
    ''' <param name="iResolution">The precise resolution being used.</param>
    ''' <param name="oOMRField">The OMR field being aligned.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function AlignOMRField(iResolution As Integer, oOMRField As OMRField, ByRef iXOffset As Short, ByRef iYOffset As Short) As Boolean
        Try
            ' The array holds one read-mark slot per cell, laid out as columns by rows, and is
            ' handed to the native call.
            Dim oReadMark(,) As rooReadMark
            Dim iStatus As Short
            Dim iWindow As Short

            ReDim oReadMark(oOMRField.NumCols - 1, oOMRField.NumRows - 1)

            ' Every attempt gets a fresh copy of Extra, so nothing a previous call left in the
            ' array is passed on.
            Dim parm3 As Short() = oOMRField.Extra.ToArray

            ' The first attempt uses a window of 0, the Short default. Each retry widens it; at
            ' resolution 300 the sequence is 0, 38 (37.5 rounded), 76 and 152. The offsets are
            ' in/out through ByRef.
            iStatus = Externs.CAlignOMRField(oOMRField.NumRows, oOMRField.NumCols, oOMRField.Left, oOMRField.Top, _
                                             oOMRField.Right, oOMRField.Bottom, _
                                             iWindow, iXOffset, iYOffset, _
                                             oReadMark, parm3)

            If (iStatus <> 0) Then
                parm3 = oOMRField.Extra.ToArray

                ' Only one resolution is passed in, and AlignPage and AlignOMR both supply the X
                ' resolution, so the window is sized from that axis.
                iWindow = iResolution / 8
                iStatus = Externs.CAlignOMRField(oOMRField.NumRows, oOMRField.NumCols, oOMRField.Left, oOMRField.Top, _
                                                 oOMRField.Right, oOMRField.Bottom, _
                                                 iWindow, iXOffset, iYOffset, _
                                                 oReadMark, parm3)
                If (iStatus <> 0) Then
                    parm3 = oOMRField.Extra.ToArray

                    iWindow += iWindow
                    iStatus = Externs.CAlignOMRField(oOMRField.NumRows, oOMRField.NumCols, oOMRField.Left, oOMRField.Top, _
                                                     oOMRField.Right, oOMRField.Bottom, _
                                                     iWindow, iXOffset, iYOffset, _
                                                     oReadMark, parm3)
                    If (iStatus <> 0) Then
                        parm3 = oOMRField.Extra.ToArray

                        iWindow += iWindow
                        iStatus = Externs.CAlignOMRField(oOMRField.NumRows, oOMRField.NumCols, oOMRField.Left, oOMRField.Top, _
                                                         oOMRField.Right, oOMRField.Bottom, _
                                                         iWindow, iXOffset, iYOffset, _
                                                         oReadMark, parm3)
                    End If
                End If
            End If

            ' Success depends only on the last attempt made; a status of zero means the offsets
            ' now hold the found shift.
            Return (iStatus = 0)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Applies the given offsets to the coordinates of the given OMR field.
    ''' </summary>
    ''' <param name="oField">The OMR field being modified.</param>
    ''' <param name="iXOffset">The offset to apply to the x-coordinates.</param>
    ''' <param name="iYOffset">The offset to apply to the y-coordinates.</param>
    ''' <remarks>Note that all coordinates are (left, top)-based, even the bottom and right coordinates.</remarks>
    Public Sub ApplyOffsets(oField As OMRField, iXOffset As Integer, iYOffset As Integer)
        ' All four edges move by the same amount, so width and height are kept; for example, Left
        ' 100 and Right 180 with an X offset of 5 become 105 and 185. For OMRField arguments,
        ' overload resolution picks this overload.
        oField.Left = Val(oField.Left) + iXOffset
        oField.Top = Val(oField.Top) + iYOffset
        oField.Right = Val(oField.Right) + iXOffset
        oField.Bottom = Val(oField.Bottom) + iYOffset
    End Sub
    ''' <summary>
    ''' Applies the given offsets to the coordinates of the given field.
    ''' </summary>
    ''' <param name="oField">The field being modified.</param>
    ''' <param name="iXOffset">The offset to apply to the x-coordinates.</param>
    ''' <param name="iYOffset">The offset to apply to the y-coordinates.</param>
    ''' <remarks>Note that all coordinates are (left, top)-based, even the bottom and right coordinates.</remarks>
    Public Sub ApplyOffsets(oField As Field, iXOffset As Integer, iYOffset As Integer)
        ' This is the same shift for any Field, used for non-OMR fields and for page fields
        ' reached through the base type.
        oField.Left = Val(oField.Left) + iXOffset
        oField.Top = Val(oField.Top) + iYOffset
        oField.Right = Val(oField.Right) + iXOffset
        oField.Bottom = Val(oField.Bottom) + iYOffset
    End Sub

    Friend Function LinkCount(oField As OMRField) As Integer
        Try
            Dim lValue As Integer
            Dim iLinkGroup As Integer

            ' Precondition: the field must belong to a fields collection that is attached to a
            ' page; otherwise an InvalidOperationException is thrown.
            If (oField.Fields Is Nothing) Then
                Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingFields)
            ElseIf (oField.Fields.Page Is Nothing) Then
                Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPage)
            End If

            iLinkGroup = oField.LinkGroup
            ' A group of 0 or less means the field is unlinked and the count is 0. Otherwise the
            ' count covers every field in the same collection with that group, including this one;
            ' for example, three linked fields give 3.
            If (iLinkGroup > 0) Then
                lValue = oField.Fields.FindAll(Function(oElement) (oElement.LinkGroup = iLinkGroup)).Count
            End If
            Return lValue

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Invalid ranges are reported by throwing ArgumentException rather than by returning False, so
    ''' any return value is True.
    ''' </summary>
    Friend Function AllowLink(oPage As Page, iStartField As Integer, iEndField As Integer) As Boolean
        Try
            Dim oStartField, oField As OMRField, i As Integer

            If (Not oPage.Fields.Exists(iStartField)) OrElse Not oPage.Fields.Exists(iEndField) Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidFieldIndex)
            ElseIf (iEndField <= iStartField) Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidFieldIndex)
            ElseIf (Not TypeOf (oPage.Fields(iStartField)) Is OMRField) Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidLinkRecognitionType)
            Else
                oStartField = CType(oPage.Fields(iStartField), OMRField)
                ' The loop includes the start field itself. That comparison passes trivially,
                ' except that a Boolean start field is rejected here.
                For i = iStartField To iEndField
                    If (Not TypeOf (oPage.Fields(i)) Is OMRField) Then
                        Throw New ArgumentException(My.Resources.ExceptionInvalidLinkRecognitionType)
                    Else
                        oField = CType(oPage.Fields(i), OMRField)
                        If (oStartField.DataType <> oField.DataType) Then
                            Throw New ArgumentException(My.Resources.ExceptionInvalidLinkDataType)
                        ElseIf (oStartField.Type <> oField.Type) Then
                            Throw New ArgumentException(My.Resources.ExceptionInvalidLinkFieldType)
                        ElseIf (oStartField.Read <> oField.Read) Then
                            Throw New ArgumentException(My.Resources.ExceptionInvalidLinkFieldReadState)
                        Else
                            Select Case oStartField.Type
                                Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.List, Template.rooOMRFieldType.Rank
                                    ' Mult, List and Rank fields must have as many questions as
                                    ' the start field, because LinkOMR indexes its per-question
                                    ' data by the start field's question positions.
                                    If (oStartField.Questions.Count <> oField.Questions.Count) Then
                                        Throw New ArgumentException(My.Resources.ExceptionInvalidLinkQuestionCount)
                                    End If
                                Case Template.rooOMRFieldType.Boolean
                                    Throw New ArgumentException(My.Resources.ExceptionInvalidLinkBooleanFieldType)
                            End Select
                        End If
                    End If
                Next i
            End If

            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function

    Friend Function LinkOMR(oTemplate As Template, iPageIndex As Integer, iStartField As Integer, iEndField As Integer) As Integer
        Try
            Dim iGroup As Integer
            Dim bFound As Boolean, i As Integer, oField As OMRField
            Dim arrText() As String, arrStart As OMRField, arrMatch() As String
            Dim iCodeIndex As Integer, iNAField As Integer = -1, iNAQuestion As Integer = -1

            If (AllowLink(oTemplate.Pages(iPageIndex), iStartField, iEndField)) Then

                ' The new group number is one above the highest group on any page of the template.
                iGroup = NextLink(oTemplate)

                arrStart = CType(oTemplate.Pages(iPageIndex).Fields(iStartField), OMRField)
                ' arrMatch holds one tab-joined string per question of the start field, collecting
                ' the answer codes from every field in the range.
                ReDim arrMatch(arrStart.Questions.Count - 1)

                For i = iStartField To iEndField
                    oField = CType(oTemplate.Pages(iPageIndex).Fields(i), OMRField)

                    oField.LinkGroup = iGroup
                    ' Only the first field in the range is marked as the link start; every field
                    ' takes the start field's name.
                    oField.LinkStart = (i = iStartField)
                    oField.FieldName = arrStart.FieldName

                    For iCodeIndex = 0 To oField.Questions.Count - 1
                        If (oField.Questions(iCodeIndex).MultsAllowed = Template.rooOMRMults.SelectBest) Then
                            ' A SelectBest setting is kept only on Grid fields; on every other
                            ' type it is set to 0.
                            oField.Questions(iCodeIndex).MultsAllowed = If(oField.Type = Template.rooOMRFieldType.Grid, oField.Questions(iCodeIndex).MultsAllowed, 0)
                        End If
                        ' Only the first question, in field then question order, with an NAChoice
                        ' between 1 and its answer count is recorded.
                        If (iNAField = -1 AndAlso iNAQuestion = -1) AndAlso (oField.Questions(iCodeIndex).NAChoice > 0 AndAlso oField.Questions(iCodeIndex).NAChoice <= oField.Questions(iCodeIndex).Answers.Count) Then
                            iNAField = i
                            iNAQuestion = iCodeIndex
                        End If
                    Next iCodeIndex

                    Select Case oField.Type
                        Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Boolean, Template.rooOMRFieldType.List, Template.rooOMRFieldType.Rank
                            If (oField.DataType = Template.rooDataType.Text) Then
                                For iCodeIndex = 0 To oField.Questions.Count - 1
                                    ' For text data, each field appends its answer codes to the
                                    ' matching question; for example, two fields coded 1,2 give
                                    ' "1\t2\t1\t2\t".
                                    arrMatch(iCodeIndex) &= oField.Questions(iCodeIndex).Answers.AsString(ControlChars.Tab, Answers.AnswerType.NumericValues) & vbTab
                                Next iCodeIndex
                            End If
                    End Select
                Next i

                Select Case arrStart.Type
                    Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Boolean, Template.rooOMRFieldType.List, Template.rooOMRFieldType.Rank
                        If (arrStart.DataType = Template.rooDataType.Text) Then
                            For iCodeIndex = 0 To arrStart.Questions.Count - 1
                                If (arrMatch(iCodeIndex).Length > 0) Then
                                    Dim bDuplicate As Boolean = False
                                    Dim iItemIndex As Integer

                                    iItemIndex = 1

                                    ' remove the trailing tab:
                                    arrMatch(iCodeIndex) = arrMatch(iCodeIndex).TrimEnd(ControlChars.Tab)
                                    arrText = Split(arrMatch(iCodeIndex), vbTab)
                                    For i = 0 To arrText.GetUpperBound(0)
                                        For j As Integer = i + 1 To arrText.GetUpperBound(0)
                                            ' Any repeated non-empty code is enough to mark a
                                            ' clash; empty codes never count as duplicates.
                                            If (String.Compare(arrText(i), arrText(j)) = 0 AndAlso arrText(i) <> String.Empty) Then
                                                bDuplicate = True
                                                Exit For
                                            End If
                                        Next j
                                        If (bDuplicate) Then
                                            Exit For
                                        End If
                                    Next i

                                    If (bDuplicate) Then
                                        For j As Integer = iStartField To iEndField
                                            ' This renumbers the question's answers consecutively
                                            ' across the linked fields, starting at 1; a field
                                            ' with 3 answers gets 1 to 3 and the next field
                                            ' continues from 4. ResetCodes returns the count used
                                            ' to advance the counter.
                                            iItemIndex += ResetCodes(oTemplate.Pages(iPageIndex).Fields(j).Questions(iCodeIndex), iItemIndex)
                                        Next j
                                    End If
                                End If

                                ' After the field holding the recorded NA question, that
                                ' question's NAChoice is cleared in every later field in the
                                ' range, so the link keeps a single NA choice. Other question
                                ' positions are not affected, and this runs only for text data.
                                bFound = False
                                For j As Integer = iStartField To iEndField
                                    If (bFound) Then
                                        oTemplate.Pages(iPageIndex).Fields(j).Questions(iCodeIndex).NAChoice = 0
                                    End If
                                    If (j = iNAField AndAlso iCodeIndex = iNAQuestion) Then
                                        bFound = True
                                    End If
                                Next j
                            Next iCodeIndex
                        End If
                End Select
            End If

            Return iGroup

        Catch ex As Exception
            Throw
        End Try
    End Function

    Friend Function NextLink(oTemplate As Template) As Integer
        Try
            Dim iResult As Integer = 1
            Dim iGroup As Integer

            ' This scans every OMR field on every page. Groups of zero or below are ignored
            ' because the running maximum starts at zero.
            For Each oPage As Page In oTemplate.Pages
                For Each oField As Field In oPage.Fields
                    If (TypeOf (oField) Is OMRField) Then
                        If (CType(oField, OMRField).LinkGroup > iGroup) Then
                            iGroup = CType(oField, OMRField).LinkGroup
                        End If
                    End If
                Next oField
            Next oPage

            ' For example, existing groups 0, 2 and 5 give 6; a template with no linked fields
            ' gives 1.
            If (iGroup >= iResult) Then iResult = iGroup + 1
            Return iResult

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' iCodeIndex is the first code to assign. The answers receive consecutive numeric values from
    ''' it, and the number of answers is returned so the caller can continue the sequence.
    ''' </summary>
    Private Function ResetCodes(oQuestion As Question, iCodeIndex As Integer) As Integer
        Try
            For Each oAnswer As Answer In oQuestion.Answers
                oAnswer.NumericValue = iCodeIndex
                iCodeIndex += 1
            Next
            Return oQuestion.Answers.Count

        Catch ex As Exception
            Throw
        End Try
    End Function

    Friend Function ReadTemplate(oByteArray As Byte(), oTemplate As Template) As Boolean
        ' The bytes are read as plain template text, with bForEdit False so the full content
        ' checks apply.
        Using oMemoryStream As New MemoryStream(oByteArray)
            Using oStreamReader As New StreamReader(oMemoryStream)
                Return ReadTemplate(oStreamReader, oTemplate, False)
            End Using
        End Using
    End Function
    Friend Function ReadTemplate(oStream As Stream, oTemplate As Template) As Boolean
        Try
            ' A zip stream is searched for a template entry; any other stream is parsed directly
            ' as text.
            If (ZipFile.IsZipFile(oStream, False)) Then

                ' extract the template into a temp file:

                Using oZip As ZipInputStream = New ZipInputStream(oStream)
                    Dim oZE As ZipEntry

                    Do
                        oZE = oZip.GetNextEntry()
                        If (oZE IsNot Nothing) Then
                            ' Only the first entry whose extension matches the template extension,
                            ' ignoring case, is read and parsed; other entries are skipped.
                            If (String.Compare(Path.GetExtension(oZE.FileName), rooItems.cTemplateFileExtension, True) = 0) Then
                                Dim rgdTemplateFileData As Byte()

                                ' it is a template file:

                                oZE.Password = Utilities.cTemplatePassword
                                Using oBuffer As New MemoryStream()
                                    Using oCrc As Ionic.Crc.CrcCalculatorStream = oZE.OpenReader()
                                        ' The entry is read in 4096-byte chunks until the data
                                        ' ends or the buffer exceeds the declared uncompressed
                                        ' size.
                                        Dim rgdChunk As Byte() = New Byte(4095) {}
                                        Dim iChunkRead As Integer
                                        Do
                                            iChunkRead = oCrc.Read(rgdChunk, 0, rgdChunk.Length)
                                            If (iChunkRead > 0) Then oBuffer.Write(rgdChunk, 0, iChunkRead)
                                        Loop While (iChunkRead > 0 AndAlso oBuffer.Length <= oZE.UncompressedSize)

                                        Dim iBytesRead As Long = oBuffer.Length
                                        ' The CRC computed while reading must equal the stored
                                        ' CRC, and the byte count must equal UncompressedSize;
                                        ' either mismatch throws with both values in the message.
                                        If (oCrc.Crc <> oZE.Crc) Then
                                            Throw New Exception(String.Format(My.Resources.ExceptionTemplateFailedCRCCheck, oCrc.Crc, oZE.Crc))
                                        ElseIf (iBytesRead <> oZE.UncompressedSize) Then
                                            Throw New Exception(String.Format(My.Resources.ExceptionTemplateInvalidByteCount, iBytesRead, oZE.UncompressedSize))
                                        End If
                                    End Using
                                    rgdTemplateFileData = oBuffer.ToArray()
                                End Using

                                Return ReadTemplate(rgdTemplateFileData, oTemplate)
                            End If
                        End If
                    Loop While (oZE IsNot Nothing)
                End Using
            Else
                ' it must be a template file:
                Return ReadTemplate(New StreamReader(oStream), oTemplate, False)
            End If

            ' Reached only for a zip that holds no template entry.
            Return False

        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function ReadTemplate(oStream As StreamReader, oTemplate As Template, bForEdit As Boolean) As Boolean
        Try
            Dim sFile As String
            Dim sLine As String
            Dim bFieldIsLink As Boolean
            Dim iFieldsToRead, iLinkGroup, iLinkItem As Integer

            If (oStream Is Nothing) Then
                Throw New ArgumentNullException()
            ElseIf (oTemplate Is Nothing) Then
                Throw New ArgumentNullException()
            Else
                ' Version starts at 0, so unless a parsed section sets it to 1 or more, the check
                ' after parsing throws.
                oTemplate.Clear()
                oTemplate.Version = CStr(0)
                oTemplate.CompatibleVersion = CStr(0)

                While (oStream.EndOfStream = False)
                    sFile = oStream.ReadLine()
                    ' Blank lines are skipped. Headers are compared trimmed and upper-cased, so
                    ' case does not matter. Each processor reads its own lines from the same
                    ' reader, and a False result stops parsing but still runs the checks below.
                    If (Not String.IsNullOrWhiteSpace(sFile)) Then
                        sLine = sFile.Trim().ToUpper()
                        Select Case sLine
                            Case cSectionForm
                                If (Not ProcessFormSection(oStream, oTemplate, bForEdit)) Then Exit While

                            Case cSectionPage
                                If (Not ProcessPageSection(oStream, oTemplate)) Then Exit While

                            Case cSectionMemo, cSectionField
                                ' iFieldsToRead is the number of fields announced by the header,
                                ' and more than one means they are linked. iLinkItem gives groups
                                ' 1, 2, 3 in file order.
                                If (Not ProcessLinkSection(oStream, oTemplate, iFieldsToRead)) Then Exit While

                                bFieldIsLink = iFieldsToRead > 1
                                iLinkItem += 1
                                iLinkGroup = iLinkItem

                            Case cSectionQuestion
                                ' bFieldIsLink is True only for the first field after a header
                                ' that announced several. Each field uses up one of the announced
                                ' count, and reaching zero resets the group; for example, an
                                ' announced 3 goes 3 to 2 to 1 to 0, and later fields are
                                ' unlinked.
                                If (Not ProcessFieldSection(oStream, oTemplate, bFieldIsLink, iLinkGroup, bForEdit)) Then Exit While

                                If (iFieldsToRead > 0) Then
                                    iFieldsToRead -= 1
                                Else
                                    iLinkGroup = 0
                                End If
                                If (iFieldsToRead = 0) Then
                                    iLinkGroup = 0
                                End If
                                bFieldIsLink = False

                            Case cSectionAnswer
                                If (Not ProcessQuestionSection(oStream, oTemplate)) Then Exit While

                        End Select
                    End If
                End While

                If (Val(oTemplate.Version) < 1) Then
                    Throw New Exception(My.Resources.ExceptionUnsupportedTemplate)
                ElseIf (oTemplate.Pages.Count = 0 AndAlso bForEdit = False) Then
                    Throw New Exception(My.Resources.ExceptionNoTemplatePages)
                ElseIf (oTemplate.FieldCount() = 0 AndAlso bForEdit = False) Then
                    Throw New Exception(My.Resources.ExceptionNoTemplateFields)
                ElseIf (oTemplate.ItemCount() = 0 AndAlso bForEdit = False) Then
                    Throw New Exception(My.Resources.ExceptionNoTemplateItems)
                End If

                ' After a successful load, both version values of the in-memory template are set
                ' to 8, whatever the file declared.
                oTemplate.Version = CStr(8)
                oTemplate.CompatibleVersion = CStr(8)
                Return True

            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

End Module
