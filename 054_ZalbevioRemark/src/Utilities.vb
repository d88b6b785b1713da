' Helpers for form-template processing: deep-copying objects, encrypting and decrypting strings,
' converting text to and from hex, and running page images and OMR fields through an image engine
' and native checks. SetTemplateImageAttributes, ConvertToBW and CalculateFilledPixels act on Page
' objects and share one pattern: open an ImageCollection, authenticate it with two table strings,
' then load the page image. RegisterImage, RegisterOMR and CalculateFilledPixels pass field or
' page bounds to Externs routines, where a return of zero means success. RegisterOMR can feed its
' fill grid to BuildSchemaFillValues, which rewrites the field's SchemaFill attributes.
#Region " Assembly Imports "

Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports Zalbevio.Remark.Image

#End Region

Partial Friend Module Utilities

#Region " Fields "

    ''' <summary>
    ''' BuildSchemaFillValues removes these schema-fill attribute keys by comparing only their first
    ''' SchemaFillKeyPrependLength characters.
    ''' </summary>
    Friend Const SchemaFillKeyPrepend As String = "SchemaFill-"
    ''' <summary>
    ''' 11 is the character count of "SchemaFill-", so this and SchemaFillKeyPrepend must change
    ''' together.
    ''' </summary>
    Friend Const SchemaFillKeyPrependLength As Int32 = 11
    Friend Const SchemaFillArrayKeyPrepend As String = "SchemaFillArray-"
    Friend Const ImageFillValueAttribute As String = "ImageFillValue"

    ''' <summary>
    ''' CalculateFilledPixels writes the same -1 before measuring, so -1 marks a page whose
    ''' filled-pixel count is not known.
    ''' </summary>
    Friend Const rooPageDefaultFilledPixels As Int32 = -1
    Friend Const rooPageDefaultWeightedRotate As Int32 = -1
    ''' <summary>
    ''' ConvertToBW passes a page's DropOutThreshold to the image engine's DropOut, but only when
    ''' the page has a DropOutColor above zero.
    ''' </summary>
    Friend Const rooPageDefaultDropOutThreshold As Int32 = 20

    Friend Const FormIDFieldsValid As String = "FormIDFieldsValid"
    Friend Const PageIDFieldsValid As String = "PageIDFieldsValid"
    Friend Const RespondentIDFieldsValid As String = "RespondentIDFieldsValid"

    Friend Const FormIDField As String = "FormIDField"
    Friend Const PageIDField As String = "PageIDField"
    Friend Const RespondentIDField As String = "RespondentIDField"

    Friend Const FormIDQuestion As String = "FormIDQuestion"
    Friend Const PageIDQuestion As String = "PageIDQuestion"
    Friend Const RespondentIDQuestion As String = "RespondentIDQuestion"

    Friend Const FormIDIndex As String = "FormIDIndex"
    Friend Const PageIDIndex As String = "PageIDIndex"
    Friend Const RespondentIDIndex As String = "RespondentIDIndex"

    Friend Const FormIDValue As String = "FormIDValue"
    Friend Const PageIDValue As String = "PageIDValue"

    Friend Const FormIDAdd As String = "FormIDAdd"
    Friend Const PageIDAdd As String = "PageIDAdd"
    Friend Const RespondentIDAdd As String = "RespondentIDAdd"

    Friend Const IDAddAttribute As String = "IDAdd"
    Friend Const IDTypeAttribute As String = "IDType"
    Friend Const IDValueAttribute As String = "IDValue"
    Friend Const TestVersionIDAttribute As String = "TestVersionID"

    Friend Const FieldRegistered As String = "FieldRegistered"

    Private Const TemplateKeyCode As String = "TEMPLATE_KEY_CODE"

#End Region

