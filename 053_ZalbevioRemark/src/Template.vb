' Holds a form template made of pages, their fields and each field's questions, together with page
' layout settings and a gate that most operations check before they run. Authenticate must succeed
' before reading, saving, copying, merging or position-based lookups, or those calls throw
' InvalidOperationException. Reading, saving, merging and link numbering are handed to Utilities,
' with this instance passed in as the target or source. Position-based lookups treat all pages,
' fields and questions as one running item sequence, and in that sequence fields flagged as later
' parts of a link group are skipped so each group is counted once. Shared helpers convert between
' points, twips and DPI pixel units.
Imports System.Globalization.CultureInfo
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices

Partial Public Class Template
  Inherits ItemBase

#Region "Declares"

  ''' <summary>
  ''' A single lock object shared by every Template instance, for code that must serialise work on
  ''' template images across instances.
  ''' </summary>
  Friend Shared Property ImageLock As New Object

  ''' <summary>
  ''' Clear sets every layout field to its default but does not touch the authentication fields, so
  ''' a new instance starts with Authenticated False.
  ''' </summary>
  Public Sub New()
    Clear()
  End Sub

  ''' <summary>
  ''' A failed authentication does not throw here; callers must check Authenticated or
  ''' AuthenticationStatus. Use the shared Get if a failure should raise an exception instead.
  ''' </summary>
  Public Sub New(serialNumber As String, authenticationCode As String)
    Clear()
    Authenticate(serialNumber, authenticationCode)
  End Sub

  ''' <summary>
  ''' The tuple carries the serial number first and the authentication code second, the same order
  ''' the two-string constructor takes.
  ''' </summary>
  Public Sub New(credentials As (String, String))
    Clear()
    Authenticate(credentials)
  End Sub

  ''' <summary>
  ''' Builds a template and authenticates it in one step. A rejected serial number or code raises
  ''' ArgumentException, with the status text that Authenticate left behind placed in the message.
  ''' </summary>
  Public Overloads Shared Function [Get](serialNumber As String, authenticationCode As String) As Template
    Dim newTemplate As New Template
    ' The constructor has already called Clear, so calling it again here leaves the same default
    ' state.
    newTemplate.Clear()

    If Not newTemplate.Authenticate(serialNumber, authenticationCode) Then
      Throw New ArgumentException(String.Format(InvariantCulture, My.Resources.ExceptionTemplateFailedAuthentication, newTemplate.AuthenticationStatus))
    End If

    Return newTemplate
  End Function

  ''' <summary>
  ''' This should not be used by the end user except to reverse the
  ''' cloud licensing process which should only be used in the offline process of determining
  ''' licensing status.
  ''' </summary>
  ''' <param name="value">A boolean value identifying whether this template is still authenticated.</param>
  ''' <remarks></remarks>
  Friend Overloads Sub SetAuthenticated(value As Boolean)
    _Authenticated = value

    ' The status label is kept in step with the flag, so AuthenticationStatus always matches
    ' Authenticated after this call.
    _AuthenticationStatus = If(value, My.Resources.LabelAuthenticated, My.Resources.LabelNotAuthenticated)
  End Sub

  ''' <summary>
  ''' Item1 is the serial number and Item2 is the authentication code.
  ''' </summary>
  Public Overloads Function Authenticate(credentials As (String, String)) As Boolean
    Return Authenticate(credentials.Item1, credentials.Item2)
  End Function

  ''' <summary>
  ''' Returns the new authentication state and also stores it. Because both fields are reset first,
  ''' a failed call removes any earlier successful authentication on this instance.
  ''' </summary>
  Public Overloads Function Authenticate(serialNumber As String, authenticationCode As String) As Boolean
    Try
      ' Resetting before any check means an early return or an exception never leaves a stale True
      ' behind.
      _Authenticated = False
      _AuthenticationStatus = String.Empty

      ' Only an 8-character serial number with a 32-character code goes on to the security check.
      ' For example, a 7-character serial returns False at once and leaves AuthenticationStatus
      ' empty rather than setting a failure label.
      If String.IsNullOrWhiteSpace(serialNumber) OrElse String.IsNullOrWhiteSpace(authenticationCode) OrElse
         serialNumber.Length <> 8 OrElse authenticationCode.Length <> 32 Then Return _Authenticated

      Dim securityManager As New Security.Manager()
      _Authenticated = securityManager.Authenticate("YOUR_PUBLIC_KEY", serialNumber, authenticationCode)
      ' The manager's status text is stored on success and on rejection alike, so callers can show
      ' why a code was refused.
      _AuthenticationStatus = securityManager.Status

      Return _Authenticated

    Catch ex As Exception
      ' The failure label is set before the exception is rethrown through ExceptionDispatchInfo,
      ' which keeps the original stack trace for the caller.
      _AuthenticationStatus = My.Resources.LabelAuthenticationFailed
      ExceptionDispatchInfo.Capture(ex).Throw()
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Requires authentication. Scalar settings are copied value by value, while the pages and
  ''' attributes are copied through their own Copy methods. State is not copied, so the clone keeps
  ''' the Nothing that Clear gave it.
  ''' </summary>
  Public Overloads Function Copy(Optional keepFieldLinks As Boolean = False, Optional keepKeys As Boolean = False) As Template
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim clone As New Template()

    clone._Authenticated = _Authenticated
    clone._AuthenticationStatus = _AuthenticationStatus
    clone._Columns = Columns
    clone._ColumnWidth = ColumnWidth
    clone._CompatibleVersion = CompatibleVersion
    clone._Description = Description
    clone._Duplex = Duplex
    clone._Editable = Editable
    clone._FileName = FileName
    clone._HardwareScore = HardwareScore
    clone._HeaderCount = HeaderCount
    clone._HeaderItemCount = HeaderItemCount
    clone._HeaderPageCount = HeaderPageCount
    ' By default the clone gets a fresh GUID key so it can sit beside the source in keyed
    ' collections. Pass keepKeys to reuse the source key.
    clone.Key = If(keepKeys, Key, Guid.NewGuid().ToString())
    clone._KeyName = KeyName
    clone._Manufacturer = Manufacturer
    clone._Orientation = Orientation
    clone._PageHeight = PageHeight
    ' The two flags are passed down, so the page copy decides on its own whether field links and
    ' keys are kept.
    clone._Pages = Pages.Copy(keepFieldLinks, keepKeys)
    clone._PageWidth = PageWidth
    clone._RowBottomMargin = RowBottomMargin
    clone._RowTopMargin = RowTopMargin
    clone._Tag = Tag
    clone._Type = Type
    clone._Valid = Valid
    clone._Version = Version

    ' Attributes is filled by adding to the clone's existing collection, which Clear has already
    ' emptied.
    clone.Attributes.AddRange(Attributes.Copy())

    Return clone
  End Function

  ''' <summary>
  ''' Restores the defaults a new, empty template uses: a portrait 8.5 by 11 page, Office read type,
  ''' editable, not valid, and no pages or attributes. The constructors call this before any
  ''' authentication.
  ''' </summary>
  Public Sub Clear()
    If _Pages IsNot Nothing Then
      _Pages.Clear()
    Else
      _Pages = New Pages()
    End If

    ' Attributes is cleared in place rather than replaced, so any reference held elsewhere sees
    ' the empty collection.
    Attributes.Clear()

    _Columns = 0
    _ColumnWidth = 0.167F
    ' CStr turns the enum into its numeric text, so CompatibleVersion becomes "8" here and Version
    ' becomes "9" further down.
    _CompatibleVersion = CStr(VersionType.CompatibleWithoutCloudAsync)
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
    _Orientation = FormOrientation.Portrait
    ' Height and width are set for portrait, 11 by 8.5; Orientation is set separately and does not
    ' swap them.
    _PageHeight = 11
    _PageWidth = 8.5
    _Pages = New Pages()
    _Type = ReadType.Office
    _RowTopMargin = 0.05F
    _RowBottomMargin = 0.05F
    ' State is the caller's own object and is dropped on Clear.
    _State = Nothing
    _Tag = String.Empty
    _Valid = False
    _Version = CStr(VersionType.Current)
  End Sub

  ''' <summary>
  ''' Returns True only when every page's ImageFile is present on disk. A template with no pages
  ''' returns True because the loop never runs.
  ''' </summary>
  Public Function HasImages() As Boolean
    For Each _Page In Pages.Values
      If Not IO.File.Exists(_Page.ImageFile) Then Return False
    Next

    Return True
  End Function


