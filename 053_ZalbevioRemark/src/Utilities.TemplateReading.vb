' Reads the sections of a template text stream into a Template object and its pages and fields.
' The form, page and link functions each call ProcessSection to fill a key/value dictionary from
' the stream. They then match each key, trimmed and upper-cased, against known names and assign
' the parsed value; unknown keys are ignored. The OMR, barcode, image and ICR functions instead
' take a dictionary that has already been read and fill the given field. Numbers go through Val,
' so text without a leading number becomes zero, and enum casts store any integer without checking
' it.
Option Explicit On

Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices

Imports Open.Collections

Imports Zalbevio.Remark.Templates
Imports Zalbevio.Remark.ImageFormats

Partial Friend Module Utilities

#Region "Properties"

    ''' <summary>
    ''' Returns True only when ProcessSection succeeds and yields at least one entry. The page-size
    ''' adjustment at the end runs even when no section was read.
    ''' </summary>
    Private Function ProcessFormSection(stream As StreamReader, formTemplate As Template, forEdit As Boolean) As Boolean
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If formTemplate Is Nothing Then Throw New ArgumentNullException("template")

        Dim result As Boolean = False
        Dim section As New Dictionary(Of String, String)()
        If ProcessSection(stream, section) Then
            ' The reason is attached to the exception only if the INVALIDREASON entry is
            ' enumerated before VALID; if it comes later, the message carries only the resource
            ' text.
            Dim invalidReason As String = String.Empty
            For Each setting In section
                Select Case setting.Key.Trim.ToUpperInvariant
                    Case "ATTRIBUTES"
                        StringToDictionary(setting.Value.Trim, formTemplate.Attributes, vbTab, "|")

                    Case "COLUMNS"
                        ' Val reads only the leading number, so "3 cols" gives 3 and "abc" gives
                        ' 0. CInt then rounds to even, so "2.5" gives 2.
                        formTemplate.Columns = CInt(Val(setting.Value))

                    Case "COLUMNWIDTH"
                        formTemplate.ColumnWidth = InvariantStringToSingle(NumericStringToInvariantNumericString(setting.Value))

                    Case "DESCRIPTION"
                        ' TrimStart keeps trailing spaces, unlike the Trim used for most other
                        ' text values.
                        formTemplate.Description = setting.Value.TrimStart

                    Case "DUPLEX"
                        ' Any non-zero number, including a negative one, counts as True; "yes"
                        ' parses as 0 and gives False.
                        formTemplate.Duplex = Not (Val(setting.Value) = 0)

                    Case "HEADERCOUNT"
                        formTemplate.HeaderCount = CInt(Val(setting.Value))

                    Case "HEADERITEMCOUNT"
                        formTemplate.HeaderItemCount = CInt(Val(setting.Value))

                    Case "HEADERPAGECOUNT"
                        formTemplate.HeaderPageCount = CInt(Val(setting.Value))

                    Case "MANUFACTURER"
                        formTemplate.Manufacturer = setting.Value.Trim

                    Case "ORIENTATION"
                        ' The cast does not check the enum range, so an unknown number such as 9
                        ' is stored as is.
                        formTemplate.Orientation = CType(CInt(Val(setting.Value)), Template.FormOrientation)

                    Case "PAGEHEIGHT"
                        formTemplate.PageHeight = InvariantStringToDouble(NumericStringToInvariantNumericString(setting.Value))

                    Case "PAGEWIDTH"
                        formTemplate.PageWidth = InvariantStringToDouble(NumericStringToInvariantNumericString(setting.Value))

                    Case "RDDNAME"
                        formTemplate.KeyName = setting.Value.Trim

                    Case "READTYPE"
                        formTemplate.Type = CType(CInt(Val(setting.Value)), Template.ReadType)

                    Case "ROWBOTTOMMARGIN"
                        formTemplate.RowBottomMargin = InvariantStringToSingle(NumericStringToInvariantNumericString(setting.Value))

                    Case "ROWTOPMARGIN"
                        formTemplate.RowTopMargin = InvariantStringToSingle(NumericStringToInvariantNumericString(setting.Value))

                    Case "SELFSCORE"
                        formTemplate.HardwareScore = Not (Val(setting.Value) = 0)

                    Case "TAG"
                        formTemplate.Tag = setting.Value.TrimStart

                    Case "VERSION"
                        formTemplate.Version = setting.Value.Trim

		Case "INVALIDREASON"
			invalidReason = setting.Value.Trim

		Case "VALID"
			' With forEdit False, a zero VALID value stops loading with an
			' InvalidOperationException. Its message is the resource text, two line breaks, then
			' the reason. With forEdit True only the flag is recorded.
			formTemplate.Valid = Not (Val(setting.Value) = 0)
			Dim reason As String = My.Resources.ExceptionFormInvalid
			If Not String.IsNullOrWhiteSpace(invalidReason) Then
				reason = reason & vbCrLf & vbCrLf & invalidReason
			End If
			If Not forEdit AndAlso Not formTemplate.Valid Then
				Throw New InvalidOperationException(reason)
			End If

	End Select
