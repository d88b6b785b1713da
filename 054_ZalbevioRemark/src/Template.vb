' Holds one form-reading template: a tree of pages, fields and questions, plus page layout,
' versions and flags, and the code tables those parts use. An instance must be authenticated
' before nearly any operation, either through the two-argument constructor or through
' Authenticate. Read, Save, Append and the shared Merge and SaveBatch methods hand the object to
' shared routines that fill it or write it out. The count, index and name methods walk Pages, then
' Fields, then Questions, and count a linked OMR group only once, through its start field. Each
' page's image file belongs to its template: Clear and Dispose delete these files, and Copy gives
' the copy its own files.
Imports System.IO
Imports Zalbevio
Imports Zalbevio.Cortex
Imports Zalbevio.Remark.Utilities
Imports Zalbevio.Security


''' <summary>
''' Marked serializable, so the runtime serializers include every instance field in their output,
''' including the page collection and whatever values are stored in Attributes.
''' </summary>
<Serializable()> _
  Public Class Template : Implements IDisposable


#Region " enums "

    ''' <summary>
    ''' Current and Compatible share the value 8, so converting 8 back to a name yields only one of
    ''' them; Clear stores CStr(Current), the text "8", in both Version and CompatibleVersion.
    ''' </summary>
    Public Enum rooTemplateVersion As Integer
        None = 0
        Current = 8
        Compatible = 8
    End Enum
    ''' <summary>
    ''' Clear sets Office as the default; the ID checks in IDFieldsValid pair duplex pages into
    ''' front and back sides only when ReadType is not Office.
    ''' </summary>
    Public Enum rooTemplateReadType As Integer
        None = 0
        Office = 1
        Classic = 2
    End Enum
    ''' <summary>
    ''' None is the field initializer's value; Clear replaces it with Portrait.
    ''' </summary>
    Public Enum rooFormOrientation As Integer
        None = -1
        Portrait = 0
        Landscape = 1
    End Enum

    Public Enum rooDataType As Integer
        None = -1
        Numeric = 1
        Text = 2
        AlphaNumeric = 3
    End Enum


    ''' <summary>
    ''' Values are bit flags: Red, Green and Blue are 1, 2 and 4, and All is their sum, 7; a
    ''' combination such as Red Or Blue gives 5.
    ''' </summary>
    Public Enum rooTemplateDropOutColor As Integer
        None = 0
        Red = 1
        Green = 2
        Blue = 4
        All = 7
    End Enum

    Public Enum rooRecogType As Integer
        None = 0
        OMR = 1
        Image = 2
        Barcode = 3
        OCR = 4
    End Enum

    '/ ng-12630 New removal blanks filter types
    ''' <summary>
    ''' Blanks Flag
    ''' </summary>
    Public Enum rooBlanksFlag As Integer
        ''' <summary>
        ''' Add as blank
        ''' </summary>
        All = 0
        ''' <summary>
        ''' Ignore leading and trailing 
        ''' </summary>
        IgnoreLeadingTrailing = 1
        ''' <summary>
        ''' Ignore all 
        ''' </summary>
        IgnoreAll = 2
        ''' <summary>
        ''' Ignore leading blanks only 
        ''' </summary>
        IgnoreLeading = 3
        ''' <summary>
        ''' Ignore trailing blanks only
        ''' </summary>
        IgnoreTrailing = 4
    End Enum


    ''' <summary>
    ''' GetItemNames keeps only questions whose IDType is None unless IDAdd is set, and
    ''' IDFieldsValid handles only Form, Page and Respondent, returning False for Any, None and
    ''' ReadHeadCheck.
    ''' </summary>
    Public Enum rooIDType As Integer
        Any = -1
        None = 0
        Form = 1
        Page = 2
        Respondent = 3
        ReadHeadCheck = 4
    End Enum

    Public Enum rooOMRFieldType As Integer
        None = 0
        Mult = 1
        Grid = 2
        Add = 3
        [Boolean] = 4
        Binary = 5
        List = 6
        Rank = 7
    End Enum

    ''' <summary>
    ''' Image Field Type
    ''' </summary>
    Public Enum rooImageFieldType As Integer
        ''' <summary>
        ''' None
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Clip
        ''' </summary>
        Clip = 1
        ''' <summary>
        ''' ClipData
        ''' </summary>
        ClipData = 2
        ''' <summary>
        ''' DataEntry
        ''' </summary>
        DataEntry = 3
    End Enum

    ''' <summary>
    ''' Barcode2 Field Type
    ''' </summary>
    Public Enum rooBarcodeFieldType As Integer
        ''' <summary>
        ''' None
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Auto
        ''' </summary>
        Auto = 1
        ''' <summary>
        ''' Code39
        ''' </summary>
        Code39 = 2
        ''' <summary>
        ''' CodaBar
        ''' </summary>
        CodaBar = 3
        ''' <summary>
        ''' 2of5Interleaved
        ''' </summary>
        Interleaved2of5 = 4
        ''' <summary>
        ''' Code11
        ''' </summary>
        Code11 = 5
        ''' <summary>
        ''' Code93
        ''' </summary>
        Code93 = 6
        ''' <summary>
        ''' Code128
        ''' </summary>
        Code128 = 7
        ''' <summary>
        ''' EAN13
        ''' </summary>
        EAN13 = 8
        ''' <summary>
        ''' EANS
        ''' </summary>
        EAN8 = 9
        ''' <summary>
        ''' UPCA
        ''' </summary>
        UPCA = 10
        ''' <summary>
        ''' UPCE
        ''' </summary>
        UPCE = 11
        ''' <summary>
        ''' PDF417
        ''' </summary>
        PDF417 = 12
        ''' <summary>
        ''' 2of5Industrial
        ''' </summary>
        Industrial2of5 = 13
        ''' <summary>
        ''' 2of5Datalogic
        ''' </summary>
        Datalogic2of5 = 14
        ''' <summary>
        ''' 2of5Matrix
        ''' </summary>
        Matrix2of5 = 15
        ''' <summary>
        ''' 2of5Airline
        ''' </summary>
        Airline2of5 = 16
        ''' <summary>
        ''' UCC128
        ''' </summary>
        Ucc128 = 17
        ''' <summary>
        ''' Patch66
        ''' </summary>
        Patch = 18
        ''' <summary>
        ''' Code32
        ''' </summary>
        Code32 = 19
        ''' <summary>
        ''' PostNet
        ''' </summary>
        Postnet = 20
        ''' <summary>
        ''' Data Matrix
        ''' </summary>
        DataMatrix = 21
        ''' <summary>
        ''' QR Code
        ''' </summary>
        QRCode = 22
        ''' <summary>
        ''' Code39 Full ascii (Extended)
        ''' </summary>
        Code39Extended = 23
    End Enum

    ''' <summary>
    ''' Group3 and Group32D both have the value 1, so a stored 1 cannot tell them apart.
    ''' </summary>
    Public Enum rooImageClipCompression As Integer
        Unknown = -1
        Uncompressed = 0
        Group3 = 1
        Group32D = 1
        Group4 = 3
        LZW = 4
    End Enum

    Public Enum rooImageClipType As Integer
        Unknown = -1
        PCXDCX = 0
        TIF = 1
        PDF = 2
        JPG = 3
    End Enum

    Public Enum rooOCRFieldType As Integer
        None = 0
        Simple = 1
        MODI = 2
        Tesseract = 3
    End Enum

    ''' <summary>
    ''' SelectBest and NoDiscriminate use negative values, keeping them apart from the plain true or
    ''' false meaning of 1 and 0.
    ''' </summary>
    Public Enum rooOMRMults As Integer
        NotAllowed = 0
        AllowAll = 1
        SelectBest = -1
        NoDiscriminate = -2
    End Enum

    Public Enum rooFieldOrientation As Integer
        None = -1
        Horizontal = 1
        Vertical = 2
    End Enum

    ''' <summary>
    '''  Defaults to sensitivity (87.5%) and Coverage(12.5%)
    ''' </summary>
    Public Enum rooFieldThresholdDefault As Short
        ''' <summary>
        ''' Default to 'sensitivity' threshold of 87.5% and 'coverage' threshold of 12.5%
        ''' </summary>
        OMR = 3
        ''' <summary>
        ''' Default to 'sensitivity' threshold of 87.5% and 'coverage' threshold of 12.5%
        ''' </summary>
        Image = 3
        ''' <summary>
        ''' Default to 70% Success
        ''' </summary>
        OCR = 70
    End Enum

#End Region

#Region " constructor(s) "

    ''' <summary>
    ''' Clear returns at once while _Authenticated is still False, as it always is here, so a
    ''' template built this way keeps its field-initializer values (Orientation None, PageHeight 0,
    ''' empty versions) until it is authenticated and cleared again.
    ''' </summary>
    Sub New()

        Try
            Clear()
        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original stack trace; the same
            ' catch-and-rethrow pattern wraps most methods below and adds no handling of its own.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Builds a template and authenticates it in one step; a failed check raises an
    ''' ArgumentException, so a caller never receives an unauthenticated instance from this
    ''' overload.
    ''' </summary>
    Sub New(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String)

        Try
            'initialize the Template
            Clear()

            'Attempt to authenticate this object.
            If Not Authenticate(sSerialNumber, sAuthenticationCode) Then
                ' The message carries the status left by Authenticate: the security manager's
                ' Status text, or an empty string when the serial number or code failed the length
                ' checks.
                Throw New ArgumentException(String.Format(My.Resources.ExceptionTemplateFailedAuthentication, _AuthenticationStatus))

            End If

        Catch ex As Exception
            Throw

        End Try

    End Sub

#End Region

#Region " property(s) "

    ''' <summary>
    ''' Defaults to False; almost every public operation throws InvalidOperationException until this
    ''' becomes True through Authenticate or SetAuthenticated.
    ''' </summary>
    Private _Authenticated As Boolean
    ''' <summary>
    ''' Authenticate overwrites this with an empty string before checking, so the initial text lasts
    ''' only until the first attempt.
    ''' </summary>
    Private _AuthenticationStatus As String = "Not Authenticated"
    ''' <summary>
    ''' The collection is built with this template as its owner, and Clear replaces it with a fresh
    ''' one built the same way.
    ''' </summary>
    Private _Pages As New Pages(Me)

    Public Property Pages() As Pages
        Get
            Return _Pages

        End Get
        Set(ByVal Value As Pages)
            _Pages = Value

        End Set
    End Property

    ''' <summary>
    ''' Free-form name and value pairs; Clear empties the dictionary in place, while the setter
    ''' swaps in the caller's own dictionary instance.
    ''' </summary>
    Private _Attributes As New Dictionary(Of String, Object)

    Public Property Attributes() As Dictionary(Of String, Object)
        Get
            Return _Attributes

        End Get
        Set(ByVal Value As Dictionary(Of String, Object))
            _Attributes = Value

        End Set
    End Property

    ''' <summary>
    ''' Untyped slot for caller state; nothing in this class reads it, and Clear resets it to
    ''' Nothing.
    ''' </summary>
    Private _State As Object

    Public Property State() As Object
        Get
            Return _State

        End Get
        Set(ByVal Value As Object)
            _State = Value

        End Set
    End Property

    ''' <summary>
    ''' Shared, so one lock object serves every Template instance in the process.
    ''' </summary>
    Friend Shared Property ImageLock() As New Object

    Private _PageHeight As Double
    Private _PageWidth As Double
    Private _Orientation As rooFormOrientation = rooFormOrientation.None
    Private _FileName As String = String.Empty
    Private _KeyName As String = String.Empty
    Private _HeaderCount As Integer
    Private _HeaderPageCount As Integer
    Private _HeaderItemCount As Integer
    Private _Version As String = String.Empty
    Private _CompatibleVersion As String = String.Empty
    Private _Manufacturer As String = String.Empty
    Private _Description As String = String.Empty
    ''' <summary>
    ''' False at construction; Clear sets it True, the batch, byte-array and stream Read overloads
    ''' set it False, and every Save overload throws while it is False.
    ''' </summary>
    Private _Editable As Boolean
    Private _Valid As Boolean
    Private _Duplex As Boolean
    Private _HardwareScore As Boolean
    Private _Tag As String
    Private _ReadType As rooTemplateReadType
    ''' <summary>
    ''' These starting values match the ones Clear restores: a column width of 0.167 and top and
    ''' bottom row margins of 0.05.
    ''' </summary>
    Private _ColumnWidth As Single = 0.167
    Private _Columns As Integer
    Private _RowTopMargin As Single = 0.05
    Private _RowBottomMargin As Single = 0.05

    Public Property PageHeight() As Double
        Get
            Return _PageHeight

        End Get
        Set(ByVal Value As Double)
            _PageHeight = Value

        End Set
    End Property

    Public Property PageWidth() As Double
        Get
            Return _PageWidth

        End Get
        Set(ByVal Value As Double)
            _PageWidth = Value

        End Set
    End Property

    Public Property Orientation() As rooFormOrientation
        Get
            Return _Orientation

        End Get
        Set(ByVal Value As rooFormOrientation)
            _Orientation = Value

        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName

        End Get
        Set(ByVal Value As String)
            _FileName = Value

        End Set
    End Property

    Public Property KeyName() As String
        Get
            Return _KeyName

        End Get
        Set(ByVal Value As String)
            _KeyName = Value

        End Set
    End Property

    Public Property HeaderCount() As Integer
        Get
            Return _HeaderCount

        End Get
        Set(ByVal Value As Integer)
            _HeaderCount = Value

        End Set
    End Property

    Public Property HeaderPageCount() As Integer
        Get
            Return _HeaderPageCount

        End Get
        Set(ByVal Value As Integer)
            _HeaderPageCount = Value

        End Set
    End Property

    Public Property HeaderItemCount() As Integer
        Get
            Return _HeaderItemCount

        End Get
        Set(ByVal Value As Integer)
            _HeaderItemCount = Value

        End Set
    End Property

    Public Property Version() As String
        Get
            Return _Version

        End Get
        Set(ByVal Value As String)
            _Version = Value

        End Set
    End Property

    Public Property CompatibleVersion() As String
        Get
            Return _CompatibleVersion

        End Get
        Set(ByVal Value As String)
            _CompatibleVersion = Value

        End Set
    End Property

    Public Property Manufacturer() As String
        Get
            Return _Manufacturer

        End Get
        Set(ByVal Value As String)
            _Manufacturer = Value

        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description

        End Get
        Set(ByVal Value As String)
            _Description = Value

        End Set
    End Property

    Public ReadOnly Property Authenticated() As Boolean
        Get
            Return _Authenticated

        End Get

    End Property

    ''' <summary>
    ''' Friend entry point that marks the template as authenticated without a serial number or code;
    ''' Merge uses it on the template it creates.
    ''' </summary>
    Friend Sub SetAuthenticated(ByVal value As Boolean)
        _Authenticated = value
        ' Keeps the status text in step with the flag, so AuthenticationStatus never reports a
        ' state that differs from Authenticated.
        _AuthenticationStatus = If(value, "Authenticated", "Not Authenticated")

    End Sub

    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return _AuthenticationStatus

        End Get

    End Property


    Public Property Editable() As Boolean
        Get
            Return _Editable

        End Get
        Set(ByVal Value As Boolean)
            _Editable = Value

        End Set
    End Property

    Public Property Valid() As Boolean
        Get
            Return _Valid

        End Get
        Set(ByVal Value As Boolean)
            _Valid = Value

        End Set
    End Property

    Public Property Duplex() As Boolean
        Get
            Return _Duplex

        End Get
        Set(ByVal Value As Boolean)
            _Duplex = Value

        End Set
    End Property

    Public Property HardwareScore() As Boolean
        Get
            Return _HardwareScore

        End Get
        Set(ByVal Value As Boolean)
            _HardwareScore = Value

        End Set
    End Property

    Public Property Tag() As String
        Get
            Return _Tag

        End Get
        Set(ByVal Value As String)
            _Tag = Value

        End Set
    End Property

    Public Property ReadType() As rooTemplateReadType
        Get
            Return _ReadType

        End Get
        Set(ByVal Value As rooTemplateReadType)
            _ReadType = Value

        End Set
    End Property

    Public Property ColumnWidth() As Single
        Get
            Return _ColumnWidth

        End Get
        Set(ByVal Value As Single)
            _ColumnWidth = Value

        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return _Columns

        End Get
        Set(ByVal Value As Integer)
            _Columns = Value

        End Set
    End Property

    Public Property RowTopMargin() As Single
        Get
            Return _RowTopMargin

        End Get
        Set(ByVal Value As Single)
            _RowTopMargin = Value

        End Set
    End Property

    Public Property RowBottomMargin() As Single
        Get
            Return _RowBottomMargin

        End Get
        Set(ByVal Value As Single)
            _RowBottomMargin = Value

        End Set
    End Property

#End Region

#Region " method(s) "

    ''' <summary>
    ''' Returns the new authentication state and also stores it, with a status text, on this
    ''' instance.
    ''' </summary>
    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean

        Try
            ' Resetting first means a failed or rejected attempt leaves the template
            ' unauthenticated, even if it was authenticated before the call.
            _Authenticated = False
            _AuthenticationStatus = String.Empty

            'Perform basic validity checks on these values.
            If Not String.IsNullOrEmpty(sSerialNumber) AndAlso
                  Not String.IsNullOrEmpty(sAuthenticationCode) Then

                ' Select Case True runs the first Case whose expression is True; with a single
                ' case, any serial number not exactly 8 characters long skips the check, and the
                ' method returns False with an empty status.
                Select Case True
                    Case sSerialNumber.Length = 8
                        If sAuthenticationCode.Length = 32 Then
                            ' Only a serial number of 8 characters and a code of 32 characters
                            ' reach the security manager; its result and its Status text become
                            ' this object's state.
                            Dim sm = New Security.Manager()

                            _Authenticated = sm.Authenticate("RMK", sSerialNumber, sAuthenticationCode)
                            _AuthenticationStatus = sm.Status

                        End If

                End Select

            End If

            Return _Authenticated

        Catch ex As Exception
            ' Marks the failure before rethrowing, so a caller that catches the exception can
            ' still read a meaningful status.
            _AuthenticationStatus = "Authentication Error"
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Copy this template
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' The copy is a deep copy and does not duplicate the underlying "key" values for pages, fields, questions, etc
    ''' </remarks>
    Public Function Copy() As Template

        ' The default copy gets fresh keys everywhere and has its OMR field links removed.
        Return Copy(False, False)

    End Function

    ''' <summary>
    ''' Copy this template
    ''' </summary>
    ''' <param name="bKeepFieldLinks">If false (default) then remove any existing links between the fields. I.e ensure the copy is linked if there were links </param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The copy is a deep copy and does not duplicate the underlying "key" values for pages, fields, questions, etc
    ''' </remarks>
    Public Function Copy(ByVal bKeepFieldLinks As Boolean) As Template
        Return Copy(bKeepFieldLinks, False)
    End Function

    ''' <summary>
    ''' All changes below are made on the copy; the source template's keys, links and image files
    ''' stay untouched.
    ''' </summary>
    Public Function Copy(ByVal bKeepFieldLinks As Boolean, ByVal bKeepKeys As Boolean) As Template
        Try

            Dim oTemplate As Template
            ' Every later step edits only oTemplate, the copy returned by Utilities.Copy.
            oTemplate = Utilities.Copy(Me)

            'create a new key for the copy
            For Each oPage In oTemplate.Pages
                ' Each page, field and question gets a new GUID string, so the copy can live
                ' beside the original without key clashes.
                If Not bKeepKeys Then
                    oPage.Key = Guid.NewGuid.ToString()

                    'Now, we also need to set new keys for all the fields and questions
                    For Each oField In oPage.Fields
                        oField.Key = Guid.NewGuid.ToString()

                        ' The link reset sits inside the bKeepKeys test, so when keys are kept the
                        ' OMR links also survive, whatever bKeepFieldLinks says.
                        If Not bKeepFieldLinks AndAlso TypeOf oField Is OMRField Then
                            Dim fld As OMRField = DirectCast(oField, OMRField)

                            ' LinkGroup 0 with LinkStart False makes the counting and naming
                            ' methods treat the field as standalone.
                            fld.LinkGroup = 0
                            fld.LinkStart = False

                        End If

                        ' Question keys are renewed together with their field's key, so no old key
                        ' stays in a regenerated field.
                        For Each oQuestion In oField.Questions
                            oQuestion.Key = Guid.NewGuid.ToString()

                        Next

                    Next
                End If

                ' Clear and Dispose delete each page's ImageFile, so the copy gets its own
                ' image file. Otherwise disposing one template would remove the other's image.
                ' This step runs whether or not keys are kept.
                If File.Exists(oPage.ImageFile) Then
                    ' GetTempFileName creates an empty file under that name, which is why the copy
                    ' below passes True to overwrite it.
                    Dim sTempFile = Path.GetTempFileName()

                    File.Copy(oPage.ImageFile, sTempFile, True)

                    ' From here on the copy's page points at its own file, so a later Clear or
                    ' Dispose on either template leaves the other's image in place.
                    oPage.ImageFile = sTempFile

                End If
            Next

            Return oTemplate

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Resets the template to its defaults and deletes every page's image file; nothing at all
    ''' happens while the template is unauthenticated.
    ''' </summary>
    Public Sub Clear()

        Try
            ' This guard also makes the constructors' call to Clear a no-operation.
            If Not _Authenticated Then Return

            If Pages IsNot Nothing Then
                ' Each delete is wrapped on its own, so one locked or missing file does not stop
                ' the rest of the reset.
                For Each oPage In Pages
                    Try
                        If (File.Exists(oPage.ImageFile)) Then
                            File.Delete(oPage.ImageFile)

                        End If

                    Catch ex As Exception
                        'ignore delete errors.

                    End Try

                Next

                Pages.Clear()

            Else
                ' Reached only when the Pages setter was given Nothing; the collection is rebuilt
                ' with this template as owner.
                Pages = New Pages(Me)

            End If

            'don't get carried away with this because we could potentially lose some things from within the
            'l_oImageManager (ImageManager).
            _Attributes.Clear()
            _Columns = 0
            _ColumnWidth = 0.167
            ' CStr of the enum yields its numeric text, "8", not the member name.
            _CompatibleVersion = CStr(rooTemplateVersion.Current)
            _Description = String.Empty
            _Duplex = False
            _Editable = True
            _FileName = String.Empty
            _HardwareScore = False
            _HeaderCount = 0
            _HeaderItemCount = 0
            _HeaderPageCount = 0
            _KeyName = String.Empty
            _Manufacturer = String.Empty
            ' The layout defaults are Portrait, a height of 11 and a width of 8.5, so a cleared
            ' template describes a portrait page that is taller than it is wide.
            _Orientation = rooFormOrientation.Portrait
            _PageHeight = 11
            _PageWidth = 8.5
            ' Replaces the collection that was emptied above with a new one, again owned by this
            ' template.
            _Pages = New Pages(Me)
            _ReadType = rooTemplateReadType.Office
            _RowTopMargin = 0.05
            _RowBottomMargin = 0.05
            _State = Nothing
            _Tag = String.Empty
            _Valid = False
            ' Version and CompatibleVersion both end up as "8" after a clear.
            _Version = CStr(rooTemplateVersion.Current)

        Catch ex As Exception
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' The function name serves as the accumulator and starts at 0, so an empty template returns 0;
    ''' every field is counted, linked or not.
    ''' </summary>
    Public Function FieldCount() As Integer

        Try

            For Each oPage In Pages
                FieldCount += oPage.Fields.Count

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Counts only the fields that match oMatch, page by page; FindAll builds a temporary list for
    ''' each page.
    ''' </summary>
    Public Function FieldCount(ByVal oMatch As Predicate(Of Field)) As Integer
        Try
            For Each oPage In Me.Pages
                FieldCount += oPage.Fields.FindAll(oMatch).Count

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Sums the questions of each field, but a linked OMR group contributes only through its start
    ''' field.
    ''' </summary>
    Public Function QuestionCount() As Integer

        Try
            For Each oPage In Me.Pages
                For Each oField In oPage.Fields
                    If TypeOf (oField) Is OMRField Then
                        ' A field with LinkGroup 0 is always counted; for example, three fields in
                        ' link group 5 with 4 questions each add 4, not 12.
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For 'only linkstart counts
                    End If

                    QuestionCount += oField.Questions.Count

                Next

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Same walk as QuestionCount, but only questions matching oMatch are added.
    ''' </summary>
    Public Function QuestionCount(ByVal oMatch As Predicate(Of Question)) As Integer

        Try
            For Each oPage In Me.Pages
                For Each oField In oPage.Fields
                    If TypeOf (oField) Is OMRField Then
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For 'only linkstart counts
                    End If

                    QuestionCount += oField.Questions.FindAll(oMatch).Count

                Next

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function


    ''' <summary>
    ''' The field filter runs before the link test, so a link group whose start field fails
    ''' FieldMatch adds nothing, even when its other members would match.
    ''' </summary>
    Public Function QuestionCount(ByVal FieldMatch As Predicate(Of Field), ByVal QuestionMatch As Predicate(Of Question)) As Integer

        Try
            For Each oPage In Me.Pages
                For Each oField In oPage.Fields.FindAll(FieldMatch)
                    If TypeOf (oField) Is OMRField Then
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For 'only linkstart counts
                    End If

                    QuestionCount += oField.Questions.FindAll(QuestionMatch).Count

                Next

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Adds up each page's own ItemCount, so what counts as an item is decided by Page.
    ''' </summary>
    Public Function ItemCount() As Integer

        Try
            For Each oPage In Pages
                ItemCount += oPage.ItemCount()

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Totals the per-page counts for one item attribute, as Page defines them.
    ''' </summary>
    Public Function ItemCount(ByVal eItemType As Page.rooItemAttribute) As Integer

        Try
            For Each oPage In Pages
                ItemCount += oPage.ItemCount(eItemType)

            Next

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Reads the batch file with an empty default template folder.
    ''' </summary>
    Public Function ReadBatch(ByVal sBatchFile As String) As Boolean

        Return ReadBatch(sBatchFile, String.Empty)

    End Function

    ''' <summary>
    ''' Reads a template from disk rapidly by loading it as a single batch file that consists
    ''' of multiple templates
    ''' </summary>
    ''' <param name="sBatchFile">template fullpath</param>
    ''' <returns>True if this object was successfully populated</returns>
    ''' <remarks>
    ''' Every template exists in one of 2 forms:  
    '''       1. As a single file within the template folder and
    '''       2. As a single file that collectively includes the template and all the other templates within the folder
    ''' If the batch file is specified and exists in the template folder, it will be used instead to
    ''' read this object.  If not, the original template file is used instead and the corresponding
    ''' sibling templates are not loaded.  This will allow UL viewer, XML viewer, and cognitive to read 
    ''' batch templates fast because it eliminates the need to seek and open many many files, 
    ''' </remarks>
    Public Function ReadBatch(ByVal sBatchFile As String, ByVal sDefaultTemplateDir As String) As Boolean

        ' This check sits outside the Try, so the exception reaches the caller directly.
        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)


        Try
            ' Set before reading, so the template stays read-only even if the read fails, and any
            ' later Save throws.
            _Editable = False

            ' ReadBatchTemplate fills this object, and its result becomes the return value.
            Return ReadBatchTemplate(Me, sBatchFile, sDefaultTemplateDir)

        Catch ex As Exception
            Throw

        End Try

    End Function

    Public Function Read(ByVal sTemplateFile As String) As Boolean

        Return Read(sTemplateFile, False)

    End Function


    ''' <summary>
    ''' This overload leaves _Editable as it is and passes bForEdit through to ReadTemplate.
    ''' </summary>
    Public Function Read(ByVal sTemplateFile As String, ByVal bForEdit As Boolean) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Try
            Return ReadTemplate(sTemplateFile, Me, bForEdit)

        Catch ex As Exception
            Throw

        End Try

    End Function

    Public Function Read(ByVal ByteArray As Byte()) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Try
            ' Byte-array reads always produce a read-only template.
            _Editable = False

            Return ReadTemplate(ByteArray, Me)

        Catch ex As Exception
            Throw

        End Try

    End Function

    Public Function Read(ByVal Stream As Stream) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Try
            ' Stream reads always produce a read-only template.
            _Editable = False

            Return ReadTemplate(Stream, Me)

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Registers fields and includes images, and discards the validity flag and warning text that
    ''' the full overload reports.
    ''' </summary>
    Public Function Save(ByVal sTemplateFile As String) As Boolean

        Dim bTemplateIsInvalid As Boolean = False
        Dim sWarningMessage As String = Nothing

        Return Save(sTemplateFile, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    Public Function Save(ByVal sTemplateFile As String, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String) As Boolean

        Return Save(sTemplateFile, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    ''' <summary>
    ''' Saves this template
    ''' </summary>
    ''' <param name="sTemplateFile"></param>
    ''' <param name="bRegisterFields">Value Indicating whether fields should be automatically registered if they are not already</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal sTemplateFile As String, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        Dim bTemplateIsInvalid As Boolean = False
        Dim sWarningMessage As String = Nothing

        Return Save(sTemplateFile, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages)

    End Function

    ''' <summary>
    ''' Saves this template
    ''' </summary>
    ''' <param name="sTemplateFile"></param>
    ''' <param name="bTemplateIsInvalid">Boolean flag indicating whether template is invalid or not</param>
    ''' <param name="sWarningMessage">Warning message, if template is invalid</param>
    ''' <param name="bRegisterFields">Value Indicating whether fields should be automatically registered if they are not already</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal sTemplateFile As String, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean) As Boolean

        Return Save(sTemplateFile, bTemplateIsInvalid, sWarningMessage, bRegisterFields, True)

    End Function

    ''' <summary>
    ''' The full file overload that every other file-based Save forwards to.
    ''' </summary>
    Public Function Save(ByVal sTemplateFile As String, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        Try
            If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
            ' The authentication check comes first, so an unauthenticated template reports that
            ' failure rather than being read-only.
            If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)

            ' Path.GetDirectoryName returns Nothing for a root path and an empty string for a bare
            ' file name, and both skip the directory creation below.
            Dim sDir = Path.GetDirectoryName(sTemplateFile)

            ' A bare file name gives an empty sDir, which means the current directory, so no
            ' directory is created for it.
            If Not String.IsNullOrEmpty(sDir) AndAlso Not Directory.Exists(sDir) Then Directory.CreateDirectory(sDir)

            ' SaveTemplate reports through the ByRef arguments whether the template is invalid and
            ' why, and its own result is returned.
            Return SaveTemplate(sTemplateFile, Me, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages)

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Writes with the defaults of registering fields and including images; the validity outputs
    ''' are discarded.
    ''' </summary>
    Public Function Save(ByVal oStream As Stream) As Boolean

        Dim bTemplateIsInvalid As Boolean = False
        Dim sWarningMessage As String = Nothing

        Return Save(oStream, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    Public Function Save(ByVal oStream As Stream, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String) As Boolean

        Return Save(oStream, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    ''' <summary>
    ''' Saves this template to a Stream
    ''' </summary>
    ''' <param name="oStream"></param>
    ''' <param name="bRegisterFields">Value Indicating whether fields should be automatically registered if they are not already</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal oStream As Stream, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        Dim bTemplateIsInvalid As Boolean = False
        Dim sWarningMessage As String = Nothing

        Return Save(oStream, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages)

    End Function

    ''' <summary>
    ''' Saves this template
    ''' </summary>
    ''' <param name="oStream"></param>
    ''' <param name="bTemplateIsInvalid">Boolean flag indicating whether template is invalid or not</param>
    ''' <param name="sWarningMessage">Warning message, if template is invalid</param>
    ''' <param name="bRegisterFields">Value Indicating whether fields should be automatically registered if they are not already</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal oStream As Stream, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean) As Boolean

        Return Save(oStream, bTemplateIsInvalid, sWarningMessage, bRegisterFields, True)

    End Function


    ''' <summary>
    ''' Writes to the caller's stream and leaves the stream open and positioned wherever
    ''' SaveTemplate finishes.
    ''' </summary>
    Public Function Save(ByVal oStream As Stream, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        Try
            If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
            If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)


            Return SaveTemplate(oStream, Me, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages)

        Catch ex As Exception
            Throw

        End Try

    End Function


    Public Function Save(ByRef bByteArray() As Byte) As Boolean

        ' Assigning Nothing to a Boolean gives False.
        Dim bTemplateIsInvalid As Boolean = Nothing
        Dim sWarningMessage As String = Nothing

        Return Save(bByteArray, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    Public Function Save(ByRef bByteArray() As Byte, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String) As Boolean

        Return Save(bByteArray, bTemplateIsInvalid, sWarningMessage, True, True)

    End Function

    ''' <summary>
    ''' Saves this template to an array of Bytes
    ''' </summary>
    ''' <param name="bByteArray">Returned byte array.  Must be undimensioned (i.e. Dim bByteArray() As Byte)</param>
    ''' <param name="bTemplateIsInvalid">Boolean flag indicating whether template is invalid or not</param>
    ''' <param name="sWarningMessage">Warning message, if template is invalid</param>
    ''' <param name="bRegisterFields">Value Indicating whether fields should be automatically registered if they are not already</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Save(ByRef bByteArray() As Byte, ByRef bTemplateIsInvalid As Boolean, ByRef sWarningMessage As String, ByVal bRegisterFields As Boolean, ByVal bIncludeImages As Boolean) As Boolean

        ' Saves into a memory buffer and hands the bytes back through the ByRef array.
        Try
            If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
            If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)

            Dim bSuccess As Boolean

            ' The Using block disposes the buffer; ToArray has already copied the bytes into a new
            ' array, so the returned array outlives it.
            Using oMemoryStream As New System.IO.MemoryStream
                If SaveTemplate(oMemoryStream, Me, bTemplateIsInvalid, sWarningMessage, bRegisterFields, bIncludeImages) Then
                    ' The caller's array is replaced only on success; when SaveTemplate returns
                    ' False, the array keeps whatever it held before.
                    bByteArray = oMemoryStream.ToArray()
                    bSuccess = True

                End If

            End Using

            Return bSuccess

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Merges oAppend into this template by passing both, with this one first, to MergeBatch, which
    ''' also takes this template as its target.
    ''' </summary>
    Public Function Append(ByVal oAppend As Template) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        ' The list order sets the merge order, so this template's own content comes ahead of the
        ' appended content.
        Dim oTemplates As New List(Of Template)(New Template() {Me, oAppend})

        Return MergeBatch(oTemplates, Me)

    End Function

    ''' <summary>
    ''' Literals passed to ByRef parameters go through temporary variables, so the page, field and
    ''' item indexes found are thrown away.
    ''' </summary>
    Public Function GetField(ByVal iPosition As Integer) As Field

        Return GetField(iPosition, 0, 0, 0)

    End Function

    Public Function GetField(ByVal iPosition As Integer, ByRef iPageIndex As Integer) As Field

        Return GetField(iPosition, iPageIndex, 0, 0)

    End Function

    Public Function GetField(ByVal iPosition As Integer, ByRef iPageIndex As Integer, ByRef iFieldIndex As Integer) As Field

        Return GetField(iPosition, iPageIndex, iFieldIndex, 0)

    End Function

    ''' <summary>
    ''' Maps a zero-based position across all items to the field that holds it, and reports the page
    ''' index, field index and item offset within that field.
    ''' </summary>
    Public Function GetField(ByVal iPosition As Integer, ByRef iPageIndex As Integer, ByRef iFieldIndex As Integer, ByRef iItemIndex As Integer) As Field

        Try
            If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

            Dim iTotalItems As Integer

            ' The loop variable is the ByRef parameter itself, so the caller sees the page
            ' reached; when nothing matches, it ends at Pages.Count.
            For iPageIndex = 0 To Pages.Count - 1
                iTotalItems += Pages(iPageIndex).ItemCount()

                ' Only pages whose running item total reaches iPosition are searched field by
                ' field.
                If iPosition <= iTotalItems Then
                    ' Starts at the number of items before this page, then adds each field's items
                    ' in turn.
                    Dim iTmpPosition = iTotalItems - Pages(iPageIndex).ItemCount()

                    For Each oField In Pages(iPageIndex).Fields
                        'skip any existing links unless we are checking the linkstart.
                        If TypeOf (oField) Is OMRField Then
                            If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For

                        End If

                        iTmpPosition += oField.ItemCount()

                        ' For example, with fields of 2 and 3 items on page 0 and iPosition 3, the
                        ' running end goes to 2, then to 5; 3 < 5 picks the second field, with
                        ' item index 3 - (5 - 3) = 1.
                        If iPosition < iTmpPosition Then
                            iFieldIndex = oField.ReturnIndex()
                            iItemIndex = iPosition - (iTmpPosition - oField.ItemCount())

                            Return oField

                        End If
                    Next
                End If
            Next

            ' A position at or beyond the total item count finds no field and returns Nothing.
            Return Nothing

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Returns the zero-based index of the first item on the page, across all pages.
    ''' </summary>
    Public Function GetItemIndex(ByVal iPageIndex As Integer) As Integer

        Return GetItemIndex(iPageIndex, True)

    End Function

    Public Function GetItemIndex(ByVal iPageIndex As Integer, ByVal bStart As Boolean) As Integer

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim iPageItemIndex As Integer

        Try
            ' Starting from -1 turns the running sums into zero-based indexes.
            GetItemIndex = -1

            ' A page index that does not exist leaves the result at -1.
            If Me.Pages.Exists(iPageIndex) Then
                For iPageItemIndex = 0 To iPageIndex - 1
                    GetItemIndex += Me.Pages(iPageItemIndex).ItemCount()

                Next

                If bStart Then
                    ' In Visual Basic True converts to -1, so the absolute value adds 1 when the
                    ' page has items and 0 otherwise. With pages of 3 and 4 items, page 1 gives -1
                    ' + 3 + 1 = 3, and with bStart False it gives -1 + 3 + 4 = 6.
                    GetItemIndex += Math.Abs(Me.Pages(iPageIndex).ItemCount() > 0)

                Else
                    ' Gives the index of the page's last item; for an empty page this is the last
                    ' item of the pages before it.
                    GetItemIndex += Me.Pages(iPageIndex).ItemCount()

                End If
            End If

            Return GetItemIndex

        Catch ex As Exception
            Throw

        End Try

    End Function

    Public Function GetItemIndex(ByVal iPageIndex As Integer, ByVal iFieldIndex As Integer) As Integer

        Return GetItemIndex(iPageIndex, iFieldIndex, True)

    End Function

    ''' <summary>
    ''' Same scheme as the page overload, adding the counts of earlier fields on the page; both the
    ''' page and the field must exist, or the result is -1.
    ''' </summary>
    Public Function GetItemIndex(ByVal iPageIndex As Integer, ByVal iFieldIndex As Integer, ByVal bStart As Boolean) As Integer

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim iPageItemIndex As Integer
        Dim iFieldItemIndex As Integer

        Try
            GetItemIndex = -1

            If Me.Pages.Exists(iPageIndex) AndAlso Me.Pages(iPageIndex).Fields.Exists(iFieldIndex) Then
                For iPageItemIndex = 0 To iPageIndex - 1
                    GetItemIndex += Me.Pages(iPageItemIndex).ItemCount()

                Next

                For iFieldItemIndex = 0 To iFieldIndex - 1
                    GetItemIndex += Me.Pages(iPageIndex).Fields(iFieldItemIndex).ItemCount()

                Next

                If bStart Then
                    ' For example, with earlier pages holding 5 items and fields of 2 and 3 items,
                    ' field 1 gives -1 + 5 + 2 + 1 = 7 as its first item, and with bStart False it
                    ' gives -1 + 5 + 2 + 3 = 9.
                    GetItemIndex += Math.Abs(Me.Pages(iPageIndex).Fields(iFieldIndex).ItemCount() > 0)

                Else
                    GetItemIndex += Me.Pages(iPageIndex).Fields(iFieldIndex).ItemCount()

                End If
            End If

            Return GetItemIndex

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' The following function is used when reading the page information from disk. When a 'G13' token
    ''' is detected, all of the test version identifiers are "converted" from template-based values
    ''' to image-based (horizontal) values. This creates the need for a function to perform a look-up
    ''' of the template-based index that can be used to directly address any reference to a specific
    ''' test version identifier in the "Questions" collection of an Omr Field.
    ''' </summary>
    Public Function GetTestVersionIndex() As Integer

        ' Literal arguments to the ByRef parameters are temporaries, so only the returned index
        ' reaches the caller.
        Return GetTestVersionIndex(0, 0, 0)

    End Function

    Public Function GetTestVersionIndex(ByRef iPageIndex As Integer) As Integer

        Return GetTestVersionIndex(iPageIndex, 0, 0)

    End Function

    Public Function GetTestVersionIndex(ByRef iPageIndex As Integer, ByRef iFieldIndex As Integer) As Integer

        Return GetTestVersionIndex(iPageIndex, iFieldIndex, 0)

    End Function

    ''' <summary>
    ''' Finds the first test-version question, in page, field and question order, and returns its
    ''' template-based index.
    ''' </summary>
    Public Function GetTestVersionIndex(ByRef iPageIndex As Integer, ByRef iFieldIndex As Integer, ByRef iQuestionIndex As Integer) As Integer

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim oQuestion As Question

        Try
            ' -1 in all three outputs, together with a -1 return value, means that no test version
            ' identifier exists.
            iPageIndex = -1
            iFieldIndex = -1
            iQuestionIndex = -1

            For Each oPage In Me.Pages
                For Each oField In oPage.Fields
                    'skip any existing links unless we are checking the linkstart.
                    If TypeOf (oField) Is OMRField Then
                        ' Linked OMR fields other than the group's start field are skipped, as in
                        ' the counting methods.
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For

                    End If

                    ' Find returns only the first matching question in each field, and the search
                    ' stops at the first field that has one.
                    oQuestion = oField.Questions.Find(Function(q) q.IsTestVersionIdentifier)

                    If oQuestion IsNot Nothing Then
                        iPageIndex = oPage.ReturnIndex()
                        iFieldIndex = oField.ReturnIndex()
                        iQuestionIndex = oQuestion.ReturnIndex()

                        ' The outputs give the question's position in the collections, while the
                        ' return value is its template-based index from the Question class.
                        Return oQuestion.ReturnTemplateBasedIndex()

                    End If
                Next

            Next

            Return -1

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Builds the name list for a single-item range and takes its only entry.
    ''' </summary>
    Public Function GetItemName(ByVal iItemIndex As Integer) As String

        Return GetItemNames(iItemIndex, iItemIndex, False).First()

    End Function

    Public Function GetItemText(ByVal iItemIndex As Integer) As String

        Return GetItemNames(iItemIndex, iItemIndex, True).First()

    End Function

    ''' <summary>
    ''' The full range is 0 to ItemCount() - 1; on a template with no items that range fails
    ''' validation, so this throws.
    ''' </summary>
    Public Function GetItemNames() As List(Of String)

        Return GetItemNames(0, ItemCount() - 1, False)

    End Function

    Public Function GetItemNames(ByVal bAsQuestionText As Boolean) As List(Of String)

        Return GetItemNames(0, ItemCount() - 1, bAsQuestionText)

    End Function

    Public Function GetItemNames(ByVal iStartIndex As Integer, ByVal iEndIndex As Integer) As List(Of String)

        Return GetItemNames(iStartIndex, iEndIndex, False)

    End Function

    ''' <summary>
    ''' Lists item names, meaning questions that are not ID questions or are ID questions with IDAdd
    ''' set, made unique across the whole template and then cut to the range requested.
    ''' </summary>
    Public Function GetItemNames(ByVal iStartIndex As Integer, ByVal iEndIndex As Integer, ByVal bAsQuestionText As Boolean) As List(Of String)

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim iTmpIndex As Integer = -1
        Dim iTotalItems As Integer = ItemCount()
        Dim oItemNames As New List(Of String)(iTotalItems)

        Try
            ' A reversed range collapses to the single index iStartIndex.
            If iEndIndex < iStartIndex Then iEndIndex = iStartIndex

            ' The bounds are checked against ItemCount(), so a start or end past the last item, or
            ' a negative start, throws.
            If iStartIndex < 0 Or iStartIndex > iTotalItems - 1 Or iEndIndex > iTotalItems - 1 Then
                Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

            End If

            For Each oPage In Me.Pages
                For Each oField In oPage.Fields
                    'skip any existing links unless we are checking the linkstart.
                    If TypeOf (oField) Is OMRField Then
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For

                    End If

                    For Each oQuestion In oField.Questions
                        ' ID questions are left out unless IDAdd includes them, which keeps these
                        ' names lined up with the item positions.
                        If oQuestion.IDType = Template.rooIDType.None OrElse oQuestion.IDAdd Then
                            'ignore test version identifiers

                            iTmpIndex += 1

                            ' A name is chosen in this order: the trimmed question text when
                            ' bAsQuestionText is set and the text is not blank, then the question
                            ' name, then the field name.
                            If bAsQuestionText AndAlso oQuestion.QuestionText.Trim().Length > 0 Then

                                oItemNames.Add(oQuestion.QuestionText.Trim())

                            ElseIf oQuestion.QuestionName.Trim().Length > 0 Then

                                oItemNames.Add(oQuestion.QuestionName.Trim())

                            Else

                                oItemNames.Add(oField.FieldName.Trim())

                            End If

                        End If
                    Next


                Next

            Next

            'Make names unique, in case of AutoEnum.
            oItemNames = UniqueifyNames(oItemNames)

            ' Names are made unique over the whole template before the range is cut, so a single
            ' name matches the same entry in the full list.
            Return oItemNames.GetRange(iStartIndex, (iEndIndex - iStartIndex) + 1)

        Catch ex As Exception
            Throw

        End Try

    End Function

    Public Function GetQuestionName(ByVal iQuestionIndex As Integer) As String

        Return GetQuestionNames(iQuestionIndex, iQuestionIndex, False).First()

    End Function

    Public Function GetQuestionText(ByVal iQuestionIndex As Integer) As String

        Return GetQuestionNames(iQuestionIndex, iQuestionIndex, True).First()

    End Function

    Public Function GetQuestionNames() As List(Of String)

        Return GetQuestionNames(0, QuestionCount() - 1, False)

    End Function

    Public Function GetQuestionNames(ByVal bAsQuestionText As Boolean) As List(Of String)

        Return GetQuestionNames(0, QuestionCount() - 1, bAsQuestionText)

    End Function

    Public Function GetQuestionNames(ByVal iStartIndex As Integer, ByVal iEndIndex As Integer) As List(Of String)

        Return GetQuestionNames(iStartIndex, iEndIndex, False)

    End Function

    ''' <summary>
    ''' Unlike GetItemNames, this includes every question, ID questions among them, and checks the
    ''' range against QuestionCount().
    ''' </summary>
    Public Function GetQuestionNames(ByVal iStartIndex As Integer, ByVal iEndIndex As Integer, ByVal bAsQuestionText As Boolean) As List(Of String)

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim iTmpIndex As Integer = -1
        Dim iTotalItems As Integer = QuestionCount()
        Dim sQuestionNames As New List(Of String)(iTotalItems)


        Try
            If iEndIndex < iStartIndex Then iEndIndex = iStartIndex

            If iStartIndex < 0 Or iStartIndex > iTotalItems - 1 Or iEndIndex > iTotalItems - 1 Then
                Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

            End If

            For Each oPage In Me.Pages
                For Each oField In oPage.Fields
                    'skip any existing links unless we are checking the linkstart.
                    If TypeOf (oField) Is OMRField Then
                        If DirectCast(oField, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(oField, OMRField).LinkStart Then Continue For

                    End If

                    For Each oQuestion In oField.Questions
                        iTmpIndex += 1

                        ' Uses the same fallback order as the item names: question text, then
                        ' question name, then field name.
                        If bAsQuestionText AndAlso oQuestion.QuestionText.Trim().Length > 0 Then

                            sQuestionNames.Add(oQuestion.QuestionText.Trim())

                        ElseIf oQuestion.QuestionName.Trim().Length > 0 Then

                            sQuestionNames.Add(oQuestion.QuestionName.Trim())

                        Else

                            sQuestionNames.Add(oField.FieldName.Trim())

                        End If

                    Next

                Next

            Next

            'Make names unique, in case of AutoEnum.
            sQuestionNames = UniqueifyNames(sQuestionNames)

            ' Uniqueness is resolved over all questions before the requested slice is taken.
            Return sQuestionNames.GetRange(iStartIndex, (iEndIndex - iStartIndex) + 1)


        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' In order for property names used in database and file tables to be unique
    ''' </summary>
    ''' <param name="sNames"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Add sequence numbers to duplicates within any list
    ''' </remarks>
    Private Function UniqueifyNames(sNames As List(Of String)) As List(Of String)

        Try
            'Get unique
            Dim dup As Boolean

            'Because we are changing the values in list, re-check dups.
            Do
                ' The outer pass repeats until a full scan finds no duplicate, because added
                ' counters can create new clashes: ["A", "A", "A1"] becomes ["A1", "A2", "A1"] and
                ' then ["A11", "A2", "A12"].
                dup = False

                For i As Integer = 0 To sNames.Count - 1
                    Dim val As String = sNames(i)
                    Dim nDup As Boolean

                    Do
                        nDup = False

                        For j As Integer = i + 1 To sNames.Count - 1
                            ' The comparison ignores case, so "Name" and "NAME" count as
                            ' duplicates.
                            If String.Compare(sNames(j), val, True) = 0 Then
                                nDup = True
                                Exit For   'all that is needed is nDup set to true.
                            End If
                        Next

                        ' The inner loop then checks val again; after renaming, no entry equals it
                        ' any more, so the loop ends.
                        If nDup Then
                            'at this point val = one of the dups. (we are adding counters to each )
                            Dim cnt As Integer = 1

                            'for dups of val, add counter
                            dup = True

                            'add counters to all in list that is dup for the next name.
                            For j As Integer = i To sNames.Count - 1
                                If String.Compare(sNames(j), val, True) = 0 Then
                                    ' Every match, including the first, gets a counter, and all
                                    ' take val's spelling and case, so "a" following "A" becomes
                                    ' "A2".
                                    sNames(j) = val & cnt

                                    'increment cnt to make the name unique.
                                    cnt += 1
                                End If
                            Next
                        End If

                    Loop While nDup

                Next

            Loop While dup

            Return sNames

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any page has an ID field of the given type.
    ''' </summary>
    Public Function IDFieldsExist(ByVal eIDType As rooIDType) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Try
            ' With header pages present, a Form check takes the empty branch and skips the page
            ' search, so the method returns False.
            If Me.HeaderPageCount > 0 AndAlso eIDType = rooIDType.Form Then

            Else
                For Each oPage In Me.Pages
                    ' IDFieldIndex returns -1 when the page has no such field.
                    If oPage.IDFieldIndex(eIDType) > -1 Then Return True

                Next

            End If

            Return False

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Checks that ID fields of the given type are placed consistently, and throws
    ''' InvalidOperationException with a specific message on the first problem found; True means
    ''' every check passed.
    ''' </summary>
    Public Function IDFieldsValid(ByVal eIDType As rooIDType) As Boolean

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Dim iQuestionIndex As Integer

        Try

            Select Case eIDType
                Case rooIDType.Form

                    'Verify that all pages within the template that share
                    'the same duplex page have the same ID.  Start by
                    'checking all pages within the HeaderPage.

                    If Me.Pages.Count > 0 Then
                        Dim iTotalIDFields As Integer
                        Dim iCurPageIndex As Integer
                        Dim iIDFieldIndex As Integer
                        Dim sFormID As String

                        ' The first page must carry a Form ID. The call returns the field's index,
                        ' and iQuestionIndex is then read as the position of the matching
                        ' question.
                        iIDFieldIndex = Me.Pages(0).IDFieldIndex(eIDType, iQuestionIndex)

                        If iIDFieldIndex >= 0 Then
                            iTotalIDFields += 1

                            'Store away the value of the first 
                            'instance of the ID field on Page[0] 
                            'for this Form.
                            sFormID = Me.Pages(0).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue

                            'check for consistency
                            If Duplex AndAlso Me.ReadType <> rooTemplateReadType.Office Then
                                ' Starts with the second sheet, pages 2 and 3, because sheet one's
                                ' value came from page 0; the back side is checked only when the
                                ' front side has no ID.
                                For iCurPageIndex = 2 To Me.Pages.Count - 1 Step 2
                                    iIDFieldIndex = Me.Pages(iCurPageIndex).IDFieldIndex(eIDType, iQuestionIndex)

                                    If iIDFieldIndex >= 0 Then
                                        iTotalIDFields += 1

                                        ' The comparison ignores case, and the message reports
                                        ' 1-based page and field numbers.
                                        If String.Compare(Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue, sFormID, True) <> 0 Then
                                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDDifferent, iCurPageIndex + 1, iIDFieldIndex + 1, Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue))

                                        End If
                                    ElseIf Me.Pages.Exists(1 + iCurPageIndex) Then
                                        iIDFieldIndex = Me.Pages(iCurPageIndex + 1).IDFieldIndex(eIDType, iQuestionIndex)

                                        If iIDFieldIndex >= 0 Then
                                            iTotalIDFields += 1

                                            If String.Compare(Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue, sFormID, True) <> 0 Then
                                                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDDifferent, iCurPageIndex + 2, iIDFieldIndex + 1, Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue))

                                            End If
                                        End If
                                    End If
                                Next

                                If iTotalIDFields > 1 Then
                                    ' For example, six duplex pages make 3 sheets; if only pages 0
                                    ' and 2 carry IDs, the total is 2, and 2 < 3 throws. A single
                                    ' ID on page 0 alone passes.
                                    If iTotalIDFields < (Me.Pages.Count \ 2) Then
                                        Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDInconsistent, iTotalIDFields, Me.Pages.Count \ 2))

                                    End If
                                End If
                            Else
                                For iCurPageIndex = 1 To Me.Pages.Count - 1
                                    iIDFieldIndex = Me.Pages(iCurPageIndex).IDFieldIndex(eIDType, iQuestionIndex)

                                    If iIDFieldIndex >= 0 Then
                                        iTotalIDFields += 1

                                        If String.Compare(Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue, sFormID, True) <> 0 Then
                                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDDifferent, iCurPageIndex + 1, iIDFieldIndex + 1, Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue))

                                        End If
                                    End If
                                Next

                                If iTotalIDFields > 1 Then
                                    ' Without pairing, once a second ID appears every page must
                                    ' carry one: with 4 pages, IDs on 3 of them throw.
                                    If iTotalIDFields < Me.Pages.Count Then
                                        Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDInconsistent, iTotalIDFields, Me.Pages.Count))

                                    End If
                                End If
                            End If

                            ' Each page after the first may hold at most one Form ID field.
                            For iCurPageIndex = 1 To Me.Pages.Count - 1
                                If Me.Pages(iCurPageIndex).IDCount(eIDType) > 1 Then
                                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidFormIDMultiple, iCurPageIndex + 1, Me.Pages(iCurPageIndex).IDCount(eIDType)))

                                End If

                            Next

                            Return True

                        Else
                            Throw New InvalidOperationException(My.Resources.ExceptionInvalidFormIDMissingFormIDFirstPage)

                        End If
                    Else
                        Throw New InvalidOperationException(My.Resources.ExceptionInvalidFormNoPages)

                    End If
                Case rooIDType.Page
                    Dim iIDFieldIndex As Integer
                    Dim iCurPageIndex As Integer
                    Dim iIncrementBy As Integer
                    Dim oPageHashTable As New Dictionary(Of String, Integer)

                    ' And on two Booleans gives the same result as AndAlso here; 2 steps over
                    ' whole duplex sheets.
                    iIncrementBy = If(Me.Duplex And Me.ReadType <> rooTemplateReadType.Office, 2, 1)

                    For iCurPageIndex = 0 To Me.Pages.Count - 1 Step iIncrementBy
                        iIDFieldIndex = Me.Pages(iCurPageIndex).IDFieldIndex(eIDType, iQuestionIndex)

                        ' A sheet passes when its front side has a Page ID, or, in paired mode,
                        ' when its back side does; otherwise it throws with the 1-based page
                        ' number.
                        If iIDFieldIndex < 0 Then
                            If iIncrementBy = 2 Then
                                If Me.Pages.Exists(1 + iCurPageIndex) Then
                                    'Complementary SingleSheet processing: Even Sheets (those not 
                                    'in the HeaderPage range) to only that the respective Odd Sides
                                    'are used.  Remark therefore checks the ID on the Odd Sides only
                                    'while ignoring it on the Even Sides.  This will quicken processing.

                                    iIDFieldIndex = Me.Pages(iCurPageIndex + 1).IDFieldIndex(eIDType, iQuestionIndex)

                                    If iIDFieldIndex < 0 Then
                                        Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDMissing, iCurPageIndex + 1))

                                    End If
                                Else
                                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDMissing, iCurPageIndex + 1))

                                End If
                            Else
                                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDMissing, iCurPageIndex + 1))

                            End If
                        Else
                            ' The dictionary maps each Page ID value to the page that first used
                            ' it, with the default, case-sensitive key comparison; a repeat throws
                            ' with both 1-based page numbers.
                            If oPageHashTable.ContainsKey(Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) Then
                                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDDuplicates, oPageHashTable.Item(Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) + 1, iCurPageIndex + 1))

                            Else
                                oPageHashTable.Item(Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) = iCurPageIndex

                            End If
                        End If

                        'complementary singlesheet processing
                        If iIncrementBy = 2 Then
                            If Me.Pages.Exists(1 + iCurPageIndex) Then
                                iIDFieldIndex = Me.Pages(iCurPageIndex + 1).IDFieldIndex(eIDType, iQuestionIndex)

                                If iIDFieldIndex >= 0 Then
                                    ' A back side may repeat the ID of its own front side, but an
                                    ' ID taken from any other page throws.
                                    If oPageHashTable.ContainsKey(Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) Then
                                        'Earlier value in the hastable MUST be that associated with 
                                        'this sheet (side) -- Only then should there be an error here!

                                        If oPageHashTable.Item(Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) <> iCurPageIndex Then
                                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDDuplicates, oPageHashTable.Item(Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) + 1, iCurPageIndex + 2))

                                        End If
                                    End If

                                    ' The back side then takes over the entry, so a later sheet
                                    ' reusing this ID is reported against the back page.
                                    oPageHashTable.Item(Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDValue) = iCurPageIndex + 1

                                End If
                            End If
                        End If

                        ' Any checked page holding more than one Page ID field throws.
                        If Me.Pages(iCurPageIndex).IDCount(eIDType) > 1 Then
                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDMultiple, iCurPageIndex + 1, Me.Pages(iCurPageIndex).IDCount(eIDType)))

                        End If

                        'complementary singlesheet processing
                        If iIncrementBy = 2 Then
                            If Me.Pages.Exists(1 + iCurPageIndex) Then
                                If Me.Pages(iCurPageIndex + 1).IDCount(eIDType) > 1 Then
                                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidPageIDMultiple, iCurPageIndex + 2, Me.Pages(iCurPageIndex + 1).IDCount(eIDType)))

                                End If
                            End If
                        End If

                    Next

                    Return True

                ' Respondent IDs require valid Page IDs, none on header pages, one on each later
                ' sheet, and at least one with IDAdd set.
                Case rooIDType.Respondent
                    Dim bHidden As Boolean
                    Dim bPageIDValid As Boolean
                    Dim iIDFieldIndex As Integer
                    Dim iCurPageIndex As Integer

                    Try
                        ' Any exception from the nested Page check is swallowed, leaving
                        ' bPageIDValid False, so the caller sees only the Respondent message.
                        bPageIDValid = IDFieldsValid(rooIDType.Page)

                    Catch ex As Exception
                        'ignore errors. assume not valid because pageid invalid
                    End Try

                    If Not bPageIDValid Then
                        Throw New InvalidOperationException(My.Resources.ExceptionInvalidRespondentIDInvalidPageID)

                    End If

                    'Verify that Respondent IDs aren't used on Header Pages.
                    For iCurPageIndex = 0 To Me.HeaderPageCount - 1
                        iIDFieldIndex = Me.Pages(iCurPageIndex).IDFieldIndex(eIDType, iQuestionIndex)

                        If iIDFieldIndex >= 0 Then
                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDHeaderPages, iCurPageIndex + 1))

                        End If
                    Next

                    'Continue checking only sheets that follow HeaderPages.
                    Dim iIncrementBy = If(Duplex And Me.ReadType <> rooTemplateReadType.Office, 2, 1)

                    ' Checking starts right after the header pages; in paired mode the step of 2
                    ' counts sheets from there.
                    For iCurPageIndex = HeaderPageCount To Me.Pages.Count - 1 Step iIncrementBy
                        iIDFieldIndex = Me.Pages(iCurPageIndex).IDFieldIndex(eIDType, iQuestionIndex)

                        If iIDFieldIndex < 0 Then
                            If iIncrementBy = 2 Then
                                If Me.Pages.Exists(1 + iCurPageIndex) Then
                                    'Complementary SingleSheet processing: Even Sheets (those not 
                                    'in the HeaderPage range) to only that the respective Odd Sides
                                    'are used.  Remark therefore checks the ID on the Odd Sides only
                                    'while ignoring it on the Even Sides.  This will quicken processing.

                                    iIDFieldIndex = Me.Pages(iCurPageIndex + 1).IDFieldIndex(eIDType, iQuestionIndex)

                                    If iIDFieldIndex < 0 Then
                                        Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDMissingSheetBased, iCurPageIndex + 1))
                                    Else
                                        ' bHidden, once set, stays True; it records whether any
                                        ' respondent ID question found so far has IDAdd set.
                                        bHidden = If(bHidden OrElse Me.Pages(iCurPageIndex + 1).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDAdd, True, False)

                                    End If
                                Else
                                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDMissingPageBased, iCurPageIndex + 1))

                                End If
                            Else
                                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDMissingPageBased, iCurPageIndex + 1))

                            End If
                        Else
                            bHidden = If(bHidden OrElse Me.Pages(iCurPageIndex).Fields(iIDFieldIndex).Questions(iQuestionIndex).IDAdd, True, False)

                        End If

                        If Me.Pages(iCurPageIndex).IDCount(eIDType) > 1 Then
                            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDMultiple, iCurPageIndex + 1, Me.Pages(iCurPageIndex).IDCount(eIDType)))

                        End If

                        'complementary singlesheet processing
                        If iIncrementBy = 2 Then
                            If Me.Pages.Exists(1 + iCurPageIndex) Then
                                If Me.Pages(iCurPageIndex + 1).IDCount(eIDType) > 1 Then
                                    Throw New InvalidOperationException(String.Format(My.Resources.ExceptionInvalidRespondentIDMultiple, iCurPageIndex + 2, Me.Pages(iCurPageIndex + 1).IDCount(eIDType)))

                                End If
                            End If
                        End If

                    Next

                    ' All sheets can carry IDs and still fail here if none of their ID questions
                    ' has IDAdd set.
                    If Not bHidden Then
                        Throw New InvalidOperationException(My.Resources.ExceptionInvalidRespondentIDHidden)

                    End If

                    Return True

                Case Else
                    ' Any, None and ReadHeadCheck have no rules here and return False without
                    ' throwing.
                    Return False

            End Select

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Hands this template to NextLink and returns its result, once authentication is confirmed.
    ''' </summary>
    Public Function GetNextLinkGroup() As Integer

        If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

        Return NextLink(Me)

    End Function

#End Region

#Region " shared method(s) "

    ''' <summary>
    ''' Shared and free of any authentication check; it forwards the three file names to
    ''' SaveBatchTemplate and returns its result.
    ''' </summary>
    Public Shared Function SaveBatch(ByVal sBatchTemplate As String, ByVal sTemplate As String, ByVal sHeaderTemplatesArr() As String) As Boolean

        Try
            Return SaveBatchTemplate(sBatchTemplate, sTemplate, sHeaderTemplatesArr)

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Builds a new template, marks it authenticated and merges the list into it; Nothing means
    ''' that MergeBatch reported failure.
    ''' </summary>
    Public Shared Function Merge(ByVal oTemplates As List(Of Template)) As Template

        Try
            Dim oMergeTemplate As New Template

            ' The merged template has no serial number or code of its own, so it is marked
            ' authenticated directly in order to pass the checks inside MergeBatch.
            oMergeTemplate.SetAuthenticated(True)

            If MergeBatch(oTemplates, oMergeTemplate) Then
                Return oMergeTemplate

            End If

            Return Nothing

        Catch ex As Exception
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Small values round to whole hundredths: 7 twips is about 0.49, giving 0, and 8 twips is
    ''' about 0.56, giving 1.
    ''' </summary>
    Public Shared Function TwipsTo100DPI(ByVal iValue As Integer) As Integer

        ' 1440 twips make an inch, so one hundredth of an inch is 14.4 twips. 1440 gives 100, and
        ' 720 gives 50. The result is rounded to a whole number, halves away from zero.
        Return CInt(Math.Round(iValue / 14.4, MidpointRounding.AwayFromZero))

    End Function

#End Region


#Region " IDisposable "

    ''' <summary>
    ''' Set once the managed cleanup has run, so repeated Dispose calls do nothing.
    ''' </summary>
    Private bDisposed As Boolean = False

    ''' <summary>
    ''' Deletes the page image files; page and field objects are left in memory as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)

        If Not bDisposed Then
            ' Only a call with bDisposing True deletes files and sets bDisposed; a call with False
            ' changes nothing.
            If bDisposing Then
                For Each oPage In Pages
                    Try
                        ' Delete failures are ignored for each page, so one locked file does not
                        ' keep the others on disk.
                        If (File.Exists(oPage.ImageFile)) Then
                            File.Delete(oPage.ImageFile)

                        End If

                    Catch ex As Exception
                        'ignore delete errors.

                    End Try

                Next

                bDisposed = True

            End If
        End If

    End Sub

#End Region

End Class
