' Parses one field section of a template stream into a typed field object and appends it to the
' last page of the template. ProcessFieldSection reads the key/value pairs through ProcessSection
' and picks the field class from RECOGTYPE. A type-specific helper handles its own keys, then a
' shared loop applies the common keys. Afterwards the method derives an OCR pattern, decodes
' database credentials, validates, and adds the field only when it is read or being edited. The
' constants name attribute keys that this parsing writes into, reads from or strips out of field
' attributes.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Image
Imports Zalbevio.Remark.Template
Imports Zalbevio.Remark.Security
Imports Open.Collections

Partial Friend Module Utilities
#Region "Constants"
#Region "XML"
    ''' <summary>
    ''' Read only for auto-detect image fields, then removed from every parsed field's attributes.
    ''' </summary>
    Friend Const ImageFillValueAttribute As String = "ImageFillValue"
    Friend Const IDAddAttribute As String = "IDAdd"
    Friend Const IDTypeAttribute As String = "IDType"
    Friend Const IDValueAttribute As String = "IDValue"
    Friend Const TestVersionIDAttribute As String = "TestVersionID"
    ''' <summary>
    ''' Stripped from any attributes loaded through the ATTRIBUTES key.
    ''' </summary>
    Friend Const FieldRegistered As String = "FieldRegistered"
    ''' <summary>
    ''' Holds a legacy OCR format, used only when an OCR field has no PATTERN.
    ''' </summary>
    Friend Const OcrFormatTemplate As String = "OCRTemplate"
#End Region

#End Region

#Region "Methods"
#Region "Friend"
#Region "Template"

    ''' <summary>
    ''' Processes a section of the Template file that contains the field definitions for the OCR recignition type
    ''' as specified in the file contents
    ''' </summary>
    ''' <param name="section">section with name OCROPT</param>
    ''' <param name="field">field to process</param>
    ''' <returns>Returns true if successful otherwise false</returns>
    Private Function ProcessOCRFieldSection(ByVal section As Dictionary(Of String, String), ByVal field As OCRField) As Boolean
        If section Is Nothing Then Throw New ArgumentNullException("section")
        If field Is Nothing Then Throw New ArgumentNullException("field")

        ' Val reads the leading number, so non-numeric text yields 0, and the enum value is not
        ' range-checked; the function returns True in every case that does not throw.
        If section.ContainsKey("FIELDTYPE") Then field.Type = CType(Val(section("FIELDTYPE")), OCRFieldType)

        Return True
    End Function

    ''' <summary>
    ''' Returns False only when ProcessSection fails. Every rejection of the section's content
    ''' throws the same InvalidDataException instead, and wasFieldAdded reports whether the field
    ''' was appended.
    ''' </summary>
    Private Function ProcessFieldSection(ByVal stream As StreamReader, ByVal template As Template, ByVal linkStart As Boolean, _
                                         ByVal linkGroup As Integer, ByVal forEdit As Boolean, ByRef wasFieldAdded As Boolean) As Boolean
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If template Is Nothing Then Throw New ArgumentNullException("template")

        Dim section = New Dictionary(Of String, String)()

        If ProcessSection(stream, section) = False Then Return False

        Dim field As Field

        ' Built once before any checks so every failure reports the same position: the page count
        ' and the next field index. For example, a section that would be the third field on page 2
        ' reports 2 and 3. Pages.Last throws if the template has no pages.
        Dim ex As InvalidDataException = New InvalidDataException(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionFieldInvalid, template.Pages.Count, template.Pages.Last.Fields.Count + 1))

        If section.ContainsKey("RECOGTYPE") = False Then Throw ex

        Dim type = RecognitionType.None

        ' Enum.TryParse accepts enum names or numeric strings; a number that parses but matches
        ' none of the handled cases still reaches Case Else and throws.
        If [Enum].TryParse(section("RECOGTYPE"), type) = False Then Throw ex

        ' The type-specific helper runs before the common loop, so any property both of them set
        ' ends up with the loop's value.
        Select Case type
            Case RecognitionType.OMR
                field = New OMRField()
                ProcessOMRFieldSection(section, CType(field, OMRField), linkStart, linkGroup)

            Case RecognitionType.Barcode
                field = New BarcodeField()
                ProcessBarcodeFieldSection(section, CType(field, BarcodeField))

            Case RecognitionType.Image
                field = New ImageField()
                ProcessImageFieldSection(section, CType(field, ImageField))

            Case RecognitionType.OCR
                field = New OCRField()
                ProcessOCRFieldSection(section, CType(field, OCRField))

            Case RecognitionType.ICR
                field = New ICRField()
                ProcessICRFieldSection(section, CType(field, ICRField))

            Case Else
                Throw ex
        End Select

        Dim dbUnicode = False

        ' Keys are trimmed and upper-cased, so matching ignores case and unknown keys are skipped.
        ' Aliases such as BOTTOM and UPPERY set the same property, so the one enumerated later
        ' wins.
        For Each pair As KeyValuePair(Of String, String) In section
            Select Case pair.Key.Trim().ToUpperInvariant()
                Case "ATTRIBUTES"
                    StringToDictionary(pair.Value.TrimStart(), field.Attributes, vbTab, "|")

                    If field.Attributes.ContainsKey(FieldRegistered) = True Then field.Attributes.Remove(FieldRegistered)


                Case "BOTTOM", "UPPERY"
                    ' Val takes the leading numeric part and CShort rounds it, so "12.7" becomes
                    ' 13 and text becomes 0; values beyond the Short range throw.
                    field.Bottom = CShort(Val(pair.Value))

                Case "DATATYPE"
                    Select Case pair.Value.Trim().ToUpperInvariant()
                        Case "TEXT"
                            field.DataType = DataType.Text
                        Case "NUMERIC"
                            field.DataType = DataType.Numeric
                        Case Else
                            ' Any other text is treated as a numeric code for the data type.
                            field.DataType = CType(Val(pair.Value), DataType)
                    End Select

                Case "DBUNICODE"
                    ' Only recorded here because the DB keys may appear before or after it; the
                    ' conversion it controls happens after the loop.
                    dbUnicode = (Val(pair.Value) <> 0)

                Case "DBCONNECT"
                    field.DB.Connect = pair.Value.TrimStart()

                Case "DBTYPE"
                    field.DB.Type = CInt(Val(pair.Value))

                Case "DBNAME"
                    field.DB.Name = pair.Value.Trim()

                Case "DBCATALOG"
                    field.DB.Catalog = pair.Value.Trim()

                Case "DBFIELD"
                    field.DB.LookupField = pair.Value.Trim()

                Case "DBREPLACE"
                    field.DB.ReplaceField = pair.Value.Trim()

                Case "DBRETURN"
                    If pair.Value.Trim.Length > 0 Then
                        ' Tab-separated names are appended, and the list is cleared again later if
                        ' DBVerify is off.
                        field.DB.ReturnFields.AddRange(pair.Value.Trim().Split(CChar(vbTab)))
                    End If

                Case "DBTABLE"
                    field.DB.Table = pair.Value.Trim()

                Case "DBDSNBASED"
                    field.DB.DSNBased = (Val(pair.Value) <> 0)

                Case "DBDIRECTORYBASED"
                    field.DB.DirectoryBased = (Val(pair.Value) <> 0)

                Case "DBDSNNAME"
                    field.DB.DSNName = pair.Value.Trim()

                Case "DBUSER"
                    field.DB.User = pair.Value.Trim()

                Case "DBPASSWORD"
                    field.DB.Password = pair.Value.Trim()

                Case "FIELDNAME", "NAME"
                    field.FieldName = pair.Value.Trim()

                Case "IDADD"
                    ' Nonzero becomes True, and CInt(True) is -1 in Visual Basic, so the attribute
                    ' stores "-1" or "0".
                    field.Attributes(IDAddAttribute) = CStr(CInt(CBool(Val(pair.Value))))

                Case "IDTYPE"
                    ' CInt rounds to even, so "2.5" is stored as "2".
                    field.Attributes(IDTypeAttribute) = CStr(CInt(Val(pair.Value)))

                Case "IDVALUE"
                    field.Attributes(IDValueAttribute) = pair.Value.Trim()

                Case "KEY"
                    field.Key = pair.Value.Trim()

                Case "LEFT", "LOWERX"
                    field.Left = CShort(Val(pair.Value))

                Case "IMAGELINKVALUE", "LINKVALUE"
                    field.TriggerValue = pair.Value.TrimStart

                Case "LINKQUESTIONKEY"
                    field.TriggerKey = pair.Value.Trim()

                Case "ORIENT"
                    field.Orientation = CType(Val(pair.Value), FieldOrientation)

                    ' Only one subtraction is applied, so 3 becomes 1 and 4 becomes 2.
                    If CInt(field.Orientation) > 2 Then field.Orientation = CType(CInt(field.Orientation) - 2, FieldOrientation)

                Case "PATTERN"
                    ' Unlike most values, the pattern is kept untrimmed.
                    field.Pattern = pair.Value

                Case "READ"
                    field.Read = (Val(pair.Value) <> 0)

                Case "RIGHT", "UPPERX"
                    field.Right = CShort(Val(pair.Value))

                Case "TAG"
                    field.Tag = pair.Value.TrimStart()

                Case "TESTVERSIONID"
                    field.Attributes(TestVersionIDAttribute) = CStr(CInt(CBool(Val(pair.Value))))

                Case "THRESHOLD"
                    field.Threshold = CShort(Val(pair.Value))

                Case "TOP", "LOWERY"
                    field.Top = CShort(Val(pair.Value))
            End Select
        Next

        ' When the attribute is absent, ExtractLegacyOcrFormatFromField returns an empty string,
        ' and that is what gets converted.
        If type = RecognitionType.OCR AndAlso String.IsNullOrWhiteSpace(field.Pattern) Then
            Dim format = ExtractLegacyOcrFormatFromField(field)
            field.Pattern = InputMask.ConvertLegacyOcrFormat(format)
        End If

        ' Only non-blank values are passed to Decrypt. The hex-to-Unicode step must follow
        ' decryption, because it works on the decrypted text.
        If String.IsNullOrWhiteSpace(field.DB.Connect) = False Then
            field.DB.Connect = Decrypt(field.DB.Connect)
            If dbUnicode Then field.DB.Connect = TDes.HexToUnicode(field.DB.Connect)
        End If

        If String.IsNullOrWhiteSpace(field.DB.User) = False Then
            field.DB.User = Decrypt(field.DB.User)
            If dbUnicode Then field.DB.User = TDes.HexToUnicode(field.DB.User)
        End If

        If String.IsNullOrWhiteSpace(field.DB.Password) = False Then
            field.DB.Password = Decrypt(field.DB.Password)
            If dbUnicode Then field.DB.Password = TDes.HexToUnicode(field.DB.Password)
        End If

        ' Set unconditionally once the credential fields have been processed.
        field.DB.Valid = True

        ' AndAlso keeps the ImageField cast from running for other field types; the fill value
        ' comes only from the loaded attributes.
        If field.RecognitionType = RecognitionType.Image AndAlso CType(field, ImageField).AutoDetect Then
            If field.Attributes.ContainsKey(ImageFillValueAttribute) Then
                CType(field, ImageField).FillValue = CInt(Val(field.Attributes(ImageFillValueAttribute)))
            End If
        End If

        ' Removed for every field type, so the attribute never stays in the stored attribute set.
        If field.Attributes.ContainsKey(ImageFillValueAttribute) Then field.Attributes.Remove(ImageFillValueAttribute)


        ' A blank name rejects any field. OMR fields also need positive column and row counts and
        ' a vertical or horizontal orientation.
        If (String.IsNullOrWhiteSpace(field.FieldName) OrElse (field.RecognitionType = RecognitionType.OMR AndAlso _
                  (CType(field, OMRField).NumCols <= 0 OrElse CType(field, OMRField).NumRows <= 0 OrElse _
                   (field.Orientation <> FieldOrientation.Vertical AndAlso _
                   field.Orientation <> FieldOrientation.Horizontal)))) Then
            Throw ex
        End If

        ' Lookup return fields are kept only when DBVerify is set.
        If field.DBVerify = False Then field.DB.ReturnFields.Clear()

        ' A field that is neither read nor being edited is still parsed and validated, then
        ' dropped, and the function still returns True.
        If field.Read OrElse forEdit Then
            template.Pages.Last.Fields.Add(field, Nothing, Nothing)
            wasFieldAdded = True
        Else
            wasFieldAdded = False
        End If

        Return True
    End Function

    Private Function ExtractLegacyOcrFormatFromField(ByVal field As Field) As String
        ' Each missing piece (null field, null or empty attributes, absent key) yields an empty
        ' string instead of throwing.
        If field Is Nothing Then Return String.Empty

        Dim attributes = field.Attributes

        If attributes Is Nothing OrElse attributes.Any() = False Then Return String.Empty

        If attributes.ContainsKey(OcrFormatTemplate) = False Then Return String.Empty


        Return CStr(attributes(OcrFormatTemplate))
    End Function

#End Region
#End Region
#End Region
End Module
