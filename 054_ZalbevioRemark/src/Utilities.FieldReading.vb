' Reads one field section of a template definition into a typed field object and appends it to the
' last page of the template. ProcessFieldSection reads key/value pairs through ProcessSection and
' picks the field subclass from the numeric TYPE entry. A type-specific helper then applies that
' type's own keys, and ProcessFieldSection applies the common keys itself. After that it decodes
' the database credentials, moves CLIPCOLUMNS into an image field's fill value, validates the
' field and adds it. The three helpers shown throw on null arguments and rethrow any failure, so a
' malformed section ends the load with an exception rather than a False result.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Ionic.Zip

Partial Friend Module Utilities

#Region "Functions"

    ''' <summary>
    ''' Applies the barcode-only keys. Keys are trimmed and upper-cased before matching, and
    ''' unrecognised keys are skipped so the common pass can handle them. Val reads the leading
    ''' number and gives 0 for non-numeric text. Convert.ToInt16 rounds half to even, so "12.5"
    ''' becomes 12, and it throws OverflowException outside the Int16 range, for example "40000".
    ''' </summary>
    Private Function ProcessBarcodeFieldSection(ByVal oSection As Dictionary(Of String, String), ByVal oField As BarcodeField) As Boolean
        Try
            If oSection Is Nothing OrElse oField Is Nothing Then Throw New ArgumentNullException()
            For Each oKeypair As KeyValuePair(Of String, String) In oSection
                Select Case oKeypair.Key.Trim().ToUpper()
                    Case "DELIMITER"
                        oField.Delimiter = SetBarcodeDelimiter(oKeypair.Value.Trim())
                    Case "DISTANCE"
                        oField.Distance = Convert.ToInt16(Val(oKeypair.Value))
                    Case "LENGTH"
                        oField.Length = Convert.ToInt16(Val(oKeypair.Value))
                    Case "TYPE"
                        ' The TYPE entry that chose the field class is read here too, so for a
                        ' barcode the enum receives 3. The number is not checked against the
                        ' enum's defined members.
                        oField.Type = CType(Val(oKeypair.Value), Template.rooBarcodeFieldType)
                    Case "COLUMNS"
                        oField.NumCols = Convert.ToInt16(Val(oKeypair.Value))
                End Select
            Next oKeypair
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Applies the image-only keys. DEFAULTFILL and FILL set the same property, and so do LINKVALUE
    ''' and LINKFILL. If both keys of a pair are present, whichever is enumerated last wins.
    ''' </summary>
    Private Function ProcessImageFieldSection(ByVal oSection As Dictionary(Of String, String), ByVal oField As ImageField) As Boolean
        Try
            If oSection Is Nothing OrElse oField Is Nothing Then Throw New ArgumentNullException()
            For Each oKeypair As KeyValuePair(Of String, String) In oSection
                Select Case oKeypair.Key.Trim().ToUpper()
                    Case "AUTODETECT"
                        oField.AutoDetect = (Val(oKeypair.Value) <> 0)
                    Case "AUTOINCREMENT"
                        oField.AutoIncrement = (Val(oKeypair.Value) <> 0)
                    Case "DEFAULTFILL", "FILL"
                        ' Only leading whitespace is removed, so trailing spaces stay part of the
                        ' fill text.
                        oField.DefaultFill = oKeypair.Value.TrimStart()
                    Case "FILLVALUE"
                        ' An empty, zero, negative or non-numeric value leaves the current
                        ' FillValue as it is. "-3" and "abc" are ignored, while "7" sets 7.
                        If (oKeypair.Value.Length > 0) Then
                            If CInt(Val(oKeypair.Value)) > 0 Then
                                oField.FillValue = CInt(Val(oKeypair.Value))
                            End If
                        End If
                    Case "TYPE"
                        oField.Type = CType(Val(oKeypair.Value), Template.rooImageFieldType)
                    Case "CLIPCOMPRESSION"
                        oField.ClipCompression = CType(Val(oKeypair.Value), Template.rooImageClipCompression)
                    Case "CLIPFILE"
                        oField.ClipFile = oKeypair.Value.Trim()
                    Case "CLIPTYPE"
                        oField.ClipType = CType(Val(oKeypair.Value), Template.rooImageClipType)
                    Case "CLIPADDCOLUMN"
                        oField.ClipAddColumn = (Val(oKeypair.Value) <> 0)
                    Case "LINKVALUE", "LINKFILL"
                        oField.LinkValue = oKeypair.Value.TrimStart()
                    Case "LINKQUESTIONKEY"
                        oField.LinkQuestionKey = oKeypair.Value.Trim()
                End Select
            Next oKeypair
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' OCR fields take only TYPE here, looked up by its exact stored key rather than by the
    ''' trimmed, upper-cased match the other helpers use. All other keys are left to the common
    ''' pass.
    ''' </summary>
    Private Function ProcessOCRFieldSection(ByVal oSection As Dictionary(Of String, String), ByVal oField As OCRField) As Boolean
        Try
            If oSection Is Nothing OrElse oField Is Nothing Then Throw New ArgumentNullException()
            If oSection.ContainsKey("TYPE") Then oField.Type = CType(Val(oSection.Item("TYPE")), Template.rooOCRFieldType)
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one field from the next section in the stream. It returns False when ProcessSection
    ''' yields no section, and True once a section has been processed, even if the field is then not
    ''' added. bLinkStart and iLinkGroup reach only the OMR helper. The template must already have
    ''' at least one page, because Pages.Last() throws on an empty sequence.
    ''' </summary>
    Private Function ProcessFieldSection(ByVal oStream As StreamReader, ByVal oTemplate As Template, ByVal bLinkStart As Boolean, ByVal iLinkGroup As Integer, ByVal bForEdit As Boolean) As Boolean
        Try
            If oStream Is Nothing OrElse oTemplate Is Nothing Then Throw New ArgumentNullException()

            Dim oSection As New Dictionary(Of String, String)
            ' DBENCRYPT is only noted during the loop and applied afterwards, so the hex decoding
            ' does not depend on where that key falls relative to DBCONNECT, DBUID and DBPWD.
            Dim bDBEncrypt As Boolean = False

            If ProcessSection(oStream, oSection) Then
                Dim oField As Field

                If oSection.ContainsKey("TYPE") Then
                    ' The value goes through Val, so "2abc" selects an image field. Non-numeric
                    ' text becomes 0, which falls to Case Else.
                    Select Case CInt(Val(oSection.Item("TYPE")))
                        Case 1  'OMR
                            oField = New OMRField(oTemplate.Pages.Last().Fields)
                            ProcessOMRFieldSection(oSection, CType(oField, OMRField), bLinkStart, iLinkGroup)
                        Case 3  'Barcode
                            oField = New BarcodeField(oTemplate.Pages.Last().Fields)
                            ProcessBarcodeFieldSection(oSection, CType(oField, BarcodeField))
                        Case 2  'Image
                            oField = New ImageField(oTemplate.Pages.Last().Fields)
                            ProcessImageFieldSection(oSection, CType(oField, ImageField))
                        Case 4  'OCR
                            oField = New OCRField(oTemplate.Pages.Last().Fields)
                            ProcessOCRFieldSection(oSection, CType(oField, OCRField))
                        Case Else   'Invalid value
                            ' The message gets the page count, which is the number of the current
                            ' last page, and the field count plus one, which is the position this
                            ' field would have taken.
                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionFieldInvalid, oTemplate.Pages.Count(), oTemplate.Pages.Last().Fields.Count() + 1))
                    End Select
                Else    'No type specified
                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionFieldInvalid, oTemplate.Pages.Count(), oTemplate.Pages.Last().Fields.Count() + 1))
                End If 'Type

                'Process additional fields
                For Each oKeypair As KeyValuePair(Of String, String) In oSection
                    Select Case oKeypair.Key.Trim().ToUpper()
                        Case "ATTRIBUTES"
                            ' The attribute string is parsed into the field's dictionary, and
                            ' ConstructSchemaFillValueArrays runs on it before FILLVALUETEXT is
                            ' dropped, so FILLVALUETEXT is still present during that call.
                            StringToDictionary(oKeypair.Value.TrimStart(), oField.Attributes)
                            ConstructSchemaFillValueArrays(oField.Attributes)
                            If oField.Attributes.ContainsKey("FILLVALUETEXT") Then oField.Attributes.Remove("FILLVALUETEXT")
                        Case "BOTTOM", "CONTROLBOTTOM"
                            oField.Bottom = Convert.ToInt16(Val(oKeypair.Value))
                        Case "DATATYPE"
                            ' Accepts either the names TEXT and NUMERIC or a raw enum number.
                            Select Case oKeypair.Value.Trim.ToUpper()
                                Case "TEXT" : oField.DataType = Template.rooDataType.Text
                                Case "NUMERIC" : oField.DataType = Template.rooDataType.Numeric
                                Case Else
                                    oField.DataType = CType(Val(oKeypair.Value), Template.rooDataType)
                            End Select
                        Case "DBENCRYPT"
                            bDBEncrypt = (Val(oKeypair.Value) <> 0)
                        Case "DBCONNECT"
                            oField.DB.Connect = oKeypair.Value.TrimStart()
                        Case "DBTYPE"
                            oField.DB.Type = System.Convert.ToInt32(Val(oKeypair.Value))
                        Case "DBDB"
                            oField.DB.Name = oKeypair.Value.Trim()
                        Case "DBCATALOG"
                            oField.DB.Catalog = oKeypair.Value.Trim()
                        Case "DBINDICATORFIELD"
                            oField.DB.LookupField = oKeypair.Value.Trim()
                        Case "DBREPLACEFIELD"
                            oField.DB.ReplaceField = oKeypair.Value.Trim()
                        Case "DBRETURNFIELDS"
                            ' Splits on tabs and appends the parts. An empty value still adds one
                            ' empty name, and the list is cleared later if DBVerify is False.
                            oField.DB.ReturnFields.AddRange(oKeypair.Value.Trim().Split(CChar(vbTab)))
                        Case "DBTBL"
                            oField.DB.Table = oKeypair.Value.Trim()
                        Case "DBDSNBASED"
                            oField.DB.DSNBased = (Val(oKeypair.Value) <> 0)
                        Case "DBDIRECTORYBASED"
                            oField.DB.DirectoryBased = (Val(oKeypair.Value) <> 0)
                        Case "DBDSN"
                            oField.DB.DSNName = oKeypair.Value.Trim()
                        Case "DBUID"
                            oField.DB.User = oKeypair.Value.Trim()
                        Case "DBPWD"
                            oField.DB.Password = oKeypair.Value.Trim()
                        Case "NAME", "CONTROLNAME"
                            oField.FieldName = oKeypair.Value.Trim()
                        Case "OPTIONAL"
                            ' CInt(True) is -1 in Visual Basic, so "1" stores "-1" and "0" stores
                            ' "0". THINBARS uses the same conversion for WIDEBARS.
                            oField.Attributes("MUSTMATCH") = CStr(CInt(Val(oKeypair.Value) <> 0))
                        Case "NUMCOLS"
                            oField.Attributes("MAXLENGTH") = CStr(CInt(Val(oKeypair.Value)))
                        Case "PACKAGES"
                            oField.Attributes("SECTIONS") = oKeypair.Value.Trim()
                        Case "KEY"
                            oField.Key = oKeypair.Value.Trim()
                        Case "LEFT", "CONTROLLEFT"
                            oField.Left = Convert.ToInt16(Val(oKeypair.Value))
                        Case "ORIENTATION"
                            oField.Orientation = CType(Val(oKeypair.Value), Template.rooFieldOrientation)
                            ' Values above 2 are reduced by 2 once, so 3 becomes 1 and 4 becomes
                            ' 2. A value of 5 still ends up above 2.
                            If (CInt(oField.Orientation) > 2) Then oField.Orientation = CType(oField.Orientation - 2, Template.rooFieldOrientation)
                        Case "READ"
                            oField.Read = (Val(oKeypair.Value) <> 0)
                        Case "RIGHT", "CONTROLRIGHT"
                            oField.Right = Convert.ToInt16(Val(oKeypair.Value))
                        Case "TAG"
                            oField.Tag = oKeypair.Value.TrimStart()
                        Case "THINBARS"
                            oField.Attributes("WIDEBARS") = CStr(CInt(Val(oKeypair.Value) <> 0))
                        Case "THRESHOLD"
                            ' CShort also rounds half to even and throws when the value is outside
                            ' the Int16 range.
                            oField.Threshold = CShort(Val(oKeypair.Value))
                        Case "TOP", "CONTROLTOP"
                            oField.Top = CShort(Val(oKeypair.Value))
                    End Select
                Next oKeypair

                ' Each credential is decoded only when non-empty, since Len of Nothing is 0.
                ' Decrypt always runs first, and HexToUnicode is applied to its output only when
                ' DBENCRYPT was nonzero.
                If Len(oField.DB.Connect) > 0 Then
                    oField.DB.Connect = Decrypt(oField.DB.Connect)
                    If bDBEncrypt Then oField.DB.Connect = HexToUnicode(oField.DB.Connect)
                End If

                If Len(oField.DB.User) > 0 Then
                    oField.DB.User = Decrypt(oField.DB.User)
                    If bDBEncrypt Then oField.DB.User = HexToUnicode(oField.DB.User)
                End If

                If Len(oField.DB.Password) > 0 Then
                    oField.DB.Password = Decrypt(oField.DB.Password)
                    If bDBEncrypt Then oField.DB.Password = HexToUnicode(oField.DB.Password)
                End If

                oField.DB.Valid = (bForEdit = False)   'If for edit, then this is invalid until the connection is successfully established.

                'If this is an Image field and auto-detect is performed, set the fill value from the clip columns attribute,
                'then remove that dictionary attributes entry.
                If (TypeOf oField Is ImageField AndAlso CType(oField, ImageField).AutoDetect = True) Then
                    If oField.Attributes.ContainsKey("CLIPCOLUMNS") Then
                        CType(oField, ImageField).FillValue = CInt(Val(oField.Attributes.Item("CLIPCOLUMNS")))
                    End If
                End If
                ' CLIPCOLUMNS is removed for every field type, whether or not it was copied into
                ' FillValue above.
                If oField.Attributes.ContainsKey("CLIPCOLUMNS") Then oField.Attributes.Remove("CLIPCOLUMNS")

                'Verify this field -- check to make sure it has a field number or name, and for an OMR field, that both number of columns
                'and rows are indicated, and that the orientation is either vertical or horizontal
                If String.IsNullOrWhiteSpace(oField.FieldName) OrElse
                    (TypeOf oField Is OMRField AndAlso
                    (CType(oField, OMRField).NumCols <= 0 OrElse
                    CType(oField, OMRField).NumRows <= 0 OrElse
                    (oField.Orientation <> Template.rooFieldOrientation.Vertical AndAlso
                    oField.Orientation <> Template.rooFieldOrientation.Horizontal))) Then
                    ' Raised after all keys have been applied, so a field that fails validation is
                    ' never added to the page.
                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionFieldInvalid, oTemplate.Pages.Count(), oTemplate.Pages.Last().Fields.Count() + 1))
                End If

                'Verify database return fields are cleared if no DB check needed
                If oField.DBVerify = False Then
                    oField.DB.ReturnFields.Clear()
                End If

                'Only add the field if it is to be read, or if the template is loaded for editing.
                If oField.Read OrElse bForEdit Then oTemplate.Pages.Last().Fields.Add(oField)

                ' Reached whether or not the field was added, so True means only that a section
                ' was consumed.
                Return True
            Else
                Return False
            End If 'ProcessSection
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Module
