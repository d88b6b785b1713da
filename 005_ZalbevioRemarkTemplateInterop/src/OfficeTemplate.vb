' Exposes a scanning template to COM clients by wrapping one Template object and forwarding almost
' every property and method to it. Child objects such as attributes, pages, questions and fields
' are handed out in new Office* wrappers built on each access, not cached. Index-based methods
' translate between the 1-based positions callers use and the 0-based indexes the wrapped Template
' takes: they subtract one before the call and add one to returned or ByRef indexes afterwards.
' Free disposes the wrapped template and clears the reference. After that only WasFreed, HasState
' and the shared-method members (SaveBatch, Merge, TwipsTo100DPI) avoid dereferencing it, so Free
' should be the last instance call.
Imports Zalbevio.Remark.Template

''' <summary>
''' The Template component is the main component of the Remark scanning and reading processes. Once defined, it is reused many times, linked to an application
''' selected based upon a Form Code read in from a scanned test. Templates are
''' used to control the identification and acquisition of data. Typically, a
''' single test consists of one template, The Template is made up of
''' micro-components called Fields, Questions, labels, and graphics. Fields can be read without an attachment
''' to a Question, such as a barcode on a header of a test. Questions have a position,
''' orientation, and of course one or more fields. Lastly
''' labels can be used to identify response fields such as the letter of a multiple choice bubble for
''' the offline (hand-completed) mode. Templates can be comprised of multiple
''' Pages; each page corresponds to a scanned image. Therefore each page has additional properties to define it; such as size, form type, and test ID restrictions.
''' </summary>
<Microsoft.VisualBasic.ComClass(OfficeTemplate.ClassId, OfficeTemplate.InterfaceId, OfficeTemplate.EventsId)> _
Public Class OfficeTemplate

	''' <summary>
	''' These three GUIDs feed the ComClass attribute on the class, fixing the COM identities of the
	''' class, its interface and its events interface; changing one gives COM clients a different
	''' type.
	''' </summary>
	Public Const ClassId As String = "217216cc-4119-424f-bbf3-e4a5a4a6c023"
	Public Const InterfaceId As String = "b4b176ad-05c1-4992-8dae-50fcb3415439"
	Public Const EventsId As String = "93fe1c88-5bf4-4cb3-99df-7c9ceddf4d27"

	''' <summary>
	''' The wrapped template that every instance member forwards to; it is Nothing only after Free
	''' or when the constructor was given Nothing.
	''' </summary>
	Private _Base As Template

#Region "Enums"

	Public Enum rooTemplateValue
		Undefined = -999
		RoundDecimals = 3
	End Enum

	Public Enum rooRecogType
		None = 0
		OMR = 1
		Image = 2
		Barcode = 3
		OCR = 4
		ICR = 5
	End Enum

	''' <summary>
	''' Image is declared as an alias of OMR, so both equal 3 and a value of 3 cannot tell them
	''' apart.
	''' </summary>
	Public Enum rooFieldThresholdDefault As Short
		OMR = 3
		Image = rooFieldThresholdDefault.OMR
		OCR = 70
		ICR = 50
	End Enum

	Public Enum rooDataType
		None = -1
		Numeric = 1
		Text
		AlphaNumeric
	End Enum

	''' <summary>
	''' Each recognition group restarts at 0, so values overlap across groups: OMRMult, BarcodeAuto,
	''' ImageClip, OCRSimple and ICRAbbyy all equal 1. A stored number therefore needs its group
	''' (for example a rooRecogType) alongside it to be read back.
	''' </summary>
	Public Enum rooFieldType

		OMRNone = 0
		OMRMult
		OMRGrid
		OMRAdd
		OMRBoolean
		OMRBinary
		OMRList
		OMRRank

		BarcodeNone = 0
		BarcodeAuto
		BarcodeCode39
		BarcodeCodaBar
		BarcodeInterleaved2of5
		BarcodeCode11
		BarcodeCode93
		BarcodeCode128
		BarcodeEAN13
		BarcodeEAN8
		BarcodeUPCA
		BarcodeUPCE
		BarcodePDF417
		BarcodeIndustrial2of5
		BarcodeDatalogic2of5
		BarcodeMatrix2of5
		BarcodeAirline2of5
		BarcodeUcc128 ' aka EAN-128
		BarcodePatch
		BarcodeCode32
		BarcodePostnet
		BarcodeDataMatrix
		BarcodeQRCode
		BarcodeCode39Extended

		ImageNone = 0
		ImageClip
		ImageClipData
		ImageDataEntry

		OCRNone = 0
		OCRSimple
		OCRMODI
		OCRTesseract
		OCRAbbyy
		OCRGoogle
		OCRMicrosoft

		ICRNone = 0
		ICRAbbyy
		ICRGoogle
		ICRMicrosoft

	End Enum

	Public Enum rooFieldOrientation
		None = -1
		Horizontal = 1
		Vertical
	End Enum

	Public Enum rooBlanksFlag
		All
		IgnoreLeadingTrailing
		IgnoreAll
		IgnoreLeading
		IgnoreTrailing
	End Enum

	Public Enum rooOMRMults
		NoDiscriminate = -2
		SelectBest = -1
		NotAllowed = 0
		AllowAll = 1
	End Enum