#Region "Declare Structures"

  ''' <summary>
  ''' Values follow declaration order from 0, so inserting a member shifts the value of every member
  ''' after it.
  ''' </summary>
  Public Enum BlanksFlag
    All
    IgnoreLeadingTrailing
    IgnoreAll
    IgnoreLeading
    IgnoreTrailing
  End Enum

  ''' <summary>
  ''' Values are implicit and run from 0 in declaration order; adding a member anywhere but the end
  ''' renumbers the members that follow.
  ''' </summary>
  Public Enum BarcodeFieldType
    None
    Auto
    Code39
    CodaBar
    Interleaved2of5
    Code11
    Code93
    Code128
    EAN13
    EAN8
    UPCA
    UPCE
    PDF417
    Industrial2of5
    Datalogic2of5
    Matrix2of5
    Airline2of5
    Ucc128
    Patch
    Code32
    Postnet
    DataMatrix
    QRCode
    Code39Extended
    Plesy
    Trioptic
    Code39FullAscii
  End Enum

  ''' <summary>
  ''' Undefined, -999, serves as an out-of-range marker, and RoundDecimals holds the decimal-place
  ''' count 3.
  ''' </summary>
  Public Enum ConstantValues As Integer
    Undefined = -999
    RoundDecimals = 3
  End Enum

  Public Enum DataType
    None = -1
    Numeric = 1
    Text = 2
    AlphaNumeric = 3
  End Enum

  ''' <summary>
  ''' Bit flags, so colours combine with Or; All is 1 Or 2 Or 4, which equals 7.
  ''' </summary>
  Public Enum DropOutColor
    None = 0
    Red = 1
    Green = 2
    Blue = 4
    All = (Red Or Green Or Blue)
  End Enum

  Public Enum FieldOrientation
    None = -1
    Horizontal = 1
    Vertical = 2
  End Enum

  Public Enum FormOrientation
    None = -1
    Portrait = 0
    Landscape = 1
  End Enum

  ''' <summary>
  ''' Group3 and Group32D share the value 1, so once a value is stored the two cannot be told apart.
  ''' </summary>
  Public Enum ImageClipCompression
    Unknown = -1
    Uncompressed = 0
    Group3 = 1
    Group32D = 1
    Group4 = 3
    LZW = 4
  End Enum

  Public Enum ImageClipType
    Unknown = -1
    PCXDCX = 0
    TIF = 1
    PDF = 2
    JPG = 3
    PNG = 4
  End Enum

  Public Enum ImageFieldType
    None = 0
    Clip = 1
    ClipData = 2
    DataEntry = 3
  End Enum

  Public Enum OCRFieldType
    None = 0
    Simple
    MODI
    Tesseract
    Abbyy
    Google
    Microsoft
    Zone
    Free
    Zone_Caps
  End Enum

  Public Enum ICRFieldType
    None = 0
    Abbyy = 1
    Google = 2
    Microsoft = 3
  End Enum

  Public Enum OMRFieldType
    None = 0
    Mult
    Grid
    Add
    [Boolean]
    Binary
    List
    Rank
    FlexRank
    FlexMult
    CircleVertical
    CircleHorizontal
    BoxVertical
    BoxHorizontal
  End Enum

  ''' <summary>
  ''' None is an alias of NotAllowed, value 0; negative values select a policy for multiple marks,
  ''' and AllowAll is +1.
  ''' </summary>
  Public Enum OMRMultipleResponses
    NoDiscriminate = -2
    SelectBest = -1
    NotAllowed = 0
    ''' <summary>
    ''' No multiple responses: the same as NotAllowed.
    ''' </summary>
    None = NotAllowed
    AllowAll = +1
  End Enum

  Public Enum ReadType
    None
    Office
    Classic
    Interactive
    KeyedEntry
    StarOcr
  End Enum

  Public Enum IDType
    Any = -1
    None = 0
    Form = 1
    Page = 2
    Respondent = 3
    ReadHeadCheck = 4
  End Enum

  Public Enum RecognitionType
    None
    OMR
    Image
    Barcode
    OCR
    ICR
  End Enum

  ''' <summary>
  ''' Stored as Short so the defaults stay whole numbers; OMR and Image share 3.
  ''' </summary>
  Public Enum ThresholdDefault As Short
    ' ** Use enum for pct to avoid problems with different locales and their number text display
    OMR = 3
    Image = 3
    OCR = 70
    ICR = 50
  End Enum

  ''' <summary>
  ''' Current and CompatibleWithCloudAsync are both 9, so a value of 9 matches either name in
  ''' comparisons.
  ''' </summary>
  Public Enum VersionType
    None = 0
    Current = 9
    ' ReSharper disable InconsistentNaming
    CompatibleWithCloudAsync = 9
    CompatibleWithoutCloudAsync = 8
    ' ReSharper restore InconsistentNaming
  End Enum

#End Region

#End Region