#Region " Methods "

    ''' <summary>
    ''' Makes a deep copy by serializing the whole object graph with BinaryFormatter and reading it
    ''' back, so every object reachable from oOriginal must be serializable or Serialize throws.
    ''' </summary>
    Friend Function Copy(Of T)(ByVal oOriginal As Object) As T
        Try
            Dim oCopy As T
            Using oStream As New MemoryStream()
                Dim oFormatter As New BinaryFormatter()
                oFormatter.Serialize(oStream, oOriginal)
                ' The stream has to be rewound after writing, or Deserialize would start reading
                ' at the end and fail.
                oStream.Seek(0, SeekOrigin.Begin)
                ' If the copied object is not a T, CType throws InvalidCastException.
                oCopy = CType(oFormatter.Deserialize(oStream), T)
            End Using
            Return oCopy
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Null or empty input is returned unchanged. If the TripleDES library fails authentication
    ''' with the table string, the input also comes back as plain text, so the result is not always
    ''' encrypted.
    ''' </summary>
    Friend Function Encrypt(ByVal sValue As String) As String
        Try
            Dim sResult As String = sValue
            If Not String.IsNullOrEmpty(sValue) Then
                Dim oTripleDES As New Zalbevio.Encryption.TripleDES()
                If oTripleDES.Authenticate(DebugDetection.EmbeddedStringTable.ReadString(4982)) Then
                    ' When IsUnicodeInUse is true, the text is turned into hex first, so only hex
                    ' digits reach the cipher.
                    If IsUnicodeInUse() Then
                        sValue = UnicodeToHex(sValue)
                    End If
                    ' Pads with spaces to the next multiple of 8 and always adds 1 to 8 spaces. A
                    ' length of 5 becomes 8, 13 becomes 16, and 8 becomes 16 because 8 - 0 gives a
                    ' full extra block.
                    sResult = oTripleDES.Encrypt(sValue.PadRight(sValue.Length + Math.Max(0, 8 - sValue.Length Mod 8)), Nothing, Nothing, Nothing)
                End If
            End If
            Return sResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Encrypt: null, empty or an authentication failure returns the input unchanged.
    ''' Whatever TripleDES.Decrypt returns is passed back, with no HexToUnicode call here.
    ''' </summary>
    Friend Function Decrypt(ByVal sValue As String) As String
        Try
            Dim sResult As String = sValue
            If Not String.IsNullOrEmpty(sValue) Then
                Dim oTripleDES As New Zalbevio.Encryption.TripleDES()
                If oTripleDES.Authenticate(DebugDetection.EmbeddedStringTable.ReadString(4982)) Then
                    sResult = oTripleDES.Decrypt(sValue, Nothing, Nothing, Nothing, False)
                End If
            End If
            Return sResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Converts text into its UTF-16 little-endian bytes, each formatted with a table format
    ''' string. Null, empty or whitespace-only input gives an empty string.
    ''' </summary>
    Friend Function UnicodeToHex(ByVal sValue As String) As String
        Dim oBuilder As StringBuilder
        Try
            oBuilder = New StringBuilder()
            If Not String.IsNullOrWhiteSpace(sValue) Then
                ' Encoding.Unicode gives two bytes per UTF-16 code unit, so "AB" produces four
                ' byte entries.
                For Each bValue As Byte In Encoding.Unicode.GetBytes(sValue)
                    oBuilder.Append(bValue.ToString(DebugDetection.EmbeddedStringTable.ReadString(5015)))
                Next
            End If
            Return oBuilder.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reverses UnicodeToHex: each two-character pair of the trimmed input becomes one byte, and
    ''' the bytes are decoded as UTF-16. The input must have an even length, because on an odd
    ''' length the last Substring(iPosition, 2) runs past the end and throws.
    ''' </summary>
    Friend Function HexToUnicode(ByVal sValue As String) As String
        Dim iLength As Integer
        Dim sResult As String
        Dim bValues() As Byte
        Dim iIndex As Integer
        Dim iPosition As Integer
        Try
            sResult = String.Empty
            Static _tripleDes As New Zalbevio.Encryption.TripleDES()
            sValue = sValue.Trim()
            iLength = sValue.Length
            ' Input shorter than two characters after trimming returns String.Empty.
            If iLength >= 2 Then
                ' Gives the upper bound of the byte array. For a length of 8 this is 8 / 2 - 1 =
                ' 3, which allocates four bytes.
                iIndex = CInt(iLength / 2 - 1)
                bValues = New Byte(iIndex) {}
                iIndex = 0
                For iPosition = 0 To iLength - 1 Step 2
                    ' Each pair is prefixed with a table string before CInt parses it, and CByte
                    ' throws if the parsed value falls outside 0 to 255.
                    bValues(iIndex) = CByte(CInt(DebugDetection.EmbeddedStringTable.ReadString(5020) & sValue.Substring(iPosition, 2)))
                    iIndex += 1
                Next
                ' Bytes are decoded as UTF-16 little-endian, matching UnicodeToHex.
                ' Every occurrence of the table string is then removed.
                sResult = Encoding.Unicode.GetString(bValues).Replace(DebugDetection.EmbeddedStringTable.ReadString(5025), String.Empty)
            End If
            Return sResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Compares Len, a character count, with the UTF-16 byte count of the same table string. Since
    ''' UTF-16 uses at least two bytes per character, the two match only when that string is empty.
    ''' </summary>
    Friend Function IsUnicodeInUse() As Boolean
        Try
            Return Not (Len(DebugDetection.EmbeddedStringTable.ReadString(5028)) = Encoding.Unicode.GetByteCount(DebugDetection.EmbeddedStringTable.ReadString(5028)))
        Catch ex As Exception
            ' Any failure while reading the table is reported as False rather than thrown.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only when a debugger is attached, appends a table separator and the method name to the
    ''' exception's Source. Otherwise, or on any internal error, the exception is returned
    ''' untouched.
    ''' </summary>
    Friend Function FormatException(ByVal oException As Exception, ByVal oMethod As System.Reflection.MethodBase) As Exception
        Try
            Dim oResult As Exception = oException
            If Debugger.IsAttached Then
                If oException IsNot Nothing AndAlso oMethod IsNot Nothing Then
                    ' oResult is the same object as oException, so the caller's exception is
                    ' changed in place, not a copy.
                    oResult.Source = oException.Source & DebugDetection.EmbeddedStringTable.ReadString(5031) & oMethod.Name
                End If
            End If
            Return oResult
        Catch ex As Exception
            Return oException
        End Try
    End Function

    ''' <summary>
    ''' Fills in a page's missing ImageWidth, ImageHeight, XDPI and YDPI from its image file. A null
    ''' template throws ArgumentNullException. One ImageCollection is reused for every page.
    ''' </summary>
    Friend Sub SetTemplateImageAttributes(ByVal oTemplate As Template)
        Dim sAuthKey As String
        Dim sAuthName As String
        Try
            If oTemplate Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Using oImages As New ImageCollection()
                If oImages IsNot Nothing Then
                    sAuthName = DebugDetection.EmbeddedStringTable.ReadString(4725)
                    sAuthKey = DebugDetection.EmbeddedStringTable.ReadString(4742)
                    ' If the image engine rejects the credentials, an ArgumentException carrying
                    ' AuthenticatedStatus stops the whole run before any page changes.
                    If Not oImages.Authenticate(sAuthName, sAuthKey) Then
                        Throw New ArgumentException(String.Format(My.Resources.ExceptionImageEngineAuthenticationFailure, oImages.AuthenticatedStatus))
                    End If
                    For Each oPage As Page In oTemplate.Pages
                        ' Pages are reloaded only when at least one of the four values is zero, so
                        ' pages that are already complete keep their stored values.
                        If oPage.ImageWidth = 0 OrElse oPage.ImageHeight = 0 OrElse oPage.XDPI = 0 OrElse oPage.YDPI = 0 Then
                            If File.Exists(oPage.ImageFile) Then
                                ' A missing file, a failed Load, or an image with no pages leaves
                                ' that page as it was, with no error.
                                If oImages.Load(oPage.ImageFile) AndAlso oImages.PageCount > 0 Then
                                    oPage.ImageWidth = oImages.Width
                                    oPage.ImageHeight = oImages.Height
                                    ' CInt rounds fractional DPI, so 299.7 is stored as 300.
                                    oPage.XDPI = CInt(oImages.XDPI)
                                    oPage.YDPI = CInt(oImages.YDPI)
                                End If
                            End If
                        End If
                    Next
                    ' Clears the pages loaded into the collection before it is disposed.
                    oImages.Clear()
                End If
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes a 1-bit copy of the page image to a new temp file and returns its path, or
    ''' String.Empty if the image cannot be loaded or saved. The page must belong to a Pages
    ''' collection whose Template is authenticated, or InvalidOperationException is thrown.
    ''' </summary>
    Friend Function ConvertToBW(ByVal oPage As Page) As String
        Try
            If oPage.Pages Is Nothing Then
                Throw New InvalidOperationException(My.Resources.ExceptionPageMissingPages)
            End If
            If oPage.Pages.Template Is Nothing Then
                Throw New InvalidOperationException(My.Resources.ExceptionPageMissingTemplate)
            End If
            If Not oPage.Pages.Template.Authenticated Then
                Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
            End If
            Using oImages As New ImageCollection()
                If oImages IsNot Nothing Then
                    Dim sAuthKey As String
                    Dim sAuthName As String = DebugDetection.EmbeddedStringTable.ReadString(4725)
                    sAuthKey = DebugDetection.EmbeddedStringTable.ReadString(4742)
                    If Not oImages.Authenticate(sAuthName, sAuthKey) Then
                        Throw New ArgumentException(String.Format(My.Resources.ExceptionImageEngineAuthenticationFailure, oImages.AuthenticatedStatus))
                    End If
                    ' When the load fails, no temp file is created and the method falls through to
                    ' return String.Empty.
                    If oImages.Load(oPage.ImageFile) AndAlso oImages.PageCount > 0 Then
                        ' GetTempFileName creates an empty file on disk, so every exit path below
                        ' must either return this path or delete the file.
                        Dim sTempFile As String = Path.GetTempFileName()
                        Try
                            ' Images already at 1 bit are saved as they are, without drop-out.
                            If oImages.BitDepth > 1 Then
                                ' Drop-out runs before the depth drops to 1 bit, while colour
                                ' information still exists. A DropOutColor of zero or less skips
                                ' it.
                                If oPage.DropOutColor > 0 Then
                                    oImages.DropOut(oPage.DropOutColor, oPage.DropOutThreshold)
                                End If
                                oImages.BitDepth = 1
                            End If
                            If oImages.SavePage(sTempFile) Then
                                If File.Exists(sTempFile) Then
                                    ' The caller now owns this temp file and is responsible for
                                    ' deleting it.
                                    Return sTempFile
                                End If
                            End If
                            ' A failed save falls through to here, so the empty temp file is
                            ' removed before returning String.Empty.
                            File.Delete(sTempFile)
                        Catch
                            ' Removes the temp file on any exception, then rethrows the original
                            ' error.
                            File.Delete(sTempFile)
                            Throw
                        End Try
                    End If
                End If
            End Using
            Return String.Empty
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Resolution and size default to zero when the caller does not give them, and the
    ''' five-argument overload does the work.
    ''' </summary>
    Friend Function LoadImage(ByVal ImageFile As String) As Boolean
        Return LoadImage(ImageFile, 0, 0, 0, 0)
    End Function

    Friend Function LoadImage(ByVal ImageFile As String, ByVal XResolution As Short, ByVal YResolution As Short) As Boolean
        Return LoadImage(ImageFile, XResolution, YResolution, 0, 0)
    End Function

    Friend Function LoadImage(ByVal ImageFile As String, ByVal XResolution As Short, ByVal YResolution As Short, ByVal ImageWidth As Short, ByVal ImageHeight As Short) As Boolean
        Try
            ' The Boolean result comes straight from Externs.CLoadImage, and its exceptions are
            ' rethrown unchanged.
            Return Externs.CLoadImage(ImageFile, XResolution, YResolution, ImageWidth, ImageHeight)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes the field's rectangle to Externs.CCheckImage and returns its status. Only a status of
    ''' zero copies the value it leaves in iFillValue into oField.FillValue, so on any other status
    ''' the field keeps its old FillValue.
    ''' </summary>
    Friend Function RegisterImage(ByVal oField As ImageField) As Short
        Dim iBottom As Short
        Dim iFillValue As Integer
        Try
            Dim iLeft As Short = oField.Left
            Dim iResult As Short
            Dim iRight As Short = oField.Right
            Dim iTop As Short = oField.Top
            iBottom = oField.Bottom
            iResult = Externs.CCheckImage(iLeft, iTop, iRight, iBottom, iFillValue)
            If iResult = 0 Then
                oField.FillValue = iFillValue
            End If
            Return iResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Measures filled pixels over the whole page with CCheckImage and stores them in FilledPixels.
    ''' It returns True on success, and False when any size or DPI is zero or below, or when the
    ''' check fails.
    ''' </summary>
    Friend Function CalculateFilledPixels(ByVal oPage As Page) As Boolean
        Dim bResult As Boolean
        Dim iFilledPixels As Integer
        Try
            If oPage Is Nothing Then
                Throw New ArgumentException(My.Resources.ExceptionInvalidPage)
            End If
            ' Reset first so that every failure path leaves -1, the same value as
            ' rooPageDefaultFilledPixels.
            oPage.FilledPixels = -1
            If oPage.ImageWidth > 0 Then
                If oPage.ImageHeight > 0 AndAlso oPage.XDPI > 0 Then
                    If oPage.YDPI > 0 Then
                        Dim iHeight As Short
                        ' Converts pixels to hundredths of an inch, minus one. For example, 2550
                        ' px at 300 DPI gives 2550 * (100 / 300) - 1 = 849, and 3300 px gives
                        ' 1099. CShort throws OverflowException above 32767.
                        Dim iWidth As Short = CShort(oPage.ImageWidth * (100 / oPage.XDPI) - 1)
                        iHeight = CShort(oPage.ImageHeight * (100 / oPage.YDPI) - 1)
                        ' The region checked runs from (1, 1) to the converted bottom-right
                        ' corner.
                        If Externs.CCheckImage(1, 1, iWidth, iHeight, iFilledPixels) = 0 Then
                            oPage.FilledPixels = iFilledPixels
                            Return True
                        End If
                    End If
                End If
            End If
            ' bResult is never set, so every path that reaches here returns False.
            Return bResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers without computing schema fill values.
    ''' </summary>
    Friend Function RegisterOMR(ByVal oField As OMRField) As Integer
        Return RegisterOMR(oField, False)
    End Function

    ''' <summary>
    ''' Runs the native OMR check over the field's rectangle, then replaces oField.Extra with the
    ''' returned values. When bCalculateSchemaFillValues is True, it also fetches per-bubble fill
    ''' levels and rebuilds the schema-fill attributes. A non-zero status is returned with Extra
    ''' left untouched.
    ''' </summary>
    Friend Function RegisterOMR(ByVal oField As OMRField, ByVal bCalculateSchemaFillValues As Boolean) As Integer
        Dim iExtraCount As Integer
        Dim iExtra() As Short
        Dim iFillArr(,) As Short
        Dim iNumCols, iNumRows As Short
        Dim iResult As Integer
        Dim iLeft, iRight, iTop, iBottom As Short
        Dim iFill(,) As Short
        Dim iCol, iRow As Integer
        Try
            iNumCols = oField.NumCols
            iNumRows = oField.NumRows
            ' The native call fills a buffer of columns + rows + 5 shorts. For 4 columns and 5
            ' rows, that is 14 entries.
            iExtraCount = iNumCols + iNumRows + 5
            iExtra = New Short(iExtraCount - 1) {}
            iFillArr = Nothing
            iLeft = oField.Left
            iRight = oField.Right
            iTop = oField.Top
            iBottom = oField.Bottom
            If bCalculateSchemaFillValues Then
                ' CCheckOMRFill fills this array indexed by row, then column.
                iFill = New Short(iNumRows - 1, iNumCols - 1) {}
                iResult = Externs.CCheckOMRFill(iNumRows, iNumCols, iLeft, iTop, iRight, iBottom, iExtra, iFill)
                If iResult = 0 Then
                    ' The fill levels are copied into (column, row) order, because
                    ' BuildSchemaFillValues reads them as iFillArr(iCol, iRow).
                    iFillArr = New Short(iNumCols - 1, iNumRows - 1) {}
                    For iCol = 0 To iNumCols - 1
                        For iRow = 0 To iNumRows - 1
                            iFillArr(iCol, iRow) = iFill(iRow, iCol)
                        Next
                    Next
                End If
            Else
                iResult = Externs.CCheckOMR(iNumRows, iNumCols, iLeft, iTop, iRight, iBottom, iExtra)
            End If
            If iResult = 0 Then
                oField.Extra.Clear()
                oField.Extra.AddRange(iExtra)
                If bCalculateSchemaFillValues Then
                    ' Element 2 of the Extra buffer is passed as the field's average fill, which
                    ' BuildSchemaFillValues uses as the centre of its clamping band.
                    BuildSchemaFillValues(oField, iExtra(2), iFillArr)
                End If
            End If
            Return iResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works out the average fill level for each answer choice and stores it in the field's
    ''' attributes. Totals and counts are kept per choice string, so the same choice text in
    ''' different questions is pooled into one average.
    ''' </summary>
    Private Sub BuildSchemaFillValues(ByVal oField As OMRField, ByVal iAverageFill As Integer, ByVal iFillArr(,) As Short)
        Dim iCol, iFill, iMax, iMin, iRow As Integer
        Dim oCounts, oTotals As Dictionary(Of String, Integer)
        Dim oQuestion As Question
        Dim sChoice, sChoices, sValues As String
        Dim sKeys() As String
        Try
            ' Fields with one mark or fewer get no schema-fill attributes, and their existing
            ' attributes are left as they are.
            If oField.NumMarks <= 1 Then
                Return
            End If
            oCounts = New Dictionary(Of String, Integer)()
            oTotals = New Dictionary(Of String, Integer)()
            ' The accepted band is ±20% of the average. With an average of 100, iMin is 80 and
            ' iMax is 120.
            iMin = CInt(iAverageFill * 0.8)
            iMax = CInt(iAverageFill * 1.2)
            Select Case oField.Type
                Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Rank
                    Select Case oField.Orientation
                        Case Template.rooFieldOrientation.Horizontal
                            ' Horizontal Mult or Rank fields have one question per row, and each
                            ' column is one of that question's answers.
                            For iRow = 0 To oField.NumRows - 1
                                oQuestion = oField.Questions(iRow)
                                For iCol = 0 To oField.NumCols - 1
                                    sChoice = oQuestion.Answers(iCol).Choice
                                    iFill = iFillArr(iCol, iRow)
                                    ' Readings beyond ±30% are treated as outliers and replaced by
                                    ' the average. Readings between 20% and 30% out are clamped to
                                    ' the band edge. With an average of 100: 125 becomes 120, 140
                                    ' becomes 100, 75 becomes 80 and 60 becomes 100.
                                    If iFill > iMax Then
                                        If iFill > iAverageFill * 1.3 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMax
                                        End If
                                    ElseIf iFill < iMin Then
                                        If iFill < iAverageFill * 0.7 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMin
                                        End If
                                    End If
                                    If oTotals.ContainsKey(sChoice) Then
                                        oTotals(sChoice) = CInt(Val(oTotals(sChoice)) + iFill)
                                    Else
                                        oTotals(sChoice) = iFill
                                    End If
                                    If oCounts.ContainsKey(sChoice) Then
                                        oCounts(sChoice) = CInt(Val(oCounts(sChoice)) + 1)
                                    Else
                                        oCounts(sChoice) = 1
                                    End If
                                Next
                            Next
                        Case Template.rooFieldOrientation.Vertical
                            ' Vertical Mult or Rank fields swap the roles: one question per
                            ' column, with answers down the rows.
                            For iCol = 0 To oField.NumCols - 1
                                oQuestion = oField.Questions(iCol)
                                For iRow = 0 To oField.NumRows - 1
                                    sChoice = oQuestion.Answers(iRow).Choice
                                    iFill = iFillArr(iCol, iRow)
                                    If iFill > iMax Then
                                        If iFill > iAverageFill * 1.3 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMax
                                        End If
                                    ElseIf iFill < iMin Then
                                        If iFill < iAverageFill * 0.7 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMin
                                        End If
                                    End If
                                    If oTotals.ContainsKey(sChoice) Then
                                        oTotals(sChoice) = CInt(Val(oTotals(sChoice)) + iFill)
                                    Else
                                        oTotals(sChoice) = iFill
                                    End If
                                    If oCounts.ContainsKey(sChoice) Then
                                        oCounts(sChoice) = CInt(Val(oCounts(sChoice)) + 1)
                                    Else
                                        oCounts(sChoice) = 1
                                    End If
                                Next
                            Next
                    End Select
                Case Template.rooOMRFieldType.Grid
                    ' Grid fields have a single question whose answers are spread across the whole
                    ' field.
                    oQuestion = oField.Questions.First()
                    Select Case oField.Orientation
                        Case Template.rooFieldOrientation.Horizontal
                            ' In a horizontal grid, each column is one choice, and that choice's
                            ' fill is summed over every row.
                            For iCol = 0 To oField.NumCols - 1
                                sChoice = oQuestion.Answers(iCol).Choice
                                For iRow = 0 To oField.NumRows - 1
                                    iFill = iFillArr(iCol, iRow)
                                    If iFill > iMax Then
                                        If iFill > iAverageFill * 1.3 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMax
                                        End If
                                    ElseIf iFill < iMin Then
                                        If iFill < iAverageFill * 0.7 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMin
                                        End If
                                    End If
                                    If oTotals.ContainsKey(sChoice) Then
                                        oTotals(sChoice) += iFill
                                    Else
                                        oTotals(sChoice) = iFill
                                    End If
                                    If oCounts.ContainsKey(sChoice) Then
                                        oCounts(sChoice) += 1
                                    Else
                                        oCounts(sChoice) = 1
                                    End If
                                Next
                            Next
                        Case Template.rooFieldOrientation.Vertical
                            ' In a vertical grid, each row is one choice, summed across all of its
                            ' columns.
                            For iRow = 0 To oField.NumRows - 1
                                sChoice = oQuestion.Answers(iRow).Choice
                                For iCol = 0 To oField.NumCols - 1
                                    iFill = iFillArr(iCol, iRow)
                                    If iFill > iMax Then
                                        If iFill > iAverageFill * 1.3 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMax
                                        End If
                                    ElseIf iFill < iMin Then
                                        If iFill < iAverageFill * 0.7 Then
                                            iFill = iAverageFill
                                        Else
                                            iFill = iMin
                                        End If
                                    End If
                                    If oTotals.ContainsKey(sChoice) Then
                                        oTotals(sChoice) += iFill
                                    Else
                                        oTotals(sChoice) = iFill
                                    End If
                                    If oCounts.ContainsKey(sChoice) Then
                                        oCounts(sChoice) += 1
                                    Else
                                        oCounts(sChoice) = 1
                                    End If
                                Next
                            Next
                    End Select
                ' These types produce no fill statistics, and returning here also keeps any
                ' schema-fill attributes they already have.
                Case Template.rooOMRFieldType.Add, Template.rooOMRFieldType.List
                    Return
                Case Template.rooOMRFieldType.Boolean, Template.rooOMRFieldType.Binary
                    Return
            End Select
            ' Keys are copied to an array first, because removing entries while enumerating the
            ' live key collection would throw.
            sKeys = New String(oField.Attributes.Count - 1) {}
            oField.Attributes.Keys.CopyTo(sKeys, 0)
            For Each sKey As String In sKeys
                ' Drops every attribute whose first 11 characters match the table prefix exactly.
                ' The comparison is case-sensitive because ignoreCase is False.
                If sKey.Length >= SchemaFillKeyPrependLength AndAlso String.Compare(sKey.Substring(0, SchemaFillKeyPrependLength), DebugDetection.EmbeddedStringTable.ReadString(5038), False) = 0 Then
                    oField.Attributes.Remove(sKey)
                End If
            Next
            For Each oQuestion In oField.Questions
                sChoices = String.Empty
                sValues = String.Empty
                ' A question is skipped if an attribute keyed by the prefix plus oQuestion(False)
                ' already exists.
                If Not oField.Attributes.ContainsKey(DebugDetection.EmbeddedStringTable.ReadString(5038) & oQuestion(False)) Then
                    For Each sChoice In oQuestion.Answers.AsList(Answers.AnswerType.Choices)
                        If oTotals.ContainsKey(sChoice) Then
                            If oTotals.ContainsKey(sChoice) Then
                                sChoices &= sChoice
                                ' Each choice's value is its total divided by its count, rounded
                                ' by CInt. A total of 270 over 3 marks gives 90.
                                sValues = sValues & CStr(CInt(oTotals(sChoice) / oCounts(sChoice))) & DebugDetection.EmbeddedStringTable.ReadString(4979)
                            End If
                        End If
                    Next
                    If Len(sChoices) > 0 Then
                        ' The key is the prefix followed by every choice that has data, joined
                        ' together. Choices A, B and C would give the prefix plus "ABC".
                        sChoices = DebugDetection.EmbeddedStringTable.ReadString(5038) & sChoices
                        ' Removes the trailing commas left after the last value before storing.
                        oField.Attributes(sChoices) = sValues.TrimEnd(","c)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses zero for both extra arguments of the three-argument overload.
    ''' </summary>
    Friend Function AlignPage(ByVal oPage As Page) As Boolean
        Return AlignPage(oPage, 0, 0)
    End Function

#End Region

End Module