#Enable Warning BC42301 ' XML comment is not placed on a valid language element
	''' <summary>
	''' Current and CompatibleWithCloudAsync share the value 9, so converting 9 back to a name may
	''' yield either one.
	''' </summary>
	Public Enum rooTemplateVersion
		''' <summary>
		''' Indicates that the Template Version number of a newly created template is to be used when saving
		''' </summary>
		None = 0

		''' <summary>
		''' This value represents the latest highest template version number. 
		''' Generally used to read in the version number in a qualitative way such as
		''' If myTemplate.Version >= Zalbevio.Remark.Template.Template.rooTemplateVersion.Current Then
		'''		Do Something special
		''' End If
		''' 
		''' Should be set by the calling application to ONE of the Remark Templates "CompatibleWith..." numbers below for saving 
		''' </summary>
		Current = 9

		''' <summary>
		''' Version of Remark Templates as used in Remark 9.3, which can run in a cloud async environment, such as the one used in Remark Online
		''' </summary>
		CompatibleWithCloudAsync = 9

		''' <summary>
		''' Version of Remark Templates as used in Remark 10, which can run in a Windows environment not using async and with the Remark 10 or higher Microsoft Windows COM components
		''' </summary>
		CompatibleWithoutCloudAsync = 8
	End Enum
#Enable Warning BC42301 ' XML comment is not placed on a valid language element

	Public Enum rooImageClipType
		Unknown = -1
		PCXDCX
		TIF
		PDF
		JPG
		PNG
	End Enum

	''' <summary>
	''' Group32D aliases Group3 (both 1), and Group4 is pinned to 3, leaving 2 unused; LZW follows
	''' Group4 and is therefore 4.
	''' </summary>
	Public Enum rooImageClipCompression
		Unknown = -1
		Uncompressed
		Group3
		Group32D = Group3
		Group4 = 3
		LZW
	End Enum

	Public Enum rooFormOrientation
		None = -1
		Portrait
		Landscape
	End Enum

	''' <summary>
	''' Classic and Hybrid are pinned to 2 and 4 while None and Office take 0 and 1 by position.
	''' </summary>
	Public Enum rooTemplateReadType
		None
		Office
		[Classic] = 2
		Hybrid = 4
	End Enum

	''' <summary>
	''' Colours are single bits, so All is 1 Or 2 Or 4 = 7 and any subset combines with Or.
	''' </summary>
	Public Enum rooTemplateDropOutColor
		None = 0
		Red = 1
		Green = 2
		Blue = 4
		All = Red Or Green Or Blue
	End Enum