#Region "Properties"

  ''' <summary>
  ''' Declared WithEvents so that _Pages_GetParent stays attached to whichever Pages instance is
  ''' assigned here, including the new ones Clear and Copy assign.
  ''' </summary>
  Private WithEvents _Pages As Pages = Nothing

  ''' <summary>
  ''' Creates the collection on first read if Dispose or anything else has set the field to Nothing,
  ''' so callers never receive Nothing.
  ''' </summary>
  Public ReadOnly Property Pages As Pages
    Get
      If _Pages Is Nothing Then _Pages = New Pages()
      Return _Pages
    End Get
  End Property
  ''' <summary>
  ''' These initializers run before the constructor body, and Clear then overwrites most of them.
  ''' The values a caller first sees, such as Portrait and Office, are therefore the ones set in
  ''' Clear.
  ''' </summary>
  Public Property State As Object = Nothing
  Public Property PageHeight As Double
  Public Property PageWidth As Double
  Public Property Orientation As FormOrientation = FormOrientation.None
  Public Property FileName As String = String.Empty
  Public Property KeyName As String = String.Empty
  Public Property HeaderCount As Integer
  Public Property HeaderPageCount As Integer
  Public Property HeaderItemCount As Integer
  Public Property Version As String = String.Empty
  Public Property CompatibleVersion As String = String.Empty
  Public Property Manufacturer As String = String.Empty
  Public Property Description As String = String.Empty
  Public Property Editable As Boolean
  Public Property Valid As Boolean
  Public Property Duplex As Boolean
  Public Property HardwareScore As Boolean

  Public Property Tag As String = String.Empty
  Public Property Type As ReadType = ReadType.None
  Public Property ColumnWidth As Single = 0.167F
  Public Property Columns As Integer
  Public Overloads Property RowTopMargin As Single = 0.05F
  Public Overloads Property RowBottomMargin As Single = 0.05F

  ''' <summary>
  ''' Set only by Authenticate, SetAuthenticated and Copy; every gated method reads this field
  ''' directly.
  ''' </summary>
  Private _Authenticated As Boolean
  Private _AuthenticationStatus As String = String.Empty

  Public ReadOnly Property Authenticated As Boolean
    Get
      Return _Authenticated
    End Get
  End Property

  Public ReadOnly Property AuthenticationStatus As String
    Get
      Return _AuthenticationStatus
    End Get
  End Property

  ''' <summary>
  ''' Counts every field on every page, including fields that are later parts of a link group,
  ''' unlike QuestionCount, which skips them.
  ''' </summary>
  Public Overloads Function FieldCount() As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      count += _Page.Fields.Count
    Next

    Return count
  End Function

  ''' <summary>
  ''' Applies the predicate to each field on each page and sums the matches; link-group followers
  ''' are tested too.
  ''' </summary>
  Public Overloads Function FieldCount(match As Func(Of Field, Boolean)) As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      count += (From _Field In _Page.Fields.Values
                Where match(_Field)).Count
    Next

    Return count
  End Function

  ''' <summary>
  ''' Fields flagged IsSubsequentPartOfLinkGroup are skipped, so a linked group's questions are
  ''' counted once through its first field.
  ''' </summary>
  Public Overloads Function QuestionCount() As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      For Each _Field In _Page.Fields.Values
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For
        count += _Field.Questions.Count
      Next
    Next

    Return count
  End Function

  Public Overloads Function QuestionCount(match As Func(Of Question, Boolean)) As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      For Each _Field In _Page.Fields.Values
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For
        count += (From _Question In _Field.Questions.Values
                  Where match(_Question)).Count
      Next
    Next

    Return count
  End Function

  ''' <summary>
  ''' The field predicate runs before the link-group check, so a follower field may still be passed
  ''' to fieldMatch even though its questions are never counted.
  ''' </summary>
  Public Overloads Function QuestionCount(fieldMatch As Func(Of Field, Boolean), questionMatch As Func(Of Question, Boolean)) As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      For Each _Field In _Page.Fields.Values.Where(fieldMatch)
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For
        count += (From _Question In _Field.Questions.Values
                  Where questionMatch(_Question)).Count
      Next
    Next

    Return count
  End Function

  ''' <summary>
  ''' A recognition type of None means no type filter, so this returns every question of every
  ''' non-follower field.
  ''' </summary>
  Public Overloads Function Questions() As List(Of Question)
    Const recogType As RecognitionType = RecognitionType.None
    Return Questions(Nothing, recogType, Nothing, Nothing)
  End Function

  ''' <summary>
  ''' Retrieves all questions in the template of the requested recognition type
  ''' </summary>
  ''' <param name="recogType">The type of questions (OMR, Image, Text)</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Function Questions(
recogType As RecognitionType
) As List(Of Question)

    Return Questions(Nothing, recogType, Nothing, Nothing)
  End Function

  Public Overloads Function Questions(
questionMatch As Func(Of Question, Boolean)
) As List(Of Question)

    Return Questions(Nothing, RecognitionType.None, Nothing, questionMatch)
  End Function

  Public Overloads Function Questions(
recogType As RecognitionType,
fieldMatch As Func(Of Field, Boolean),
questionMatch As Func(Of Question, Boolean)
) As List(Of Question)

    Return Questions(Nothing, recogType, fieldMatch, questionMatch)
  End Function

  ''' <summary>
  ''' Walks pages, then fields, then questions in collection order, applying each filter at its
  ''' level; a Nothing predicate is replaced with a plain non-null test. Each question is added
  ''' once, in template order.
  ''' </summary>
  Public Overloads Function Questions(
pageMatch As Func(Of Page, Boolean),
recogType As RecognitionType,
fieldMatch As Func(Of Field, Boolean),
questionMatch As Func(Of Question, Boolean)
) As List(Of Question)

    Dim result As New List(Of Question)

    If pageMatch Is Nothing Then pageMatch = Function(_Page) _Page IsNot Nothing
    If fieldMatch Is Nothing Then fieldMatch = Function(_Field) _Field IsNot Nothing
    If questionMatch Is Nothing Then questionMatch = Function(_Question) _Question IsNot Nothing

    For Each _kvpPage In Pages
      ' A page that fails pageMatch is turned into Nothing so the single check below skips it.
      Dim _Page = If(pageMatch(_kvpPage.Value), _kvpPage.Value, Nothing)
      If _Page Is Nothing Then Continue For

      For Each _kvpField In _Page.Fields
        ' The recognition type is checked before fieldMatch runs, so fieldMatch sees only fields
        ' of the requested type.
        If recogType <> RecognitionType.None AndAlso
           recogType <> _kvpField.Value.RecognitionType Then Continue For
        Dim _Field = If(fieldMatch(_kvpField.Value), _kvpField.Value, Nothing)
        ' Link-group followers are dropped even when they pass fieldMatch, matching how the
        ' counting methods treat them.
        If _Field Is Nothing OrElse _Field.IsSubsequentPartOfLinkGroup Then Continue For

        For Each _kvpQuestion In _Field.Questions
          Dim _Question = If(questionMatch(_kvpQuestion.Value), _kvpQuestion.Value, Nothing)
          If _Question Is Nothing Then Continue For

          result.Add(_Question)
        Next
      Next
    Next

    Return result
  End Function

  Public Overloads Function Fields() As List(Of Field)
    Return Fields(Nothing, Nothing)
  End Function

  Public Overloads Function Fields(fieldMatch As Func(Of Field, Boolean)) As List(Of Field)
    Return Fields(Nothing, fieldMatch)
  End Function

  ''' <summary>
  ''' Unlike Questions, this keeps link-group follower fields, so its result can be longer than the
  ''' number of fields whose questions are reported.
  ''' </summary>
  Public Overloads Function Fields(
pageMatch As Func(Of Page, Boolean),
fieldMatch As Func(Of Field, Boolean)
) As List(Of Field)

    Dim result As New List(Of Field)

    If pageMatch Is Nothing Then pageMatch = Function(_Page) _Page IsNot Nothing
    If fieldMatch Is Nothing Then fieldMatch = Function(_Field) _Field IsNot Nothing

    For Each _kvpPage In Pages
      Dim _Page = If(pageMatch(_kvpPage.Value), _kvpPage.Value, Nothing)
      If _Page Is Nothing Then Continue For

      For Each _kvpField In _Page.Fields
        Dim _Field = If(fieldMatch(_kvpField.Value), _kvpField.Value, Nothing)
        If _Field Is Nothing Then Continue For

        result.Add(_Field)
      Next
    Next

    Return result
  End Function

  ''' <summary>
  ''' Sums each page's own item count for the given attribute filter; None is passed through to the
  ''' pages unchanged.
  ''' </summary>
  Public Function ItemCount(Optional ByVal itemType As Page.rooItemAttribute = Page.rooItemAttribute.None) As Integer
    Dim count As Integer

    For Each _Page In Pages.Values
      count += _Page.ItemCount(itemType)
    Next

    Return count
  End Function

#End Region