Next
            ' A section that was read but held no entries gives False.
            result = section.Any
        End If

        ' Both sizes are formatted with the invariant culture and joined with "x" into one key.
        ' For example, a width of 8.28 and a height of 11.72 give "8.28x11.72", which is replaced
        ' by 8.268 by 11.693. Only exact string matches are changed; a width of 8.27 is left
        ' untouched.
        Select Case formTemplate.PageWidth.ToString(System.Globalization.CultureInfo.InvariantCulture) & "x" & formTemplate.PageHeight.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Case "8.28x11.72"
                formTemplate.PageWidth = 8.268
                formTemplate.PageHeight = 11.693

            Case "5.76x8.28"
                formTemplate.PageWidth = 5.827
                formTemplate.PageHeight = 8.268

            Case "4.13x5.83"
                formTemplate.PageWidth = 4.134
                formTemplate.PageHeight = 5.827

            Case "6.96x9.88"
                formTemplate.PageWidth = 7.165
                formTemplate.PageHeight = 10.118

        End Select
        Return result
    End Function
    ''' <summary>
    ''' Builds one Page from the section and appends it to formTemplate.Pages. It returns True
    ''' whenever ProcessSection succeeds, even for an empty section, unlike ProcessFormSection.
    ''' </summary>
    Private Function ProcessPageSection(stream As StreamReader, formTemplate As Template) As Boolean
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If formTemplate Is Nothing Then Throw New ArgumentNullException("template")

        Dim section As New Dictionary(Of String, String)()
        If ProcessSection(stream, section) Then
            Dim newPage As New Page()
            For Each setting In section
                Select Case setting.Key.Trim.ToUpperInvariant
                    Case "ATTRIBUTES"
                        StringToDictionary(setting.Value.Trim, newPage.Attributes, vbTab, "|")

                    Case "COLUMNWIDTH"
                        newPage.ColumnWidth = InvariantStringToSingle(NumericStringToInvariantNumericString(setting.Value))

                    Case "DROPOUTCOLOR"
                        newPage.DropOutColor = CType(CInt(Val(setting.Value)), Template.DropOutColor)

                    Case "DROPOUTTHRESHOLD"
                        newPage.DropOutThreshold = CInt(Val(setting.Value))

                    Case "IMAGEWIDTH"
                        newPage.ImageWidth = CInt(Val(setting.Value))

                    Case "IMAGEHEIGHT"
                        newPage.ImageHeight = CInt(Val(setting.Value))

                    Case "KEY"
                        newPage.Key = setting.Value.Trim

                    Case "FILLEDPIXELS"
                        newPage.FilledPixels = CInt(Val(setting.Value))

                    Case "TAG"
                        newPage.Tag = setting.Value.TrimStart

                    Case "TIMINGMARKS"
                        ' Marks are appended rather than assigned, so each entry whose key
                        ' normalises to TIMINGMARKS adds one mark.
                        newPage.TimingMarks.Add(setting.Value.Trim)

                    Case "WEIGHTEDROTATE"
                        newPage.WeightedRotate = CInt(Val(setting.Value))

                    Case "XDPI"
                        newPage.XDPI = CInt(Val(setting.Value))

                    Case "YDPI"
                        newPage.YDPI = CInt(Val(setting.Value))

                End Select
            Next
            ' The page is added only after every setting has been applied to it.
            formTemplate.Pages.Add(newPage, Nothing, Nothing)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' linkFieldCount is changed only when a LINKEDFIELDS or JOINEDFIELDS key is present. Otherwise
    ''' the result is judged on the value the caller passed in. A count of 2 or more returns True,
    ''' while 1 or 0 returns False.
    ''' </summary>
    Private Function ProcessLinkSection(stream As StreamReader, ByVal formTemplate As Template, ByRef linkFieldCount As Integer) As Boolean
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If formTemplate Is Nothing Then Throw New ArgumentNullException("template")

        Dim section As New Dictionary(Of String, String)()
        If ProcessSection(stream, section) Then
            For Each setting In section
                Select Case setting.Key.Trim.ToUpperInvariant

                    Case "LINKEDFIELDS", "JOINEDFIELDS"
                        ' The two key names share this case; if both appear, the one enumerated
                        ' later wins.
                        linkFieldCount = CInt(Val(setting.Value))

                End Select
            Next
            Return linkFieldCount > 1
        End If
        Return False
    End Function
    ''' <summary>
    ''' Fills an OMR field from an already-read dictionary and always returns True; the link values
    ''' come from the caller, not from the section.
    ''' </summary>
    Private Function ProcessOMRFieldSection(section As Dictionary(Of String, String), field As OMRField, linkStart As Boolean, linkGroup As Integer) As Boolean
        If section Is Nothing Then Throw New ArgumentNullException("section")
        If field Is Nothing Then Throw New ArgumentNullException("field")

        For Each setting In section
            Select Case setting.Key.Trim.ToUpperInvariant
                Case "COLGAP"
                    ' CShort throws OverflowException for values outside -32768 to 32767, for
                    ' example "40000".
                    field.ColGap = CShort(Val(setting.Value))

                Case "EXTRA"
                    ' Empty EXTRA values are skipped, and non-empty ones are added to field.Extra
                    ' rather than replacing it.
                    If Not setting.Value.Length > 0 Then Continue For
                    field.Extra.AddDelimitedString(setting.Value)

                Case "FIELDTYPE"
                    field.Type = CType(CInt(Val(setting.Value)), Template.OMRFieldType)

                Case "NUMCOLS"
                    field.NumCols = CShort(Val(setting.Value))

                Case "NUMROWS"
                    field.NumRows = CShort(Val(setting.Value))

                Case "ROWGAP"
                    field.RowGap = CShort(Val(setting.Value))

                Case "STARTCOL"
                    field.StartCol = CShort(Val(setting.Value))

                Case "STARTROW"
                    field.StartRow = CShort(Val(setting.Value))

            End Select
        Next
        ' The link settings are applied after the loop, whatever the section contained.
        field.LinkStart = linkStart
        field.LinkGroup = linkGroup
        Return True
    End Function
    ''' <summary>
    ''' Fills a barcode field from an already-read dictionary and always returns True. Keys that are
    ''' not listed are ignored.
    ''' </summary>
    Private Function ProcessBarcodeFieldSection(section As Dictionary(Of String, String), field As BarcodeField) As Boolean
        If section Is Nothing Then Throw New ArgumentNullException("section")
        If field Is Nothing Then Throw New ArgumentNullException("field")

        For Each setting In section
            Select Case setting.Key.Trim.ToUpperInvariant
                Case "BARCODEDELIMITER"
                    field.Delimiter = SetBarcodeDelimiter(setting.Value)

                Case "BARCODEDISTANCE"
                    ' The distance, length and column count all pass through CShort, so a value
                    ' above 32767 raises OverflowException.
                    field.Distance = CShort(Val(setting.Value))

                Case "BARCODELENGTH"
                    field.Length = CShort(Val(setting.Value))

                Case "FIELDTYPE"
                    field.Type = CType(CInt(Val(setting.Value)), Template.BarcodeFieldType)

                Case "NUMCOLS"
                    field.NumCols = CShort(Val(setting.Value))

            End Select
        Next
        Return True
    End Function
    ''' <summary>
    ''' Fills an image field from an already-read dictionary and always returns True.
    ''' </summary>
    Private Function ProcessImageFieldSection(section As Dictionary(Of String, String), field As ImageField) As Boolean
        If section Is Nothing Then Throw New ArgumentNullException("section")
        If field Is Nothing Then Throw New ArgumentNullException("field")

        For Each setting In section
            Select Case setting.Key.Trim.ToUpperInvariant
                Case "AUTODETECT"
                    field.AutoDetect = Not (Val(setting.Value) = 0)

                Case "AUTOINCREMENT"
                    field.AutoIncrement = Not (Val(setting.Value) = 0)

                Case "AUTOINCREMENTSPANSTEMPLATES"
                    field.AutoIncrementSpansTemplates = Not (Val(setting.Value) = 0)

                ' DEFAULTFILL and FILL set the same property; if both are present, the one
                ' enumerated later wins.
                Case "DEFAULTFILL", "FILL"
                    field.DefaultFill = setting.Value.TrimStart

                Case "EXTRA"
                    If Not setting.Value.Length > 0 Then Continue For
                    Dim value As Integer = CInt(Val(setting.Value))
                    ' FillValue changes only for a positive number: "5" sets 5, while "0", "-3" or
                    ' "abc" leave the existing value.
                    If Not value > 0 Then Continue For
                    field.FillValue = value

                Case "FIELDTYPE"
                    field.Type = CType(CInt(Val(setting.Value)), Template.ImageFieldType)

                Case "IMAGEFILLPROMPT"
                    field.FillPrompt = Not (Val(setting.Value) = 0)

                Case "IMAGECLIPCOMPRESSION"
                    field.ClipCompression = CType(CInt(Val(setting.Value)), Template.ImageClipCompression)

                Case "IMAGECLIPFILE"
                    field.ClipFile = setting.Value.Trim

                Case "IMAGECLIPTYPE"
                    field.ClipType = CType(CInt(Val(setting.Value)), Template.ImageClipType)

                Case "IMAGECLIPADDCOLUMN"
                    field.ClipAddColumn = Not (Val(setting.Value) = 0)
            End Select
        Next
        Return True
    End Function
    ''' <summary>
    ''' Sets only the ICR field type and always returns True.
    ''' </summary>
    Private Function ProcessICRFieldSection(section As Dictionary(Of String, String), field As ICRField) As Boolean
        If section Is Nothing Then Throw New ArgumentNullException("section")
        If field Is Nothing Then Throw New ArgumentNullException("field")

        ' Unlike the loops above, the key is looked up directly with the dictionary's own
        ' comparer, so no trimming or upper-casing is applied to stored keys here.
        If section.ContainsKey("FIELDTYPE") Then
            field.Type = CType(CInt(Val(section("FIELDTYPE"))), Template.ICRFieldType)
        End If
        Return True
    End Function

#End Region

End Module