#Enable Warning BC42301 ' XML comment is not placed on a valid language element
	''' <summary>
	''' Any is -1, outside the 0 to 4 range of the concrete ID kinds.
	''' </summary>
	Public Enum rooIDType
		Any = -1
		None = 0
		Form
		Page
		Respondent
		ReadHeadCheck
	End Enum
#Enable Warning BC42301 ' XML comment is not placed on a valid language element

#End Region

	''' <summary>
	''' Starts from a fresh Template so a newly created COM object has something to forward to.
	''' </summary>
	Public Sub New()
		Me.New(New Template)
	End Sub

	''' <summary>
	''' Only the reference is stored, so changes made through this wrapper are seen by any other
	''' holder of the same Template, and the reverse.
	''' </summary>
	Public Sub New(ByVal template As Template)
		_Base = template
	End Sub

	''' <summary>
	''' Hidden from COM; .NET code such as Append and Merge reads it to reach the wrapped Template
	''' of another wrapper.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> _
	Public ReadOnly Property Base() As Template
		Get
			Return _Base
		End Get
	End Property

	Public ReadOnly Property Attributes() As OfficeAttributes
		Get
			' A new OfficeAttributes is built on each read, so two reads never return the same
			' wrapper object.
			Return New OfficeAttributes(_Base.Attributes)
		End Get
	End Property

	Public ReadOnly Property WasFreed() As Boolean
		Get
			' True after Free, and also when the instance was constructed around Nothing.
			Return (_Base Is Nothing)
		End Get
	End Property

	Public Property Key() As String
		Get
			Return _Base.Key
		End Get
		Set(value As String)
			_Base.Key = value
		End Set
	End Property

	Public ReadOnly Property Pages() As OfficePages
		Get
			Return New OfficePages(_Base.Pages)
		End Get
	End Property

	Public ReadOnly Property HasState() As Boolean
		Get
			' The null-conditional lets HasState return False after Free instead of failing on the
			' missing template.
			Dim state As Object = _Base?.State
			Return (state IsNot Nothing)
		End Get
	End Property

	Public Property State() As Object
		Get
			Return _Base.State
		End Get
		Set(ByVal value As Object)
			_Base.State = value
		End Set
	End Property

	Public Property PageHeight() As Double
		Get
			Return _Base.PageHeight
		End Get
		Set(ByVal value As Double)
			_Base.PageHeight = value
		End Set
	End Property

	Public Property PageWidth() As Double
		Get
			Return _Base.PageWidth
		End Get
		Set(ByVal value As Double)
			_Base.PageWidth = value
		End Set
	End Property

	Public Property Orientation() As rooFormOrientation
		Get
			Return _Base.Orientation
		End Get
		Set(ByVal value As rooFormOrientation)
			_Base.Orientation = value
		End Set
	End Property

	Public Property Name() As String
		Get
			' Name is stored on the wrapped template as its FileName.
			Return _Base.FileName
		End Get
		Set(ByVal value As String)
			_Base.FileName = value
		End Set
	End Property

	Public Property KeyName() As String
		Get
			Return _Base.KeyName
		End Get
		Set(ByVal value As String)
			_Base.KeyName = value
		End Set
	End Property

	Public Property HeaderCount() As Integer
		Get
			Return _Base.HeaderCount
		End Get
		Set(ByVal value As Integer)
			_Base.HeaderCount = value
		End Set
	End Property

	Public Property HeaderPageCount() As Integer
		Get
			Return _Base.HeaderPageCount
		End Get
		Set(ByVal value As Integer)
			_Base.HeaderPageCount = value
		End Set
	End Property

	Public Property HeaderItemCount() As Integer
		Get
			Return _Base.HeaderItemCount
		End Get
		Set(ByVal value As Integer)
			_Base.HeaderItemCount = value
		End Set
	End Property

	Public Property Version() As String
		Get
			Return _Base.Version
		End Get
		Set(ByVal value As String)
			_Base.Version = value
		End Set
	End Property

	Public Property CompatibleVersion() As String
		Get
			Return _Base.CompatibleVersion
		End Get
		Set(ByVal value As String)
			_Base.CompatibleVersion = value
		End Set
	End Property

	Public Property Manufacturer() As String
		Get
			Return _Base.Manufacturer
		End Get
		Set(ByVal value As String)
			_Base.Manufacturer = value
		End Set
	End Property

	Public Property Description() As String
		Get
			Return _Base.Description
		End Get
		Set(ByVal value As String)
			_Base.Description = value
		End Set
	End Property

	Public Property Editable() As Boolean
		Get
			Return _Base.Editable
		End Get
		Set(ByVal value As Boolean)
			_Base.Editable = value
		End Set
	End Property

	Public Property Valid() As Boolean
		Get
			Return _Base.Valid
		End Get
		Set(ByVal value As Boolean)
			_Base.Valid = value
		End Set
	End Property

	Public Property Duplex() As Boolean
		Get
			Return _Base.Duplex
		End Get
		Set(ByVal value As Boolean)
			_Base.Duplex = value
		End Set
	End Property

	Public Property HardwareScore() As Boolean
		Get
			Return _Base.HardwareScore
		End Get
		Set(ByVal value As Boolean)
			_Base.HardwareScore = value
		End Set
	End Property

	Public Property Tag() As String
		Get
			Return _Base.Tag
		End Get
		Set(ByVal value As String)
			_Base.Tag = value
		End Set
	End Property

	Public Property ReadType() As rooTemplateReadType
		Get
			' ReadType maps to the wrapped template's Type member.
			Return _Base.Type
		End Get
		Set(ByVal value As rooTemplateReadType)
			_Base.Type = value
		End Set
	End Property

	Public Property ColumnWidth() As Single
		Get
			Return _Base.ColumnWidth
		End Get
		Set(ByVal value As Single)
			_Base.ColumnWidth = value
		End Set
	End Property

	Public Property Columns() As Integer
		Get
			Return _Base.Columns
		End Get
		Set(ByVal value As Integer)
			_Base.Columns = value
		End Set
	End Property

	Public Property RowTopMargin() As Single
		Get
			Return _Base.RowTopMargin
		End Get
		Set(ByVal value As Single)
			_Base.RowTopMargin = value
		End Set
	End Property

	Public Property RowBottomMargin() As Single
		Get
			Return _Base.RowBottomMargin
		End Get
		Set(ByVal value As Single)
			_Base.RowBottomMargin = value
		End Set
	End Property

	Public ReadOnly Property Authenticated() As Boolean
		Get
			Return _Base.Authenticated
		End Get
	End Property

	Public ReadOnly Property AuthenticationStatus() As String
		Get
			Return _Base.AuthenticationStatus
		End Get
	End Property

	Public ReadOnly Property IllegalNameCharacters() As String
		Get
			' The characters are encoded as comma-separated decimal codes, the same format
			' CleanValues parses from additionalStripChars. These strings can therefore be passed
			' straight to it to remove those characters.
			Return "46,33,39,91,93,44,34,40,41"	'	".!'[],"()"
		End Get
	End Property

	Public ReadOnly Property IllegalLabelCharacters() As String
		Get
			Return "44,34,40,41"	'	",()""
		End Get
	End Property

	Public ReadOnly Property IllegalValueCharacters() As String
		Get
			Return "34,40,41"	'	""()"
		End Get
	End Property

	Public Function Authenticate(ByVal serialNumber As String, ByVal authenticationCode As String) As Boolean
		Return _Base.Authenticate(serialNumber, authenticationCode)
	End Function

	Public Function Copy(Optional ByVal keepFieldLinks As Boolean = False, Optional ByVal keepKeys As Boolean = False) As OfficeTemplate
		' The result is a new wrapper around whatever the wrapped template's Copy returns; the
		' flags are passed through unchanged.
		Return New OfficeTemplate(_Base.Copy(keepFieldLinks, keepKeys))
	End Function

	Public Sub Free()
		' The guard makes a second call harmless; clearing the field is what WasFreed and HasState
		' detect.
		If Me._Base IsNot Nothing Then
			Me._Base.Dispose()
			Me._Base = Nothing
		End If
	End Sub

	''' <summary>
	''' Builds a map from each unwanted string to its replacement, then applies every entry to the
	''' value in turn. Line breaks and, by default, tabs become a space, while null characters and
	''' any extra codes are removed.
	''' </summary>
	Public Function CleanValues(ByVal value As String, Optional ByVal stripTabs As Boolean = True, Optional ByVal additionalStripChars As String = Nothing) As String
		' Nothing and "" both come back as String.Empty.
		If String.IsNullOrEmpty(value) = True Then Return String.Empty
		' A value made only of whitespace is returned untouched, so a lone tab or line break is
		' not replaced in that case.
		If String.IsNullOrWhiteSpace(value) = True Then Return value

		Dim strValue As String = value
		' Setting Item overwrites an existing key, so a repeated code adds no second entry, and a
		' later entry wins. For example, 9 in additionalStripChars turns the tab mapping into
		' removal instead of a space.
		Dim charsMap As New Dictionary(Of String, String)

		If stripTabs = True Then charsMap.Item(vbTab) = " "
		' CrLf is added before the lone CR and LF so that it is replaced first: "a" & vbCrLf & "b"
		' becomes "a b" with one space, where CR then LF would give two. This depends on
		' Dictionary enumerating in insertion order, as it does when nothing is removed.
		charsMap.Item(vbCrLf) = " " 'windows new line
		' In the VB runtime vbNewLine equals vbCrLf, so this assignment rewrites the same key and
		' keeps its place in the order.
		charsMap.Item(vbNewLine) = " " 'system new line
		charsMap.Item(vbCr) = " " 'carriage return, mac os9 new line
		charsMap.Item(vbLf) = " " 'line feed, unix new line
		' A replacement of Nothing is treated by Replace as an empty string, which deletes the
		' character.
		charsMap.Item(vbNullChar) = Nothing

		If String.IsNullOrWhiteSpace(additionalStripChars) = False Then
			' Every comma-separated entry must be an integer character code such as "34,40"; CInt
			' raises an exception for anything else, including an empty entry.
			Dim additionalChars As String() = Split(additionalStripChars, ",")
			For Each additionalChar As String In additionalChars
				charsMap.Item(Chr(CInt(additionalChar))) = Nothing
			Next
		End If

		For Each key As String In charsMap.Keys
			strValue = Replace(strValue, key, charsMap.Item(key))
		Next

		Return strValue

	End Function

	Public Sub Clear()
		_Base.Clear()
	End Sub

	Public Function FieldCount() As Integer
		Return _Base.FieldCount()
	End Function

	Public Function QuestionCount() As Integer
		Return _Base.QuestionCount()
	End Function

	Public Overloads Function Questions() As OfficeQuestion()
		Dim questionList As List(Of Question) = _Base.Questions()
		' A new array of new OfficeQuestion wrappers is built on each call, in the order of the
		' wrapped template's list.
		Return questionList.Select(Function(_Question As Question) New OfficeQuestion(_Question)).ToArray()
	End Function

	Public Overloads Function Fields() As OfficeField()
		Dim fieldList As List(Of Field) = _Base.Fields()
		Return fieldList.Select(Function(_Field As Field) New OfficeField(_Field)).ToArray()
	End Function

	''' <summary>
	''' The default None is the same filter NumItems uses; the page-level enum value is passed
	''' straight to the wrapped template.
	''' </summary>
	Public Function ItemCount(Optional ByVal itemType As OfficePage.rooItemAttribute = OfficePage.rooItemAttribute.None) As Integer
		Return _Base.ItemCount(itemType)
	End Function

	Public ReadOnly Property NumPages() As Integer
		Get
			' Builds a throwaway OfficePages wrapper just to read its Count.
			Return Pages.Count
		End Get
	End Property

	Public ReadOnly Property NumDBVerify() As Integer
		Get
			' Counts only the fields whose DBVerify flag is True, through the predicate form of
			' FieldCount.
			Return _Base.FieldCount(Function(_Field As Field) _Field.DBVerify)
		End Get
	End Property

	Public ReadOnly Property NumFields() As Integer
		Get
			Return _Base.FieldCount()
		End Get
	End Property

	Public ReadOnly Property NumQuestions() As Integer
		Get
			Return _Base.QuestionCount()
		End Get
	End Property

	Public ReadOnly Property NumItems() As Integer
		Get
			Return _Base.ItemCount(OfficePage.rooItemAttribute.None)
		End Get
	End Property

	Public ReadOnly Property NumGradedItems() As Integer
		Get
			Return _Base.ItemCount(OfficePage.rooItemAttribute.Graded)
		End Get
	End Property

	Public ReadOnly Property NumSubjectiveItems() As Integer
		Get
			Return _Base.ItemCount(OfficePage.rooItemAttribute.Subjective)
		End Get
	End Property

	Public Function ReadBatch(ByVal batchTemplateFile As String, Optional ByVal defaultTemplateDirectory As String = Nothing) As Boolean
		Return _Base.ReadBatch(batchTemplateFile, defaultTemplateDirectory)
	End Function

	Public Function Read(ByVal templateFile As String, Optional ByVal forEdit As Boolean = False) As Boolean
		Return _Base.Read(templateFile, forEdit)
	End Function

	''' <summary>
	''' deprecatedParamPlaceholder is accepted but not passed on. Keeping it holds the later
	''' optional arguments in their positions for callers who pass them by position. The wrapped
	''' Save takes the remaining arguments in a different order.
	''' </summary>
	Public Overloads Function Save(ByVal templateFile As String, Optional ByVal deprecatedParamPlaceholder As Boolean = False, Optional ByRef isTemplateInvalid As Boolean = False, Optional ByVal registerFields As Boolean = True, Optional ByVal includeImages As Boolean = True, Optional ByVal forceSystemDefaultEncoding As Boolean = False, Optional ByRef warningMessage As String = Nothing) As Boolean
		Return _Base.Save(templateFile, isTemplateInvalid, warningMessage, registerFields, includeImages, forceSystemDefaultEncoding)
	End Function

	Public Function Append(ByVal appendTemplate As OfficeTemplate) As Boolean
		' appendTemplate must be a non-Nothing wrapper, since its Base is read directly.
		Return _Base.Append(appendTemplate.Base)
	End Function

	''' <summary>
	''' position is 1-based on entry and shifted to 0-based for the wrapped template. The three
	''' ByRef indexes are shifted back only when a field is found. For example, if the base reports
	''' page 0, field 2 and item 5, the caller sees 1, 3 and 6; on a miss they keep whatever the
	''' base left.
	''' </summary>
	Public Function GetField(ByVal position As Integer, Optional ByRef pageIndex As Integer = 0, Optional ByRef fieldIndex As Integer = 0, Optional ByRef itemIndex As Integer = 0) As OfficeField
		position -= 1
		Dim field As Field = _Base.GetField(position, pageIndex, fieldIndex, itemIndex)
		If field IsNot Nothing Then
			pageIndex += 1
			fieldIndex += 1
			itemIndex += 1
			Return New OfficeField(field)
		End If
		Return Nothing
	End Function

	Public Function GetFieldByID(ByVal id As String) As OfficeField
		Dim field As Field = _Base.GetField(id)
		' Returns Nothing, not an empty wrapper, when no field has that ID.
		If field IsNot Nothing Then Return New OfficeField(field)
		Return Nothing
	End Function

	Public Function GetQuestionByID(ByVal id As String) As OfficeQuestion
		Dim _Question As Question = _Base.GetQuestion(id)
		If _Question IsNot Nothing Then Return New OfficeQuestion(_Question)
		Return Nothing
	End Function

	''' <summary>
	''' Same index translation as GetField: the input is shifted down, and the ByRef outputs are
	''' shifted up only when a question is found.
	''' </summary>
	Public Function GetQuestion(ByVal position As Integer, Optional ByRef pageIndex As Integer = 0, Optional ByRef fieldIndex As Integer = 0, Optional ByRef itemIndex As Integer = 0) As OfficeQuestion
		position -= 1
		Dim _Question As Question = _Base.GetQuestion(position, pageIndex, fieldIndex, itemIndex)
		If _Question IsNot Nothing Then
			pageIndex += 1
			fieldIndex += 1
			itemIndex += 1
			Return New OfficeQuestion(_Question)
		End If
		Return Nothing
	End Function

	Public Function GetItemIndex(ByVal pageIndex As Integer, Optional ByVal fieldIndex As Integer = 1, Optional ByVal start As Boolean = True) As Integer
		pageIndex -= 1
		fieldIndex -= 1
		' Both inputs are shifted down and the result up. With the defaults, page 1 and field 1
		' reach the base as 0 and 0, and a base result of -1 reaches the caller as 0.
		Return _Base.GetItemIndex(pageIndex, fieldIndex, start) + 1
	End Function

	Public Function GetTestVersionIndex(Optional ByRef pageIndex As Integer = 0, Optional ByRef fieldIndex As Integer = 0, Optional ByRef questionIndex As Integer = 0) As Integer
		' Unlike GetField, the three ByRef indexes are incremented unconditionally, so they change
		' by one even when nothing is found.
		Dim itemIndex As Integer = _Base.GetTestVersionIndex(pageIndex, fieldIndex, questionIndex) + 1
		pageIndex += 1
		fieldIndex += 1
		questionIndex += 1
		Return itemIndex
	End Function

	Public Function GetActualNames(ByVal startIndex As Integer, Optional ByVal endIndex As Integer = 0, Optional ByVal asString As Boolean = True, Optional ByVal delimiter As String = vbTab, Optional ByVal ignoreIDs As Boolean = False) As Object
		' ignoreIDs picks question names over item names. The indexes are passed unchanged because
		' GetQuestionNames and GetItemNames do the 1-based shift themselves.
		Dim names As String() = If(ignoreIDs = True, GetQuestionNames(startIndex, endIndex), GetItemNames(startIndex, endIndex))
		If asString = False Then
			Return names
		Else
			' Joined with the delimiter, tab by default, so {"Q1","Q2"} becomes "Q1" & vbTab &
			' "Q2"; with asString False the caller gets the String array instead.
			Return Join(names, delimiter)
		End If
	End Function

	Public Function GetActualQuestions(ByVal startIndex As Integer, Optional ByVal endIndex As Integer = 0, Optional ByVal asString As Boolean = True, Optional ByVal delimiter As String = vbTab, Optional ByVal ignoreIDs As Boolean = False) As Object
		' Same selection as GetActualNames, but asks for question text instead of names.
		Dim questionNames As String() = If(ignoreIDs = True, GetQuestionNames(startIndex, endIndex, True), GetItemNames(startIndex, endIndex, True))
		If asString = False Then
			Return questionNames
		Else
			Return Join(questionNames, delimiter)
		End If
	End Function

	Public Function GetItemName(ByVal itemIndex As Integer) As String
		' Callers pass a 1-based item index; GetItemText and the question lookups below shift the
		' same way.
		itemIndex -= 1
		Return _Base.GetItemName(itemIndex)
	End Function

	Public Function GetItemText(ByVal itemIndex As Integer) As String
		itemIndex -= 1
		Return _Base.GetItemText(itemIndex)
	End Function

	Public Function GetItemNames(Optional ByVal startIndex As Integer = 0, Optional ByVal endIndex As Integer = 0, Optional ByVal asQuestionText As Boolean = False) As String()
		' The defaults of 0 reach the wrapped template as -1.
		startIndex -= 1
		endIndex -= 1
		Dim list As List(Of String) = _Base.GetItemNames(startIndex, endIndex, asQuestionText)
		Return list.ToArray()
	End Function

	Public Function GetQuestionName(ByVal questionIndex As Integer) As String
		questionIndex -= 1
		Return _Base.GetQuestionName(questionIndex)
	End Function

	Public Function GetQuestionText(ByVal questionIndex As Integer) As String
		questionIndex -= 1
		Return _Base.GetQuestionText(questionIndex)
	End Function

	Public Function GetQuestionNames(Optional ByVal startIndex As Integer = 0, Optional ByVal endIndex As Integer = 0, Optional ByVal asQuestionText As Boolean = False) As String()
		startIndex -= 1
		endIndex -= 1
		Dim list As List(Of String) = _Base.GetQuestionNames(startIndex, endIndex, asQuestionText)
		Return list.ToArray()
	End Function

	Public Function IDFieldsExist(ByVal idType As rooIDType) As Boolean
		Return _Base.IDFieldsExist(idType)
	End Function

	Public Function IDFieldsValid(ByVal idType As rooIDType, Optional ByRef message As String = Nothing) As Boolean
		Return _Base.IDFieldsValid(idType, message)
	End Function

	Public Function GetNextLinkGroup() As Integer
		Return _Base.GetNextLinkGroup()
	End Function

	Public Overloads Function [SaveBatch](ByVal batchTemplate As String, ByVal templateFile As String, ByRef headerTemplatesArr() As String) As Boolean
		' Calls the shared Template.SaveBatch and never touches _Base, so it still works after
		' Free; Merge and TwipsTo100DPI behave the same way.
		Return Template.SaveBatch(batchTemplate, templateFile, headerTemplatesArr)
	End Function

	Public Function Merge(ByRef templates As OfficeTemplate()) As OfficeTemplate
		' Each element's wrapped Template is collected into a list, so no element may be Nothing.
		' The result wraps the new Template that Merge returns.
		Return New OfficeTemplate(Template.Merge(Array.ConvertAll(templates, Function(_Template As OfficeTemplate) _Template.Base).ToList()))
	End Function

	Public Function TwipsTo100DPI(ByVal value As Integer) As Integer
		Return Template.TwipsTo100DPI(value)
	End Function

End Class