#Region "Declare Methods"

  ''' <summary>
  ''' Marks the template read-only before loading, so Save refuses to write it while Editable stays
  ''' False.
  ''' </summary>
  Public Function ReadBatch(batchTemplateFile As String, Optional defaultTemplateDirectory As String = Nothing) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    _Editable = False

    Return Utilities.ReadBatchTemplate(Me, batchTemplateFile, defaultTemplateDirectory)
  End Function

  ''' <summary>
  ''' Unlike the byte and stream overloads, this one does not clear Editable itself and leaves the
  ''' forEdit choice to the reader.
  ''' </summary>
  Public Function Read(templateFile As String, Optional forEdit As Boolean = False) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Return Utilities.ReadTemplate(templateFile, Me, forEdit)
  End Function

  ''' <summary>
  ''' Byte-array input is always loaded read-only, with Editable cleared first.
  ''' </summary>
  Public Function Read(byteArr() As Byte) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    _Editable = False

    Return Utilities.ReadTemplate(byteArr, Me)
  End Function

  Public Function Read(stream As IO.Stream) As Boolean
    Return Read(stream, False)
  End Function

  ''' <summary>
  ''' The authentication check runs before the null check, so an unauthenticated call with a null
  ''' stream reports the authentication error.
  ''' </summary>
  Public Function Read(stream As IO.Stream, forEdit As Boolean) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
    If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))

    _Editable = False
    Return Utilities.ReadTemplate(stream, Me, forEdit)
  End Function

  ''' <summary>
  ''' Needs both authentication and Editable. The ByRef arguments receive the validity flag and any
  ''' warning text from the writer.
  ''' </summary>
  Public Function Save(templateFile As String, Optional ByRef isTemplateInvalid As Boolean = False, Optional ByRef warningMessage As String = Nothing,
   Optional registerFields As Boolean = True, Optional includeImages As Boolean = True,
   Optional forceSystemDefaultEncoding As Boolean = False) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)

    ' A bare file name has no directory part, so nothing is created and the file goes to the
    ' current directory.
    Dim templateDir = IO.Path.GetDirectoryName(templateFile)
    If Not String.IsNullOrEmpty(templateDir) AndAlso Not IO.Directory.Exists(templateDir) Then
      IO.Directory.CreateDirectory(templateDir)
    End If

    Return Utilities.SaveTemplate(templateFile, Me,
      isTemplateInvalid,
      warningMessage,
      registerFields, includeImages,
      forceSystemDefaultEncoding)
  End Function

  ''' <overloads>
  ''' Saves the template to the designated stream.
  ''' </overloads>
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <param name="stream">The stream to save the template into.</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Save(stream As IO.Stream) As Boolean
    ' Each stream overload fills the missing options with fixed defaults (not invalid, no warning,
    ' register fields, include images, no forced encoding) and lands in the six-argument version.
    Return Save(stream, False, Nothing, True, True, False)
  End Function

  Public Function Save(stream As IO.Stream, forceSystemDefaultEncoding As Boolean) As Boolean
    Return Save(stream, False, Nothing, True, True, forceSystemDefaultEncoding)
  End Function

  Public Function Save(stream As IO.Stream,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String) As Boolean
    Return Save(stream, isTemplateInvalid, warningMessage, True, True, False)
  End Function

  Public Function Save(stream As IO.Stream,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String, forceSystemDefaultEncoding As Boolean) As Boolean
    Return Save(stream, isTemplateInvalid, warningMessage, True, True, forceSystemDefaultEncoding)
  End Function


  ''' <overloads>
  ''' Saves the template to the designated stream.
  ''' </overloads>
  ''' <summary>
  ''' 
  ''' </summary>
  ''' <param name="stream">The stream to save the template into.</param>
  ''' <param name="registerFields">Whether or not the fields should be registered on save.</param>
  ''' <param name="includeImages">Whether or not the images should be included in the output.</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Save(stream As IO.Stream, registerFields As Boolean, includeImages As Boolean) As Boolean
    Return Save(stream, False, Nothing, registerFields, includeImages, False)
  End Function

  Public Function Save(stream As IO.Stream, registerFields As Boolean, includeImages As Boolean, forceSystemDefaultEncoding As Boolean) As Boolean
    Return Save(stream, False, Nothing, registerFields, includeImages, forceSystemDefaultEncoding)
  End Function

  Public Function Save(stream As IO.Stream,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String,
   registerFields As Boolean, includeImages As Boolean) As Boolean
    Return Save(stream, isTemplateInvalid, warningMessage, registerFields, includeImages, False)
  End Function

  ''' <summary>
  ''' All stream saves end here, where the authentication and editable checks run once before the
  ''' work goes to Utilities.SaveTemplate.
  ''' </summary>
  Public Function Save(stream As IO.Stream,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String,
   registerFields As Boolean, includeImages As Boolean, forceSystemDefaultEncoding As Boolean) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)

    Return Utilities.SaveTemplate(stream, Me, isTemplateInvalid, warningMessage, registerFields, includeImages, forceSystemDefaultEncoding)
  End Function

  ''' <overloads>
  ''' Saves the template to a byte array.
  ''' </overloads>
  ''' <summary>
  ''' Whether or not the template and images were successfully saved to the byte array.
  ''' </summary>
  ''' <param name="byteArr">A byte array that will contain the template when processed.</param>
  ''' <returns>A boolean value that identifies whether the </returns>
  ''' <remarks></remarks>
  Public Function Save(ByRef byteArr() As Byte) As Boolean
    Return Save(byteArr, False, Nothing, True, True, False)
  End Function

  Public Function Save(ByRef byteArr() As Byte, forceSystemDefaultEncoding As Boolean) As Boolean
    Return Save(byteArr, False, Nothing, True, True, forceSystemDefaultEncoding)
  End Function

  Public Function Save(ByRef byteArr() As Byte,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String) As Boolean
    Return Save(byteArr, isTemplateInvalid, warningMessage, True, True, False)
  End Function

  Public Function Save(ByRef byteArr() As Byte,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String, forceSystemDefaultEncoding As Boolean) As Boolean
    Return Save(byteArr, isTemplateInvalid, warningMessage, True, True, forceSystemDefaultEncoding)
  End Function

  Public Function Save(ByRef byteArr() As Byte,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String,
   registerFields As Boolean, includeImages As Boolean) As Boolean
    Return Save(byteArr, isTemplateInvalid, warningMessage, registerFields, includeImages, False)
  End Function

  ''' <overloads>
  ''' Saves the template to a byte array.
  ''' </overloads>
  ''' <summary>
  ''' Whether or not the template and images were successfully saved to the byte array.
  ''' </summary>
  ''' <param name="byteArr">A byte array that will contain the template when processed.</param>
  ''' <param name="registerFields">Whether or not the fields should be registered on save.</param>
  ''' <param name="includeImages">Whether or not the images should be included in the output.</param>
  ''' <returns>A boolean value that identifies whether the </returns>
  ''' <remarks></remarks>
  Public Function Save(ByRef byteArr() As Byte,
   ByRef isTemplateInvalid As Boolean, ByRef warningMessage As String,
   registerFields As Boolean, includeImages As Boolean, forceSystemDefaultEncoding As Boolean) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    If Not _Editable Then Throw New InvalidOperationException(My.Resources.ExceptionTemplateIsReadOnly)

    Dim didSave As Boolean

    ' The template is written to memory first, so byteArr is replaced only on success and
    ' otherwise keeps whatever the caller passed in.
    Using memStream As New IO.MemoryStream
      If Utilities.SaveTemplate(memStream, Me,
       isTemplateInvalid,
       warningMessage, registerFields, includeImages, forceSystemDefaultEncoding) Then

        memStream.Seek(0, IO.SeekOrigin.Begin)

        ' ToArray copies the whole buffer regardless of the stream position.
        byteArr = memStream.ToArray()
        didSave = True
      End If

    End Using

    Return didSave
  End Function


  ''' <summary>
  ''' Merges this template and appendTemplate, in that order, into this same instance. The result
  ''' comes from Utilities.MergeBatch.
  ''' </summary>
  Public Function Append(appendTemplate As Template) As Boolean
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim templates As New List(Of Template) From {Me, appendTemplate}

    Return Utilities.MergeBatch(templates, Me)
  End Function

  ''' <summary>
  ''' The position is a zero-based index into the template-wide item sequence. The field is found
  ''' through the question at that position.
  ''' </summary>
  Public Overloads Function GetField(position As Integer) As Field
    Dim pageIndex, fieldIndex, itemIndex As Integer

    Return GetField(position, pageIndex, fieldIndex, itemIndex)
  End Function

  Public Overloads Function GetField(position As Integer, ByRef pageIndex As Integer) As Field
    Dim fieldIndex, itemIndex As Integer

    Return GetField(position, pageIndex, fieldIndex, itemIndex)
  End Function

  Public Overloads Function GetField(position As Integer, ByRef pageIndex As Integer, ByRef fieldIndex As Integer) As Field
    Dim itemIndex As Integer

    Return GetField(position, pageIndex, fieldIndex, itemIndex)
  End Function

  ''' <summary>
  ''' Matches the field key ignoring case and returns the first hit in page and field order, or
  ''' Nothing when no key matches.
  ''' </summary>
  Public Overloads Function GetField(id As String) As Field
    Dim _Fields = Fields(Function(_Field) String.Equals(_Field.Key, id, StringComparison.OrdinalIgnoreCase))
    If Not _Fields.Any() Then Return Nothing
    Return _Fields.First()
  End Function

  ''' <summary>
  ''' Returns the parent field of the question found by GetQuestion, or Nothing when no question is
  ''' found.
  ''' </summary>
  Public Overloads Function GetField(position As Integer, ByRef pageIndex As Integer, ByRef fieldIndex As Integer, ByRef itemIndex As Integer) As Field
    Dim _Question = GetQuestion(position, pageIndex, fieldIndex, itemIndex)

    Return _Question?.Questions.Field
  End Function

  ''' <summary>
  ''' Searches through Questions, so questions on link-group follower fields are never matched.
  ''' </summary>
  Public Overloads Function GetQuestion(id As String) As Question
    Dim _Questions = Questions(Function(_Question) String.Equals(_Question.Key, id, StringComparison.OrdinalIgnoreCase))
    If Not _Questions.Any() Then Return Nothing
    Return _Questions.First()
  End Function

  Public Overloads Function GetQuestion(position As Integer) As Question
    Dim pageIndex, fieldIndex, itemIndex As Integer

    Return GetQuestion(position, pageIndex, fieldIndex, itemIndex)
  End Function

  Public Overloads Function GetQuestion(position As Integer, ByRef pageIndex As Integer) As Question
    Dim fieldIndex, itemIndex As Integer

    Return GetQuestion(position, pageIndex, fieldIndex, itemIndex)
  End Function

  Public Overloads Function GetQuestion(position As Integer, ByRef pageIndex As Integer, ByRef fieldIndex As Integer) As Question
    Dim itemIndex As Integer

    Return GetQuestion(position, pageIndex, fieldIndex, itemIndex)
  End Function

  ' NewIndexNode - Here we begin a series of functions and helper functions for dealing with the item array
  Public Overloads Function GetQuestion(Optional position As Integer = 0, Optional ByRef pageIndex As Integer = 0, Optional ByRef fieldIndex As Integer = 0,
                                        Optional ByRef itemIndex As Integer = 0) As Question

    ' Maps a flat item position to its question by keeping running totals per page, then per
    ' field. If nothing is found, pageIndex is left at Pages.Count because it doubles as the For
    ' counter.
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim runningCount As Integer

    ' Negative positions return Nothing without touching the ByRef indexes.
    If position < 0 Then Return Nothing

    For pageIndex = 0 To Pages.Count - 1
      Dim _Page = Pages(pageIndex)

      Dim newItemCount = _Page.ItemCount()
      runningCount += newItemCount

      ' The position lies on a later page, so this page's items are only added to the running
      ' total.
      If position >= runningCount Then Continue For
      ' The field totals start from the number of items on all earlier pages. For example, pages
      ' of 5 items and then 5 more: for page 1, runningCount is 10 and this start is 5.
      Dim fieldItemCount = runningCount - newItemCount

      For fieldIndex = 0 To _Page.Fields.Count - 1
        Dim _Field = _Page.Fields(fieldIndex)
        ' Follower fields are skipped here, so their items add nothing to the field totals.
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For

        Dim newFieldItemCount = _Field.ItemCount()
        fieldItemCount += newFieldItemCount

        If position >= fieldItemCount Then Continue For

        ' fieldIndex is overwritten with the field's own ReturnIndex, and the return that follows
        ' ends the loop.
        fieldIndex = _Field.ReturnIndex

        ' Offset of the position inside this field. Continuing the example, with fields of 2 and 3
        ' items on page 1, position 6 gives totals 5 then 7, so itemIndex is 6 - (7 - 2) = 1.
        itemIndex = position - (fieldItemCount - newFieldItemCount)

        ' Nothing is returned if the field has no question stored at that offset.
        Return If(_Field.Questions.Exists(itemIndex), _Field.Questions(itemIndex), Nothing)
      Next
    Next

    Return Nothing
  End Function
  ' End NewIndexNode

  Public Function GetItemIndex(pageIndex As Integer) As Integer
    Return GetItemIndex(pageIndex, True)
  End Function

  ''' <summary>
  ''' Returns the zero-based item index where a page starts when start is True, or where it ends
  ''' when start is False, and -1 if the page does not exist.
  ''' </summary>
  Public Function GetItemIndex(pageIndex As Integer, start As Boolean) As Integer
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    ' Starting at -1 lets the sums below land on zero-based indexes.
    Dim itemIndex As Integer = -1

    If Pages.Exists(pageIndex) Then
      For pageCounter = 0 To pageIndex - 1
        itemIndex += Pages(pageCounter).ItemCount()
      Next

      ' In VB, True converts to -1, so Math.Abs gives 1 for a page with items and 0 for an empty
      ' page. With pages of 3 and 4 items, page 1 gives -1+3+1 = 3 as its start and -1+3+4 = 6 as
      ' its end.
      itemIndex += If(start,
        Math.Abs(CInt(Pages(pageIndex).ItemCount() > 0)),
        Pages(pageIndex).ItemCount())
    End If

    Return itemIndex
  End Function

  Public Function GetItemIndex(pageIndex As Integer, fieldIndex As Integer) As Integer
    Return GetItemIndex(pageIndex, fieldIndex, True)
  End Function

  ''' <summary>
  ''' Same scheme as the page overload, extended to one field: the counts of earlier pages and
  ''' earlier fields on the page are summed, and then the start or end offset is added.
  ''' </summary>
  Public Function GetItemIndex(pageIndex As Integer, fieldIndex As Integer, start As Boolean) As Integer
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim itemIndex As Integer = -1

    If Pages.Exists(pageIndex) AndAlso Pages(pageIndex).Fields.Exists(fieldIndex) Then
      For pageCounter = 0 To pageIndex - 1
        itemIndex += Pages(pageCounter).ItemCount()
      Next
      Dim _Page = Pages(pageIndex)
      Dim _Field = _Page.Fields(fieldIndex)
      ' A follower field is replaced by the first field of its link group, so the index points at
      ' the group's shared items. The cast assumes that only OMRField instances are link-group
      ' members.
      If _Field.IsSubsequentPartOfLinkGroup Then fieldIndex = _Page.LinkFirst(DirectCast(_Field, OMRField).LinkGroup)
      For fieldCounter = 0 To fieldIndex - 1
        itemIndex += _Page.Fields(fieldCounter).ItemCount()
      Next
      ' The count used is the one for the resolved field, which is the group's first field when
      ' the link redirect above applied.
      itemIndex += If(start,
        Math.Abs(CInt(_Page.Fields(fieldIndex).ItemCount() > 0)),
        _Page.Fields(fieldIndex).ItemCount())
    End If

    Return itemIndex
  End Function

  ''' <summary>
  ''' The page, field and question indexes are returned by ByRef, with -1 in each when there is no
  ''' test-version question. The return value is the question's template-wide index.
  ''' </summary>
  Public Function GetTestVersionIndex(Optional ByRef pageIndex As Integer = 0, Optional ByRef fieldIndex As Integer = 0,
                                      Optional ByRef questionIndex As Integer = 0) As Integer
    Dim testPage As Page = Nothing
    Dim testField As Field = Nothing

    Dim _Question = GetTestVersionIdentifier(testPage, testField)

    If _Question IsNot Nothing Then
      pageIndex = testPage.ReturnIndex
      fieldIndex = testField.ReturnIndex
      questionIndex = _Question.ReturnIndex

      Return _Question.ReturnTemplateBasedIndex
    Else
      pageIndex = -1
      fieldIndex = -1
      questionIndex = -1

      Return -1
    End If
  End Function

  ''' <summary>
  ''' page and field are assigned as the loop goes, so when nothing is found they hold the last page
  ''' and field visited.
  ''' </summary>
  Public Overloads Function GetTestVersionIdentifier(Optional ByRef page As Page = Nothing,
                                                    Optional ByRef field As Field = Nothing) As Question
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    For Each pageItem In Pages.Values
      page = pageItem

      For Each fieldItem In page.Fields.Values
        field = fieldItem

        ' Followers are skipped, so a test-version question is found only through the first field
        ' of a link group.
        If field.IsSubsequentPartOfLinkGroup Then Continue For

        ' Only the first flagged question in each field counts, and the first such question in the
        ' template is returned.
        Dim identifier = (From q In field.Questions.Values
                          Where q.IsTestVersionIdentifier
                         ).FirstOrDefault
        If identifier IsNot Nothing Then Return identifier
      Next
    Next

    Return Nothing
  End Function

  ' NewIndexNode - Here we begin a series of functions and helper functions for dealing with the item array
  Public Function GetItemName(ByVal itemIndex As Integer) As String
    ' Throws when itemIndex is past the last item; a negative one gives the first name. The name
    ' is the uniquified one, so it may carry a numeric suffix.
    Dim itemNames As List(Of String) = Me.GetItemNames(itemIndex, itemIndex)
    Return itemNames(0)
  End Function

  ''' <summary>
  ''' Covers items 0 through ItemCount()-1. An empty template gives an end of -1, which
  ''' GetItemsByName treats as the last item.
  ''' </summary>
  Public Overloads Function GetItemNames() As List(Of String)
    Return GetItemNames(0, ItemCount() - 1)
  End Function

  Public Overloads Function GetItemNames(ByVal bAsQuestionText As Boolean) As List(Of String)
    Return GetItemNames(0, ItemCount() - 1, bAsQuestionText)
  End Function
  ''' <summary>
  ''' The name returned is the question text when it is not blank; otherwise the question name, and
  ''' then the field name, are used.
  ''' </summary>
  Public Function GetItemText(ByVal itemIndex As Integer) As String
    Dim itemNames As List(Of String) = Me.GetItemNames(itemIndex, itemIndex, True)
    Return itemNames(0)
  End Function

  ''' <summary>
  ''' Gets all the items in the template and returns them as a dictionary of names and associated Questions.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <ComVisible(False)>
  Public Overloads Function GetItemsByName() As Dictionary(Of String, Question)
    ' An endIndex of -1 means up to the last item.
    Return GetItemsByName(0, -1, False)
  End Function

  ''' <summary>
  ''' Gets all the items in the template and returns them as a dictionary of names and associated Questions.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <ComVisible(False)>
  Public Overloads Function GetItemsByName(ByVal startIndex As Integer, ByVal endIndex As Integer) As Dictionary(Of String, Question)
    Return GetItemsByName(startIndex, endIndex, False)
  End Function

  ''' <summary>
  ''' Gets the question names for all questions in the template by question.
  ''' </summary>
  ''' <param name="startIndex">The question index to start at when filling the output array.</param>
  ''' <param name="endIndex">The question index representing the last item in the array. Set to -1 to go to the end of the questions collection</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overloads Function GetItemsByName(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal asQuestionText As Boolean) As Dictionary(Of String, Question)
    ' Builds display names for all visible items in template order, makes them unique, then
    ' returns the requested slice as a name-to-question dictionary. Because the names are unique
    ' ignoring case, the dictionary adds never collide.
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim questionCounter As Integer = -1
    Dim totalItems As Integer = ItemCount()
    Dim questionNames As List(Of String) = New List(Of String)(totalItems)
    Dim itemQuestions As List(Of Question) = New List(Of Question)(totalItems)

    ' Bounds are resolved in this order: a negative end becomes the last item, and an end below
    ' the start is raised to the start. For example, (2, 0) returns just item 2.
    If endIndex < 0 Then endIndex = ItemCount() - 1
    If endIndex < startIndex Then endIndex = startIndex
    ' The range is checked against ItemCount(), and both ends must fall inside 0 to ItemCount()-1.
    If startIndex < 0 OrElse startIndex > totalItems - 1 OrElse endIndex > totalItems - 1 Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

    For Each _Page In Pages.Values
      For Each _Field In _Page.Fields.Values
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For
        For Each _Question In _Field.Questions.Values
          '## Only "visible" questions are added to the list built here.
          '##                we cannot doctor up the GetItemIndex() function as it will break other parts of the app that expect
          '##                the "real" index number to be returned from it.
          ' only add those items that are NOT disabled (id raised above)

          If _Question.IDType <> Template.IDType.None AndAlso Not _Question.IDAdd Then Continue For

          questionCounter += 1
          Dim itemName As String
          ' Question text is used only when requested and not blank after trimming.
          Select Case asQuestionText AndAlso _Question.QuestionText.Trim().Length > 0
            Case True
              itemName = _Question.QuestionText.Trim()
            Case Else
              ' Falls back from the question name to the field name, both trimmed.
              itemName = If(_Question.QuestionName.Trim().Length > 0, _Question.QuestionName.Trim(), _Field.FieldName.Trim())
          End Select

          questionNames.Add(itemName)
          itemQuestions.Add(_Question)
        Next
      Next
    Next

    ' Names are made unique across the whole template before slicing, so a name's suffix does not
    ' depend on the range asked for.
    questionNames = UniqueifyNames(questionNames)

    ' Names and questions were added in step, so the same GetRange keeps each name paired with its
    ' question.
    questionNames = questionNames.GetRange(startIndex, endIndex - startIndex + 1)
    itemQuestions = itemQuestions.GetRange(startIndex, endIndex - startIndex + 1)

    Dim returnDictionary As Dictionary(Of String, Question) = New Dictionary(Of String, Question)

    For Idx As Integer = 0 To questionNames.Count - 1
      returnDictionary.Add(questionNames(Idx), itemQuestions(Idx)) ''use the modified questionnames
    Next

    Return returnDictionary
  End Function

  ''' <summary>
  ''' A negative start becomes 0 here, while a negative end is resolved by GetItemsByName. The keys
  ''' come back in the order they were added.
  ''' </summary>
  Public Overloads Function GetItemNames(Optional startIndex As Integer = -1, Optional endIndex As Integer = -1, Optional asQuestionText As Boolean = False) As List(Of String)
    If startIndex < 0 Then startIndex = 0
    Return GetItemsByName(startIndex, endIndex, asQuestionText).Keys.ToList
  End Function

  'NOTE: For ItemIndex the doc says array index.  For QuestionIndex the doc says Index that may have gaps.
  Public Function GetQuestionName(ByVal questionIndex As Integer) As String
    ' Unlike the item-name methods, question names include ID questions; questionIndex counts
    ' every question of non-follower fields.
    Dim questionNames As List(Of String) = Me.GetQuestionNames(questionIndex, questionIndex)

    Return questionNames(0)
  End Function

  Public Function GetQuestionText(ByVal questionIndex As Integer) As String
    Dim questionNames As List(Of String) = Me.GetQuestionNames(questionIndex, questionIndex, True)

    Return questionNames(0)
  End Function

  Public Overloads Function GetQuestionNames(Optional startIndex As Integer = -1, Optional endIndex As Integer = -1, Optional asQuestionText As Boolean = False) _
 As List(Of String)
    ' Builds names for every question of non-follower fields in order, makes them unique, and
    ' returns the slice from startIndex to endIndex inclusive.
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Dim questionCounter As Integer = -1
    Dim totalQuestions As Integer = QuestionCount()
    Dim questionNames As List(Of String) = New List(Of String)(totalQuestions)

    If startIndex < 0 Then startIndex = 0
    ' Range rules match GetItemsByName, but the total comes from QuestionCount(), which skips
    ' link-group followers just as this loop does.
    If endIndex < 0 Then endIndex = totalQuestions - 1
    If endIndex < startIndex Then endIndex = startIndex
    If startIndex < 0 OrElse startIndex > totalQuestions - 1 OrElse endIndex > totalQuestions - 1 Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidQuestion)

    For Each _Page In Pages.Values
      For Each _Field In _Page.Fields.Values
        If _Field.IsSubsequentPartOfLinkGroup Then Continue For
        For Each _Question In _Field.Questions.Values
          questionCounter += 1
          Dim itemName As String

          Select Case asQuestionText AndAlso _Question.QuestionText.Trim().Length > 0
            Case True
              itemName = _Question.QuestionText.Trim
            Case Else
              itemName = If(
                _Question.QuestionName.Trim.Length > 0, _Question.QuestionName.Trim, _Field.FieldName.Trim)
          End Select

          questionNames.Add(itemName)
        Next
      Next
    Next

    ' Uniquifying happens before slicing, so indexes and suffixes stay stable whatever range is
    ' requested.
    questionNames = UniqueifyNames(questionNames)

    Return questionNames.GetRange(startIndex, endIndex - startIndex + 1)
  End Function
  ' End NewIndexNode

  Private Overloads Shared Function UniqueifyNames(names As List(Of String)) As List(Of String)
    ' Renames duplicates (compared ignoring case) by appending 1, 2, 3 and so on, changing the
    ' list in place and returning it. For example, A, B, a becomes A1, B, A2: the first copy is
    ' numbered too, and later copies take the first copy's casing.
    Dim performCheck As Boolean
    Dim i As Integer, referenceName As String, j As Integer, value As Integer
    Dim hasMatch As Boolean
    ' The outer loop repeats until a full pass renames nothing, because a new name such as A1 can
    ' clash with an existing A1.
    Do
      performCheck = False
      ' Each name is compared only with the names after it.
      For i = 0 To names.Count - 1
        referenceName = names(i)
        Do
          hasMatch = False
          ' Only the presence of a later duplicate is checked here; the renaming is done in the
          ' next loop.
          For j = i + 1 To names.Count - 1
            If String.Compare(names(j), referenceName, StringComparison.InvariantCultureIgnoreCase) = 0 Then
              hasMatch = True
              Exit For
            End If
          Next j

          If hasMatch Then
            value = 1
            performCheck = True
            ' Starting at i includes the reference name itself, so it becomes the 1 copy.
            For j = i To names.Count - 1
              If String.Compare(names(j), referenceName, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                ' Uses referenceName rather than names(j), so every renamed copy shares the
                ' reference's casing.
                names(j) = referenceName & value
                value = value + 1
              End If
            Next j
          End If

        Loop While hasMatch
      Next i

    Loop While performCheck

    Return names
  End Function

  ''' <summary>
  ''' Identifies whether there are any IDs being used in the template.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IDFieldsExist(idType As IDType) As Boolean
    ' Returns True as soon as any page reports an ID field of the given type.
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    ' A template with header pages always reports no Form ID, without looking at the pages.
    If HeaderPageCount > 0 AndAlso idType = Template.IDType.Form Then Return False
    For Each _Page In Pages.Values
      If _Page.IDFieldIndex(idType) > -1 Then Return True
    Next

    Return False
  End Function

  ''' <summary>
  ''' Identifies whether the IDs on the template are valid.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function IDFieldsValid(idType As IDType, Optional ByRef message As String = Nothing) As Boolean
    ' Checks one ID type against its layout rules. On failure, message gets formatted text with
    ' 1-based page and field numbers. Any exception thrown during the checks is caught, its text
    ' goes into message, and the method returns False.
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Try
      Dim fieldIndex As Integer
      Dim itemIndex As Integer
      Dim fieldCounter As Integer
      Dim idValue As String

      Select Case idType
        Case Template.IDType.Form
          If Pages.Any Then
            ' The form ID must be on the first page; itemIndex is filled by IDFieldIndex and picks
            ' the question holding the ID.
            fieldIndex = Pages.First.IDFieldIndex(idType, itemIndex)

            If fieldIndex >= 0 Then
              fieldCounter += 1

              idValue = Pages.First.Fields(fieldIndex).Questions(itemIndex).IDValue

              ' For duplex templates that are not Office type, pages are paired into sheets;
              ' checking starts from page 2, the front of the second sheet.
              If _Duplex AndAlso _Type <> ReadType.Office Then
                For pageCounter = 2 To Pages.Count - 1 Step 2
                  fieldIndex = Pages(pageCounter).IDFieldIndex(idType, itemIndex)
                  If fieldIndex >= 0 Then
                    fieldCounter += 1
                    If String.Compare(Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue, idValue, StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                      message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDDifferent,
                        pageCounter + 1, fieldIndex + 1, Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue)

                      Return False
                    End If
                  ElseIf Pages.Exists(pageCounter + 1) Then
                    fieldIndex = Pages(pageCounter + 1).IDFieldIndex(idType, itemIndex)

                    If fieldIndex >= 0 Then
                      fieldCounter += 1

                      If String.Compare(Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue, idValue, StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                        message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDDifferent,
                          pageCounter + 2, fieldIndex + 1, Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue)

                        Return False
                      End If
                    End If
                  End If
                Next

                ' A form ID may appear on the first page only, or on every sheet. For example, 6
                ' duplex pages make 3 sheets; IDs on 2 sheets give a count of 2, which is fewer
                ' than 3, so the check fails.
                If (fieldCounter > 1 AndAlso fieldCounter < (Pages.Count \ 2)) Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDInconsistent, fieldCounter, Pages.Count \ 2)
                  Return False
                End If
              Else
                ' In simplex mode every later page is compared with the first page's ID, ignoring
                ' case.
                For pageCounter = 1 To Pages.Count - 1
                  fieldIndex = Pages(pageCounter).IDFieldIndex(idType, itemIndex)
                  If fieldIndex >= 0 Then
                    fieldCounter += 1
                    If String.Compare(Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue, idValue, StringComparison.InvariantCultureIgnoreCase) <> 0 Then
                      message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDDifferent,
                        pageCounter + 1, fieldIndex + 1, Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue)

                      Return False
                    End If
                  End If
                Next

                ' In simplex mode, any count above one must equal the page count.
                If (fieldCounter > 1 AndAlso fieldCounter < Pages.Count) Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDInconsistent, fieldCounter, Pages.Count)
                  Return False
                End If
              End If

              ' Only pages after the first are checked for more than one form ID.
              For pageCounter = 1 To Pages.Count - 1
                If Pages(pageCounter).IDCount(idType) > 1 Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidFormIDMultiple,
                    pageCounter + 1, Pages(pageCounter).IDCount(idType))

                  Return False
                End If
              Next

              Return True
            Else
              message = My.Resources.ExceptionInvalidFormIDMissingFormIDFirstPage
              Return False
            End If
          Else
            message = My.Resources.ExceptionInvalidFormNoPages
            Return False
          End If

        Case Template.IDType.Page
          ' Maps each page ID value, with default case-sensitive keys, to the page where it was
          ' first seen, so duplicates can name both pages.
          Dim idValues As New Dictionary(Of String, Integer)
          ' Pages are paired into two-page sheets only for duplex non-Office templates.
          Dim pagesPerSheet = If(_Duplex And _Type <> ReadType.Office, 2, 1)
          For pageCounter = 0 To Pages.Count - 1 Step pagesPerSheet
            fieldIndex = Pages(pageCounter).IDFieldIndex(idType, itemIndex)

            ' Each sheet needs a page ID on its front page or, for duplex, its back page; a
            ' missing ID fails with the sheet's front page number.
            If fieldIndex < 0 Then
              If (pagesPerSheet = 2 AndAlso Pages.Exists(pageCounter + 1)) Then
                fieldIndex = Pages(pageCounter + 1).IDFieldIndex(idType, itemIndex)

                If fieldIndex < 0 Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDMissing, pageCounter + 1)

                  Return False
                End If
              Else
                message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDMissing, pageCounter + 1)

                Return False
              End If
            Else
              ' An ID value already seen on another sheet fails the check, and the message names
              ' the earlier page first.
              If idValues.ContainsKey(Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue) Then
                message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDDuplicates,
                  idValues(Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue) + 1, pageCounter + 1)

                Return False
              Else
                idValues(Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDValue) = pageCounter
              End If
            End If

            ' A back-page ID may repeat the front's value on the same sheet; only a match recorded
            ' for a different page fails.
            If pagesPerSheet = 2 AndAlso Pages.Exists(pageCounter + 1) Then
              fieldIndex = Pages(pageCounter + 1).IDFieldIndex(idType, itemIndex)

              If fieldIndex >= 0 Then
                If idValues.ContainsKey(Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue) AndAlso
                 idValues(Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue) <> pageCounter Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDDuplicates,
                    idValues(Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue) + 1, pageCounter + 2)

                  Return False
                Else
                  idValues(Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDValue) = pageCounter + 1
                End If
              End If
            End If

            ' Any page carrying more than one page ID fails, on front and back alike.
            If Pages(pageCounter).IDCount(idType) > 1 Then
              message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDMultiple,
                pageCounter + 1, Pages(pageCounter).IDCount(idType))

              Return False
            End If

            If (pagesPerSheet = 2 AndAlso Pages.Exists(pageCounter + 1) AndAlso Pages(pageCounter + 1).IDCount(idType) > 1) Then
              message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidPageIDMultiple,
                pageCounter + 2, Pages(pageCounter + 1).IDCount(idType))

              Return False
            End If
          Next

          Return True

        ' Needs valid page IDs first, no respondent ID on header pages, one respondent ID per
        ' sheet after the headers, and at least one respondent ID question with IDAdd set.
        Case Template.IDType.Respondent
          'Check for pages without page IDs
          If Not IDFieldsValid(Template.IDType.Page, Nothing) Then
            message = My.Resources.ExceptionInvalidRespondentIDInvalidPageID

            Return False
          End If

          ' Any respondent ID on a header page fails, naming the 1-based page.
          For pageCounter = 0 To HeaderPageCount - 1
            fieldIndex = Pages(pageCounter).IDFieldIndex(idType, itemIndex)

            If fieldIndex >= 0 Then
              message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidRespondentIDHeaderPages, pageCounter + 1)

              Return False
            End If
          Next

          Dim respondentIDHidden As Boolean
          Dim pagesPerSheet = If(_Duplex And _Type <> ReadType.Office, 2, 1)
          ' Sheets are counted from the first page after the headers.
          For pageCounter = HeaderPageCount To Pages.Count - 1 Step pagesPerSheet
            fieldIndex = Pages(pageCounter).IDFieldIndex(idType, itemIndex)

            If fieldIndex < 0 Then
              If (pagesPerSheet = 2 AndAlso Pages.Exists(pageCounter + 1)) Then
                fieldIndex = Pages(pageCounter + 1).IDFieldIndex(idType, itemIndex)
                If fieldIndex < 0 Then
                  message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidRespondentIDMissingSheetBased, pageCounter + 1.0)

                  Return False
                Else
                  ' The IDAdd flags are combined with OrElse, so one flagged respondent ID
                  ' anywhere is enough to pass the final check.
                  respondentIDHidden = (respondentIDHidden OrElse
                                      Pages(pageCounter + 1).Fields(fieldIndex).Questions(itemIndex).IDAdd)
                End If
              Else
                message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidRespondentIDMissingPageBased, pageCounter + 1)

                Return False
              End If
            Else
              respondentIDHidden = (respondentIDHidden OrElse
                                  Pages(pageCounter).Fields(fieldIndex).Questions(itemIndex).IDAdd)
            End If

            If Pages(pageCounter).IDCount(idType) > 1 Then
              message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidRespondentIDMultiple,
                pageCounter + 1, Pages(pageCounter).IDCount(idType))

              Return False
            End If

            If (pagesPerSheet = 2 AndAlso Pages.Exists(pageCounter + 1) AndAlso Pages(pageCounter + 1).IDCount(idType) > 1) Then
              message = String.Format(InvariantCulture, My.Resources.ExceptionInvalidRespondentIDMultiple,
                pageCounter + 2, Pages(pageCounter + 1).IDCount(idType))

              Return False
            End If
          Next

          ' If no respondent ID question has IDAdd set, the check fails.
          If Not respondentIDHidden Then
            message = My.Resources.ExceptionInvalidRespondentIDHidden

            Return False
          End If

          Return True

        Case Else
          Return False
      End Select

    Catch ex As Exception
      ' The exception text becomes the message, and execution falls through to return False.
      message = ex.Message
    End Try

    Return False
  End Function

  ''' <summary>
  ''' Returns the next free link-group number for this template, as chosen by Utilities.NextLink.
  ''' </summary>
  Public Function GetNextLinkGroup() As Integer
    If Not _Authenticated Then Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)

    Return Utilities.NextLink(Me)
  End Function


  ''' <summary>
  ''' Needs no instance or authentication; a null header array throws ArgumentNullException before
  ''' any file work starts.
  ''' </summary>
  Public Shared Function SaveBatch(batchTemplate As String, templateFile As String, headerTemplatesArr() As String) As Boolean
    If headerTemplatesArr Is Nothing Then Throw New ArgumentNullException(NameOf(headerTemplatesArr))

    Return Utilities.SaveBatchTemplate(batchTemplate, templateFile, headerTemplatesArr)
  End Function

  ''' <summary>
  ''' Every template in the list must be non-null and authenticated, and an empty or null list fails
  ''' the same way, with InvalidOperationException.
  ''' </summary>
  Public Shared Function Merge(templates As List(Of Template)) As Template
    If templates Is Nothing OrElse Not templates.Any() OrElse
       templates.Any(Function(_Template) _Template Is Nothing OrElse Not _Template.Authenticated) Then
      Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
    End If

    Dim newTemplate As New Template()
    ' The result is marked authenticated directly because its sources were all verified above.
    newTemplate.SetAuthenticated(True)

    Dim result = Utilities.MergeBatch(templates, newTemplate)

    ' Returns Nothing rather than a partly merged template when MergeBatch reports failure.
    Return If(result, newTemplate, Nothing)
  End Function

  ''' <summary>
  ''' Converts a value in points to units at the 100 dpi scale.
  ''' </summary>
  ''' <param name="value">The value in points to convert.</param>
  ''' <returns>The value in 100 dpi pixels.</returns>
  ''' <remarks></remarks>
  Public Shared Function PointsTo100DPI(value As Integer) As Integer
    ' Points become twips by multiplying by 20, and TwipsTo100DPI then divides by 14.4 (1440 twips
    ' per inch over 100 pixels) and rounds. For example, 72 points gives 1440 twips and then 100
    ' pixels. The multiplication is Integer arithmetic, so values above about 107 million
    ' overflow.
    Return TwipsTo100DPI(value * 20)
  End Function

  ''' <summary>
  ''' Coverts a value in twips (1/20 a point) to dpi scale.
  ''' </summary>
  ''' <param name="value">The value in twips to convert.</param>
  ''' <returns>The value in dpi.</returns>
  ''' <remarks></remarks>
  Public Shared Function TwipsTo100DPI(value As Integer) As Integer
    ' Value divided by the points to twips and then by the conversion to dpi
    Return CInt(Format((value / 14.4), "0"))
  End Function

  ''' <summary>
  ''' Converts a value in the specified DPI to points.
  ''' </summary>
  ''' <param name="value">The value in DPI units to convert.</param>
  ''' <param name="dpiUnits">The number of DPI units used by </param>
  ''' <returns>The value in points.</returns>
  ''' <remarks>This function assumes a 'square' DPI. For custom (non-square) DPI,
  ''' then you will want to specifiy the dpiUnits based on which column (width or height)
  ''' you are converting.</remarks>
  Public Shared Function DPIToPoints(value As Integer, Optional dpiUnits As Integer = 100) As Integer
    ' Goes through twips so that both conversions share the same rounding. For example, 300 pixels
    ' at 300 DPI gives 1440 twips, and 1440 / 20 gives 72 points.
    Dim result = DPIToTwips(value, dpiUnits)

    ' convert to points
    Return CInt(result / 20)
  End Function

  ''' <summary>
  ''' Convert from a DPI scale to a Twips (1/20 Point) scale.
  ''' </summary>
  ''' <param name="value">The value in DPI to convert.</param>
  ''' <param name="dpiUnits">The number of DPI units used by </param>
  ''' <returns>The value in twips.</returns>
  ''' <remarks></remarks>
  Public Shared Function DPIToTwips(value As Integer, Optional dpiUnits As Integer = 100) As Integer
    ' convert to standard 100 DPI units
    value = CInt(Format(value * 14.4, "0"))

    ' convert from 100 dpi to new dpi
    value = CInt(value * (100 / dpiUnits))

    ' At this point value is in twips: the pixel value times 14.4, rounded, then scaled by 100 /
    ' dpiUnits. For example, 300 at 300 DPI gives 4320, then 1440. A dpiUnits of 0 gives a
    ' division by zero.
    Return value
  End Function

  ''' <summary>
  ''' True only when every page reports itself registered; a template with no pages returns True.
  ''' </summary>
  Public Function IsRegistered() As Boolean
    For Each _Page In Pages.Values
      If Not _Page.IsRegistered Then Return False
    Next

    Return True
  End Function

  ''' <summary>
  ''' Answers the Pages collection's GetParent event, so the collection can find the template that
  ''' owns it.
  ''' </summary>
  Private Sub _Pages_GetParent(ByRef parent As Template) Handles _Pages.GetParent

    parent = Me

  End Sub

#End Region

#Region "Cleanup"

  ''' <summary>
  ''' Set only when disposing is True, so a call with disposing False can be followed by a full
  ''' disposal later.
  ''' </summary>
  Private disposed As Boolean = False

  ''' <summary>
  ''' Disposes the attributes, each page, and then the page collection itself. Both fields are set
  ''' to Nothing, and the Pages property will create a new, empty collection if it is read
  ''' afterwards.
  ''' </summary>
  Protected Overrides Sub Dispose(disposing As Boolean)
    If Not disposed Then

      If disposing Then
        ' Dispose of any managed resources

        If _Attributes IsNot Nothing Then _Attributes.Dispose() : _Attributes = Nothing

        ' Each page is disposed before its collection so that no page is left undisposed when the
        ' collection goes.
        If _Pages IsNot Nothing Then
          For Each _Page In _Pages.Values
            _Page.Dispose()
          Next

          _Pages.Dispose()
          _Pages = Nothing
        End If

        disposed = True
      End If

    End If
  End Sub

#End Region

End Class
