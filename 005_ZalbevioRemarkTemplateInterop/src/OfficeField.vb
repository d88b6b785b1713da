Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template

''' <summary>
''' COM-visible wrapper around one Field. Until the wrapper is initialized, or after
''' Free, most members throw through CheckInitialization.
''' </summary>
<ComClass(OfficeField.ClassId, OfficeField.InterfaceId, OfficeField.EventsId)>
Public Class OfficeField

#Region " COM GUIDs "
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "6f410add-83d0-469f-b338-1e92ea14f802"
	Public Const InterfaceId As String = "567b9704-2b19-487f-86bd-69485183e546"
	Public Const EventsId As String = "bb2d39de-1307-48dc-9905-e7fd3389d3aa"
#End Region

	' Our class used to wrap the Underlying Field
	Private _Initialized As Boolean = False
	''' <summary>
	''' This is Nothing until a typed constructor or Initialize runs, and again after Free. The
	''' matching _Initialized flag is what the checks read.
	''' </summary>
	Private _Base As Field = Nothing

	''' <summary>
	''' COM clients can only create the class through this parameterless constructor. It leaves
	''' the object uninitialized, so Initialize must be called before almost any member.
	''' </summary>
	Public Sub New()

		' No Initialization


	End Sub

	''' <summary>
	''' Parameterized constructors cannot be called from COM, so only .NET code can create an
	''' initialized field in one step.
	''' </summary>
	Public Sub New(recogType As OfficeTemplate.rooRecogType)

		Select Case recogType
			Case OfficeTemplate.rooRecogType.OMR
				_Base = New OMRField()
			Case OfficeTemplate.rooRecogType.Image
				_Base = New ImageField()
			Case OfficeTemplate.rooRecogType.Barcode
				_Base = New BarcodeField()
			Case OfficeTemplate.rooRecogType.OCR
				_Base = New OCRField()
			Case OfficeTemplate.rooRecogType.ICR
				_Base = New ICRField()
			Case Else
				' Any value outside the five recognition types throws, and the object stays
				' uninitialized.
				Throw New System.ArgumentNullException("recogType")
		End Select

		Me._Initialized = True

	End Sub

	Public Sub New(field As Field)

		' A field whose recognition type is 0 is rejected, so a wrapper never holds such a
		' field.
		If field.RecognitionType = 0 Then
			Throw New System.ArgumentNullException(field.RecognitionType.ToString())
		End If

		' The given field is wrapped, not copied. Changes through this wrapper reach whoever
		' else holds the field, and Free disposes it for them too.
		_Base = field
		Me._Initialized = True

	End Sub

	' Initialize the Field
	Public Sub Initialize(recognitionType As OfficeTemplate.rooRecogType)

		' A second call throws even with the same type. After Free the flag is False again, so
		' Initialize can be called once more.
		If Me._Initialized Then
			Throw New Exception("The field has already been initialized.")
		Else
			Select Case (recognitionType)
				Case OfficeTemplate.rooRecogType.OMR
					_Base = New OMRField()
				Case OfficeTemplate.rooRecogType.Image
					_Base = New ImageField()
				Case OfficeTemplate.rooRecogType.Barcode
					_Base = New BarcodeField()
				Case OfficeTemplate.rooRecogType.OCR
					_Base = New OCRField()
				Case OfficeTemplate.rooRecogType.ICR
					_Base = New ICRField()
				Case Else
					Throw New System.ArgumentNullException("recognitionType")
			End Select

			Me._Initialized = True
		End If
	End Sub

	' Is Initialized?
	Public ReadOnly Property Initialized As Boolean
		Get
			Return Me._Initialized
		End Get
	End Property

	''' <summary>
	''' Hidden from COM because it exposes the template type directly. .NET callers use it to
	''' reach the wrapped field, as CalculateLayout does with OfficeBubbles.
	''' </summary>
	<ComVisible(False)>
	Public ReadOnly Property Base As Field
		Get
			Return _Base
		End Get
	End Property

	' Field Attributes
	Public ReadOnly Property Attributes As OfficeAttributes
		Get
			Me.CheckInitialization()
			' Each read builds a new wrapper over the same underlying attributes.
			Return New OfficeAttributes(Me._Base.Attributes)
		End Get
	End Property

	' Returns if the Field has been Freed
	Public ReadOnly Property WasFreed As Boolean
		Get
			Return (Me._Base Is Nothing)
		End Get
	End Property

	' All the Fields Owned by Multi-Field
	Public ReadOnly Property Fields As OfficeFields
		Get
			Me.CheckInitialization()
			' Returns Nothing when the wrapped field has no Fields collection.
			If Me._Base?.Fields Is Nothing Then Return Nothing
			Return New OfficeFields(Me._Base.Fields)
		End Get
	End Property


	' return collection of questions
	Public ReadOnly Property Questions As OfficeQuestions
		Get
			Me.CheckInitialization()
			Return New OfficeQuestions(Me._Base.Questions)
		End Get
	End Property

	' Field DB Object
	Public ReadOnly Property DB As OfficeFieldDB
		Get
			Me.CheckInitialization()
			Return New OfficeFieldDB(Me._Base.DB)
		End Get
	End Property

	' Recognition Type
	Public Property RecognitionType As OfficeTemplate.rooRecogType
		Get
			Me.CheckInitialization()
			Return Me._Base.RecognitionType
		End Get
		Set(value As OfficeTemplate.rooRecogType)
			Me.CheckInitialization()
			Me._Base.RecognitionType = value
		End Set
	End Property

	' Field Type
	Public Property FieldType As OfficeTemplate.rooFieldType
		Get
			Me.CheckInitialization()

			' Type lives on each concrete class, so the cast is chosen by RecognitionType.
			' Each cast assumes the recognition type still matches the class the field was
			' created as.
			Select Case (Me._Base.RecognitionType)
				Case Template.RecognitionType.OMR
					Return CType(Me._Base, OMRField).Type
				Case Template.RecognitionType.Image
					Return CType(Me._Base, ImageField).Type
				Case Template.RecognitionType.Barcode
					Return CType(Me._Base, BarcodeField).Type
				Case Template.RecognitionType.OCR
					Return CType(Me._Base, OCRField).Type
				Case Template.RecognitionType.ICR
					Return CType(Me._Base, ICRField).Type
				Case Else
					Throw New System.NotImplementedException

			End Select
		End Get
		Set(value As OfficeTemplate.rooFieldType)
			Me.CheckInitialization()

			Select Case (Me._Base.RecognitionType)
				Case Template.RecognitionType.OMR
					CType(Me._Base, OMRField).Type = value
				Case Template.RecognitionType.Image
					CType(Me._Base, ImageField).Type = value
				Case Template.RecognitionType.Barcode
					CType(Me._Base, BarcodeField).Type = value
				Case Template.RecognitionType.OCR
					CType(Me._Base, OCRField).Type = value
				Case Template.RecognitionType.ICR
					CType(Me._Base, ICRField).Type = value
				Case Else
					Throw New System.NotImplementedException

			End Select
		End Set
	End Property


	' this field is being verified against the DB
	Public ReadOnly Property DBVerify As Boolean
		Get
			Me.CheckInitialization()
			Return Me._Base.DBVerify
		End Get
	End Property

	' Field Orientation
	Public Property Orientation As OfficeTemplate.rooFieldOrientation
		Get
			Me.CheckInitialization()
			Return Me._Base.Orientation
		End Get
		Set(value As OfficeTemplate.rooFieldOrientation)
			Me.CheckInitialization()
			Me._Base.Orientation = value
		End Set
	End Property

	' Field Data Type
	Public Property DataType As OfficeTemplate.rooDataType
		Get
			Me.CheckInitialization()
			Return Me._Base.DataType
		End Get
		Set(value As OfficeTemplate.rooDataType)
			Me.CheckInitialization()
			Me._Base.DataType = value
		End Set
	End Property

	' Field Name
	Public Property FieldName As String
		Get
			Me.CheckInitialization()
			Return Me._Base.FieldName
		End Get
		Set(value As String)
			Me.CheckInitialization()
			Me._Base.FieldName = value
		End Set
	End Property

	' Top of field
	Public Property Top As Short
		Get
			Me.CheckInitialization()
			Return Me._Base.Top
		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Me._Base.Top = value
		End Set
	End Property

	' Left of field
	Public Property Left As Short
		Get
			Me.CheckInitialization()
			Return Me._Base.Left
		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Me._Base.Left = value
		End Set
	End Property

	' Bottom of field
	Public Property Bottom As Short
		Get
			Me.CheckInitialization()
			Return Me._Base.Bottom
		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Me._Base.Bottom = value
		End Set
	End Property

	' Right of field
	Public Property Right As Short
		Get
			Me.CheckInitialization()
			Return Me._Base.Right
		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Me._Base.Right = value
		End Set
	End Property

	' Width of Field
	Public ReadOnly Property Width As Short
		Get
			Me.CheckInitialization()
			' Derived from the edges, for example Left 100 and Right 350 give 250. No ordering
			' is enforced, so Right less than Left gives a negative width.
			Return CShort(Me._Base.Right - Me._Base.Left)
		End Get
	End Property

	' Height of Field
	Public ReadOnly Property Height As Short
		Get
			Me.CheckInitialization()
			' Bottom minus Top, for example Top 40 and Bottom 90 give 50. The sign follows the
			' same rule as Width.
			Return CShort(Me._Base.Bottom - Me._Base.Top)
		End Get
	End Property

	' # Keep this Field on Read?
	Public Property Read As Boolean
		Get
			Me.CheckInitialization()
			Return Me._Base.Read
		End Get
		Set(value As Boolean)
			Me.CheckInitialization()
			Me._Base.Read = value
		End Set
	End Property

	' Threshold value for determining if this field has been filled or not (0 if the engine default should be used)
	Public Property Threshold As Short
		Get
			Me.CheckInitialization()
			Return Me._Base.Threshold
		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Me._Base.Threshold = value
		End Set
	End Property

	' Unique Key to identify this field
	Public Property Key As String
		Get
			Me.CheckInitialization()
			Return Me._Base.Key
		End Get
		Set(value As String)
			Me.CheckInitialization()
			Me._Base.Key = value
		End Set
	End Property

	Public Property Tag As String
		Get
			Me.CheckInitialization()
			Return Me._Base.Tag
		End Get
		Set(value As String)
			Me.CheckInitialization()
			Me._Base.Tag = value
		End Set
	End Property

	' Value that must be in the Trigger Field for this field to be present
	Public Property TriggerValue As String
		Get
			Return Me._Base.TriggerValue
		End Get
		Set(value As String)
			Me._Base.TriggerValue = value
		End Set
	End Property

	' Key of the Question which is a Trigger for this Field
	Public Property TriggerKey As String
		Get
			Return Me._Base.TriggerKey
		End Get
		Set(value As String)
			Me._Base.TriggerKey = value
		End Set
	End Property


	' Barcode Specific
	' Distance to len of the Barcode
	Public Property BarcodeDistance As Short
		Get
			' Type-specific properties follow one pattern: other field types read a neutral
			' default and writes are ignored silently. IsRecognitionType still throws on an
			' uninitialized object.
			If Not Me.IsRecognitionType(Template.RecognitionType.Barcode) Then Return 0S
			Return CType(Me._Base, BarcodeField).Distance
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.Barcode) Then
				CType(Me._Base, BarcodeField).Distance = value
			End If
		End Set
	End Property

	' # Barcode Length
	Public Property BarcodeLength As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Barcode) Then Return 0S
			Return CType(Me._Base, BarcodeField).Length
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.Barcode) Then
				CType(Me._Base, BarcodeField).Length = value
			End If
		End Set
	End Property

	' # Barcode Delimiter
	Public Property BarcodeDelimiter As String
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Barcode) Then Return String.Empty
			Return CType(Me._Base, BarcodeField).Delimiter
		End Get
		Set(value As String)
			If Me.IsRecognitionType(Template.RecognitionType.Barcode) Then
				CType(Me._Base, BarcodeField).Delimiter = value
			End If
		End Set
	End Property

	' ImageField Specific
	' Auto Detect Image Fields
	Public Property AutoDetect As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return False
			Return CType(Me._Base, ImageField).AutoDetect
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).AutoDetect = value
			End If
		End Set
	End Property

	' Original Image Compression Method
	Public Property ImageClipCompression As OfficeTemplate.rooImageClipCompression
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return OfficeTemplate.rooImageClipCompression.Unknown
			Return CType(Me._Base, ImageField).ClipCompression
		End Get
		Set(value As OfficeTemplate.rooImageClipCompression)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).ClipCompression = value
			End If
		End Set
	End Property

	' Original Image Type
	Public Property ImageClipType As OfficeTemplate.rooImageClipType
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return OfficeTemplate.rooImageClipType.Unknown
			Return CType(Me._Base, ImageField).ClipType
		End Get
		Set(value As OfficeTemplate.rooImageClipType)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).ClipType = value
			End If
		End Set
	End Property

	' Original CLIP Filename
	Public Property ImageClipFile As String
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return String.Empty
			Return CType(Me._Base, ImageField).ClipFile
		End Get
		Set(value As String)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).ClipFile = value
			End If
		End Set
	End Property

	' Add Column was Run?
	Public Property ImageClipAddColumn As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return False
			Return CType(Me._Base, ImageField).ClipAddColumn
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).ClipAddColumn = value
			End If
		End Set
	End Property

	' Fill with Prompt?
	Public Property ImageFillPrompt As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return False
			Return CType(Me._Base, ImageField).FillPrompt
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).FillPrompt = value
			End If
		End Set
	End Property

	' Value that must be in the Trigger Field (Question) for this Field to be present
	Public Property ImageLinkValue As String
		Get
			' Same storage as TriggerValue, for every field type and not just image fields.
			' Writing either property changes both.
			Return Me._Base.TriggerValue
		End Get
		Set(value As String)
			Me._Base.TriggerValue = value
		End Set
	End Property

	' Trigger Field (Question) Key used with "Value"
	Public Property ImageLinkQuestionKey As String
		Get
			' Same storage as TriggerKey.
			Return Me._Base.TriggerKey
		End Get
		Set(value As String)
			Me._Base.TriggerKey = value
		End Set
	End Property


	Public Property DefaultFill As String
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return String.Empty
			Return CType(Me._Base, ImageField).DefaultFill
		End Get
		Set(value As String)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).DefaultFill = value
			End If
		End Set
	End Property

	Public Property AutoIncrement As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return False
			Return CType(Me._Base, ImageField).AutoIncrement
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).AutoIncrement = value
			End If
		End Set
	End Property

	Public Property AutoIncrementSpansTemplates As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return False
			Return CType(Me._Base, ImageField).AutoIncrementSpansTemplates
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).AutoIncrementSpansTemplates = value
			End If
		End Set
	End Property

	Public Property FillValue As Integer
		Get
			' Non-image fields read -1 here, not 0.
			If Not Me.IsRecognitionType(Template.RecognitionType.Image) Then Return -1
			Return CType(Me._Base, ImageField).FillValue
		End Get
		Set(value As Integer)
			If Me.IsRecognitionType(Template.RecognitionType.Image) Then
				CType(Me._Base, ImageField).FillValue = value
			End If
		End Set
	End Property

	'Extra information
	Public ReadOnly Property Extra As OfficeFieldExtra
		Get
			' Never Nothing. Non-OMR fields get an empty OfficeFieldExtra.
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return New OfficeFieldExtra
			Return New OfficeFieldExtra(CType(Me._Base, OMRField).Extra)
		End Get
	End Property

	' OMR Specific

	' # Rows in the Field
	Public Property NumRows As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			Return CType(Me._Base, OMRField).NumRows
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).NumRows = value
			End If
		End Set
	End Property

	' # Columns in the Field
	Public Property NumCols As Short
		Get

			Me.CheckInitialization()

			' Both OMR and barcode fields carry a column count. Every other type reads 0, and
			' the setter ignores them.
			Select Case (Me._Base.RecognitionType)
				Case Template.RecognitionType.OMR
					Return CType(Me._Base, OMRField).NumCols
				Case Template.RecognitionType.Barcode
					Return CType(Me._Base, BarcodeField).NumCols
				Case Else

					Return 0S

			End Select

		End Get
		Set(value As Short)
			Me.CheckInitialization()
			Select Case (Me._Base.RecognitionType)
				Case Template.RecognitionType.OMR
					CType(Me._Base, OMRField).NumCols = value
				Case Template.RecognitionType.Barcode
					CType(Me._Base, BarcodeField).NumCols = value
			End Select
		End Set
	End Property

	' Field Start Row
	Public Property StartRow As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			Return CType(Me._Base, OMRField).StartRow
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).StartRow = value
			End If
		End Set
	End Property

	' OMR Row Gap
	Public Property RowGap As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			Return CType(Me._Base, OMRField).RowGap
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).RowGap = value
			End If
		End Set
	End Property

	' Field Start Column
	Public Property StartCol As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			Return CType(Me._Base, OMRField).StartCol
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).StartCol = value
			End If
		End Set
	End Property

	' OMR Col Gap
	Public Property ColGap As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			Return CType(Me._Base, OMRField).ColGap
		End Get
		Set(value As Short)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).ColGap = value
			End If
		End Set
	End Property

	' Linked OMR Field Group #
	Public Property LinkGroup As Integer
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0
			Return CType(Me._Base, OMRField).LinkGroup
		End Get
		Set(value As Integer)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).LinkGroup = value
			End If
		End Set
	End Property

	' Is First Field in a Link Group
	Public Property LinkStart As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
			Return CType(Me._Base, OMRField).LinkStart
		End Get
		Set(value As Boolean)
			If Me.IsRecognitionType(Template.RecognitionType.OMR) Then
				CType(Me._Base, OMRField).LinkStart = value
			End If
		End Set
	End Property

	' Is present in some part of a Link Group (Field is a standin for another one)
	Public ReadOnly Property IsSubsequentPartOfLinkGroup As Boolean
		Get
			Return Me._Base.IsSubsequentPartOfLinkGroup
		End Get
	End Property

	' Returns true if the field is linked
	Public ReadOnly Property IsLinked As Boolean
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
			' A field counts as linked if it starts a group or has a group number above 0. A
			' zero or negative group alone does not count.
			Return (CType(Me._Base, OMRField).LinkStart OrElse
						CType(Me._Base, OMRField).LinkGroup > 0)
		End Get


	End Property

	' Number of marks that can be in this Field
	Public ReadOnly Property NumMarks As Short
		Get
			If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return 0S
			' Columns times rows, for example 5 columns and 4 rows give 20 marks. Short
			' arithmetic is overflow-checked, so 200 by 200 (40000) throws OverflowException.
			Return CShort(CType(Me._Base, OMRField).NumCols * CType(Me._Base, OMRField).NumRows)
		End Get
	End Property

	' String Pattern which can be used as a filter (Null if not used)
	Public Property Pattern As String
		Get
			Return Me._Base.Pattern
		End Get
		Set(value As String)
			Me._Base.Pattern = value
		End Set
	End Property

	' Returns if the fields dependency has been set (See fieltrigger). For the field to be active the related key must be in the trigger questions value
	Public Function HasTrigger() As Boolean
		Return Me._Base.HasTrigger()
	End Function

	' Returns the depth of the trigger chain for this field
	Public Function TriggerDepth() As Integer
		Return Me._Base.TriggerDepth
	End Function

	' checks the triggers for this object and indicates if the dependency chain is circular
	Public Function IsTriggerDependencyChainCircular() As Boolean
		Return Me._Base.IsTriggerDependencyChainCircular()
	End Function

	' Returns the trigger field object (if present)
	Public Function GetTriggerField() As OfficeField
		Dim fld As Field = Me._Base.GetTriggerField()
		If fld Is Nothing Then Return Nothing
		' A new wrapper is built on each call, and it shares the trigger field with its owner.
		' Calling Free on it disposes that shared field.
		Return New OfficeField(fld)
	End Function

	' Returns the trigger question object (if present)
	Public Function GetTriggerQuestion() As OfficeQuestion
		Dim question As Question = Me._Base.GetTriggerQuestion()
		If question Is Nothing Then Return Nothing
		Return New OfficeQuestion(question)
	End Function

	' Whether there is more than one field object used by a multifield
	Public Function IsAsync() As Boolean
		Return Me._Base.IsAsync
	End Function

	' is the input mask supported (SSN, PHONE, CITY, STATE, ZIP, SSNZIP, CITYSTATEZIP, CITYSTZIP, CSZ, DATE, DATE4)
	Public Function IsInputMaskSupported() As Boolean
		Return Me._Base.IsInputMaskSupported()
	End Function

	' ApplyMask returns the masked output for the given field data
	Public Function ApplyInputMask(data As String, strict As Boolean, ByRef isCompatible As Boolean) As String
		' isCompatible is passed through by reference, so the COM caller receives the value
		' the wrapped field sets.
		Return Me._Base.ApplyInputMask(data, strict, isCompatible)
	End Function

	' Split the Input pattern into its delimited items
	Public Function SplitInputMask() As String()
		' Converted to a plain string array because COM clients cannot consume generic
		' collections.
		Return Me._Base.SplitInputMask.ToArray
	End Function

	' Returns the input mask for this fields type
	Public Function GetInputMask() As String
		Return Me._Base.GetInputMask()
	End Function

	' This Should be called internally when a new symitem is found in the base image
	Public Function Align(Optional deprecatedXResolution As Integer = 0, Optional deprecatedYResolution As Integer = 0) As Boolean
		If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
		Return CType(Me._Base, OMRField).Align()
	End Function

	' Attempts to find and locate mark to determine number of rows, cols, and start row and start col in Field
	Public Function BubbleSearch(ByRef numCols As Short, ByRef numRows As Short, ByRef result As Short) As Boolean
		' numCols, numRows and result are filled by reference only for OMR fields. For other
		' types they are left unchanged and False is returned.
		If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
		Return CType(Me._Base, OMRField).BubbleSearch(numCols, numRows, result)
	End Function

	' Locates the given bubble in the provided orientated image based on parameters set in the field
	' Result coordinates are based on provided orientated image
	' If bubble location is partially out of bounds of the image it will cap the points to the
	' max width and height of the provided image
	' no layout will return false
	' colIndex and rowIndex are zero based (will be used in collections, arrays, and within calculations)
	Public Function LocateBubble(colIndex As Integer, rowIndex As Integer, ByRef top As Integer, ByRef left As Integer, ByRef bottom As Integer, ByRef right As Integer) As Boolean
		If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
		' Callers pass 1-based indices, which are converted to zero-based here. For example
		' column 1, row 1 reaches the OMR field as 0, 0.
		colIndex -= 1
		rowIndex -= 1
		Return CType(Me._Base, OMRField).LocateBubble(colIndex, rowIndex, top, left, bottom, right, 100, 0)
	End Function

	' Finds and loads the field's layout based on parameters set in the field
	Public Function CalculateLayout(bubbles As OfficeBubbles) As Boolean
		If Not Me.IsRecognitionType(Template.RecognitionType.OMR) Then Return False
		' bubbles must not be Nothing, since its Base is read before the call.
		Return CType(Me._Base, OMRField).CalculateLayout(bubbles.Base)
	End Function

	' Is this field currently registered
	Public Function IsRegistered() As Boolean

		Me.CheckInitialization()

		' Barcode, OCR and ICR fields always report as registered. An unrecognized type
		' reports False.
		Select Case (Me._Base.RecognitionType)
			Case Template.RecognitionType.Barcode
				Return True
			Case Template.RecognitionType.Image
				Return CType(Me._Base, ImageField).IsRegistered
			Case Template.RecognitionType.OCR
				Return True
			Case Template.RecognitionType.ICR
				Return True
			Case Template.RecognitionType.OMR
				Return CType(Me._Base, OMRField).IsRegistered
			Case Else
				Return False

		End Select
	End Function

	' Register this Field
	' Returns the # of items that were not registered due to warnings
	Public Function Register() As Integer

		Me.CheckInitialization()

		' Only image and OMR fields do any registering. Every other type reports 0 warnings.
		Select Case (Me._Base.RecognitionType)
			Case Template.RecognitionType.Barcode
				Return 0
			Case Template.RecognitionType.Image
				Return CType(Me._Base, ImageField).Register()
			Case Template.RecognitionType.OCR
				Return 0
			Case Template.RecognitionType.ICR
				Return 0
			Case Template.RecognitionType.OMR
				Return CType(Me._Base, OMRField).Register
			Case Else
				Return 0


		End Select

	End Function

	' # Items in Field
	Public Function NumItems(Optional ignoreID As Boolean = False) As Integer

		Me.CheckInitialization()
		Return Me._Base.ItemCount(ignoreID)

	End Function


	' # IDs (Columns) in Field, optional visibleOnly (exclude invisible items)
	Public Function NumIDs(Optional idType As OfficeTemplate.rooIDType = OfficeTemplate.rooIDType.Any, Optional visibleOnly As Boolean = False) As Integer

		Me.CheckInitialization()
		Return Me._Base.IDCount(idType, visibleOnly)

	End Function

	' Get the Number of Items that have an ID specified that are being ignored
	Public Function HiddenIDCount(Optional idType As OfficeTemplate.rooIDType = OfficeTemplate.rooIDType.Any) As Integer
		Me.CheckInitialization()
		Return Me._Base.HiddenIDCount(idType)
	End Function

	' Create a OfficeField Object from the Collecion
	Public Function Clone() As OfficeField
		' Clone keeps both the link and the key. Copy with its defaults drops both.
		Return Me.Copy(True, True)
	End Function

	' Create a OfficeField Object from the Collecion
	Public Function Copy(Optional keepLink As Boolean = False, Optional keepKey As Boolean = False) As OfficeField

		Me.CheckInitialization()

		Select Case (Me._Base.RecognitionType)
			Case Template.RecognitionType.Barcode
				' Barcode, OCR and ICR copies take only keepKey, so keepLink has no effect for
				' them.
				Return New OfficeField(DirectCast(CType(Me._Base, BarcodeField).Copy(keepKey), Field))
			Case Template.RecognitionType.Image
				Return New OfficeField(DirectCast(CType(Me._Base, ImageField).Copy(keepLink, keepKey), Field))
			Case Template.RecognitionType.OMR
				Return New OfficeField(DirectCast(CType(Me._Base, OMRField).Copy(keepLink, keepKey), Field))
			Case Template.RecognitionType.OCR
				Return New OfficeField(DirectCast(CType(Me._Base, OCRField).Copy(keepKey), Field))
			Case Template.RecognitionType.ICR
				Return New OfficeField(DirectCast(CType(Me._Base, ICRField).Copy(keepKey), Field))
			Case Else
				Throw New System.NotImplementedException

		End Select

	End Function

	' Free the Field from Memory
	Public Sub Free()
		' Safe to call twice because of the Nothing check. Afterwards members that check
		' initialization throw until Initialize is called again.
		If Me._Base IsNot Nothing Then Me._Base.Dispose()
		Me._Base = Nothing
		Me._Initialized = False
	End Sub

	' returns the index of the associated item of the question passed in based on the question index
	' will return the first instance of a question associated with the field
	' (field can have a one to many relationship to questions, in this case multiple items object to different
	' questions and in that case only the first item index will be returned)
	' the question passed in is zero based
	' returns 1 based index (1 to NumItems()) of Item position in field
	Public Function GetItemIndex(questionIndex As Integer) As Integer
		Me.CheckInitialization()
		' The caller's question index is treated as 1-based and converted down, and the result
		' is converted up. For example question 3 is looked up as 2, and an inner item index
		' of 1 is returned as 2.
		questionIndex -= 1
		Return Me._Base.GetItemIndex(questionIndex) + 1
	End Function

	' Return ItemIndex of this Field within the Owner Template/MultiField (optionally pass in use ExportOrder?)
	' Used to index Template or MultiField collections
	Public Function ReturnIndex(Optional templateBased As Boolean = False) As Integer

		Me.CheckInitialization()

		If templateBased Then
			' The inner index is zero-based, so 0 is returned as 1.
			Return Me._Base.ReturnTemplateBasedIndex + 1	' 1 based
		Else
			Return Me._Base.ReturnIndex + 1	' 1 based
		End If
	End Function

	' Legacy, used by Queries now to return Export order
	Public Function ReturnTemplateBasedIndex() As Integer
		Me.CheckInitialization()
		Return Me._Base.ReturnTemplateBasedIndex + 1 ' Make 1 based
	End Function

	Private Function IsRecognitionType(recogType As Template.RecognitionType) As Boolean
		Me.CheckInitialization()
		' Compares a Template.RecognitionType with the rooRecogType property. This relies on
		' the two enums using the same numeric values.
		Return recogType = Me.RecognitionType
	End Function

	Private Sub CheckInitialization()

		' This is the single gate behind the initialization rule. It raises a plain Exception
		' rather than a typed one.
		If Not Me._Initialized Then Throw New Exception("The field object has not been initialized. The field object must be initialized by calling the Inialize method before it can be used.")

	End Sub

End Class
