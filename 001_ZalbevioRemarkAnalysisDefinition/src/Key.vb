' Exposes an analysis key to COM clients by wrapping a Zalbevio.Remark.Analysis.Key held in _Base.
' Nearly every member forwards to that wrapped key, so results, validation and file handling all
' come from it. Collection properties wrap the matching underlying collection in a new COM-facing
' object on every read. OpenFile attaches the legacy loader handler before opening, and disposing
' this wrapper disposes the wrapped key.
Imports Zalbevio.Remark.Analysis.Definition

''' <summary>
''' The three constants fix the COM identity of the class, its default interface and its events
''' interface, so clients that were built against them depend on these exact values.
''' </summary>
<Global.Microsoft.VisualBasic.ComClass(Key.ClassId, Key.InterfaceId, Key.EventsId)> _
Public Class Key
	Implements IDisposable


	''' <summary>
	''' COM creation needs a parameterless constructor, so this one builds a fresh underlying key
	''' and hands it to the wrapping constructor.
	''' </summary>
	Public Sub New()
		MyClass.New(New Zalbevio.Remark.Analysis.Key())
	End Sub
	''' <summary>
	''' The given key becomes the target of every forwarded call; nothing is checked here, so a
	''' Nothing argument only surfaces when a member is first used.
	''' </summary>
	Public Sub New(key As Zalbevio.Remark.Analysis.Key)
		Me._Base = key
	End Sub


#Region "ComClass Fields"
	''' <summary>
	''' If any of these GUID strings is edited, COM clients that were already registered will no
	''' longer find the class or its interfaces.
	''' </summary>
	Public Const ClassId As String = "15ff8944-b9ad-49d2-ae55-0c165556471d"
	Public Const InterfaceId As String = "0595893a-3e66-467f-9d1a-f160d6b6549d"
	Public Const EventsId As String = "556fa7ad-43fc-4e9b-93d5-bdd97d206c35"
#End Region

#Region "Events Definitions"
	Public Event ValidationError(Message As String, InvalidQuestionID As String, InvalidVersionID As String, InvalidGroupID As String)
#End Region


#Region "Private Vars"
	Private _Base As Zalbevio.Remark.Analysis.Key
#End Region
#Region "Interal Properites"
	''' <summary>
	''' The property is hidden from COM and is Friend, so only managed code in this assembly reaches
	''' the wrapped key, as MergeGeneric does with another wrapper.
	''' </summary>
	<Global.System.Runtime.InteropServices.ComVisible(False)> _
	Friend ReadOnly Property Base() As Zalbevio.Remark.Analysis.Key
		Get
			Return _Base
		End Get
	End Property
#End Region

#Region "Properties"
	''' <summary>
	''' Each read builds a new wrapper, so two reads of the same property give distinct objects over
	''' the same underlying collection; compare their contents, not their references.
	''' </summary>
	Public ReadOnly Property Properties() As Properties
		Get
			Return New Properties(_Base.Properties)
		End Get
	End Property
	Public ReadOnly Property Headers() As Elements
		Get
			Return New Elements(_Base.Headers)
		End Get
	End Property
	Public ReadOnly Property Questions() As Questions
		Get
			Return New Questions(_Base.Questions)
		End Get
	End Property
	Public ReadOnly Property Items() As Items
		Get
			Return New Items(_Base.Items)
		End Get
	End Property
	Public ReadOnly Property Versions() As Versions
		Get
			Return New Versions(_Base.Versions)
		End Get
	End Property
	Public ReadOnly Property Groups() As Groups
		Get
			Return New Groups(_Base.Groups)
		End Get
	End Property
	Public ReadOnly Property GradeScales() As GradeScales
		Get
			Return New GradeScales(_Base.GradeScales)
		End Get
	End Property
	Public ReadOnly Property ScaledScores() As ScaledScores
		Get
			Return New ScaledScores(_Base.ScaledScores)
		End Get
	End Property
	''' <summary>
	''' The setters in this region write straight through to the wrapped key, and none of them
	''' checks the value here.
	''' </summary>
	Public Property FileVersion() As String
		Get
			Return _Base.FileVersion
		End Get
		Set(value As String)
			_Base.FileVersion = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			Return _Base.Name
		End Get
		Set(value As String)
			_Base.Name = Value
		End Set
	End Property
	Public Property Template() As String
		Get
			Return _Base.Template
		End Get
		Set(value As String)
			_Base.Template = Value
		End Set
	End Property
	Public Property Description() As String
		Get
			Return _Base.Description
		End Get
		Set(value As String)
			_Base.Description = Value
		End Set
	End Property
	Public Property Notes() As String
		Get
			Return _Base.Notes
		End Get
		Set(value As String)
			_Base.Notes = Value
		End Set
	End Property
	Public Property NumPages() As Integer
		Get
			Return _Base.NumPages
		End Get
		Set(value As Integer)
			_Base.NumPages = Value
		End Set
	End Property
	Public Property ReportType() As Key.RQSReportType
		Get
			Return _Base.ReportType
		End Get
		Set(value As Key.RQSReportType)
			_Base.ReportType = Value
		End Set
	End Property
	''' <summary>
	''' The wrapped key computes validity on every read, and no result is cached in this wrapper.
	''' </summary>
	Public ReadOnly Property IsValid() As Boolean
		Get
			Return _Base.IsValid
		End Get
	End Property
	Public ReadOnly Property HasCustomHeader() As Boolean
		Get
			Return _Base.HasCustomHeader
		End Get
	End Property
#End Region

#Region "Functions"
	Public Sub Clear()
		_Base.Clear()
	End Sub
	''' <summary>
	''' The returned wrapper holds the result of the underlying Copy, so disposing it disposes that
	''' object and leaves this key untouched.
	''' </summary>
	Public Function Copy() As Key
		Return New Key(_Base.Copy())
	End Function

	Public Sub RemoveUnused()
		_Base.RemoveUnused()
	End Sub
	Public Sub RemoveUnusedQuestions()
		_Base.RemoveUnusedQuestions()
	End Sub
	Public Sub RemoveUnusedGroups()
		_Base.RemoveUnusedGroups()
	End Sub
	Public Sub RemoveUnusedGradeScales()
		_Base.RemoveUnusedGradeScales()
	End Sub
	Public Sub RemoveUnusedScaledScores()
		_Base.RemoveUnusedScaledScores()
	End Sub
	Public Function AddDefaultGroup() As Boolean
		Return _Base.AddDefaultGroup()
	End Function
	Public Function AddDefaultVersion() As Boolean
		Return _Base.AddDefaultVersion()
	End Function
	Public Function AddDefaults() As Boolean
		Return _Base.AddDefaults()
	End Function
	''' <summary>
	''' The interop Optional and DefaultParameterValue attributes let COM callers omit arguments.
	''' numQuestions and possiblePoints are ByRef Object, so whatever the underlying call assigns to
	''' them reaches the caller.
	''' </summary>
	Public Function GetExtraCredit(<Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> versionID As Object, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> groupID As Object, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(0)> ByRef numQuestions As Object, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(0)> ByRef possiblePoints As Object) As Boolean
		Return _Base.GetExtraCredit(versionID, groupID, numQuestions, possiblePoints)
	End Function
	Public Sub Genericize()
		_Base.Genericize()
	End Sub
	''' <summary>
	''' The wrapped key is not involved; each call returns a new GUID in the default format, 36
	''' characters with hyphens.
	''' </summary>
	Public Function NewGuid() As String
		Return System.Guid.NewGuid().ToString()
	End Function
	''' <summary>
	''' The argument is checked first because the next step dereferences genericKey.Base; a Nothing
	''' would otherwise surface as a NullReferenceException rather than a named argument error.
	''' </summary>
	Public Sub MergeGeneric(genericKey As Key)
		If genericKey Is Nothing Then
			Throw New ArgumentNullException("genericKey")
		End If
		_Base.MergeGeneric(genericKey.Base)
	End Sub
	Public Sub MergeText(file As String)
		_Base.MergeText(file)
	End Sub
	Public Function SaveHeader(headerFile As String) As Boolean
		Return _Base.SaveHeader(headerFile)
	End Function
	Public Function LoadHeader(headerFile As String) As Boolean
		Return _Base.LoadHeader(headerFile)
	End Function
	Public Function OpenFile(file As String) As Boolean
		' Removing before adding keeps exactly one subscription, however often OpenFile runs on
		' this wrapper. Without the removal, each call would stack another handler and the legacy
		' loader would run once per subscription.
		RemoveHandler _Base.LoadLegacyKey, AddressOf Legacy.LoadLegacyKey
		AddHandler _Base.LoadLegacyKey, AddressOf Legacy.LoadLegacyKey
		Return _Base.OpenFile(file)
	End Function
	Public Function SaveFile(file As String, Optional encrypt As Boolean = True) As Boolean
		' The catch rethrows with Throw, which keeps the original stack trace, so the Try changes
		' neither the result nor the exception the caller sees.
		Try
			Return _Base.SaveFile(file, encrypt)
		Catch ex As Exception
			Throw
		End Try
	End Function
	Public Function ScaledScoreIsValid(Optional groupID As Object = Nothing) As Boolean
		Return _Base.ScaledScoreIsValid(groupID)
	End Function
	''' <summary>
	''' throwException defaults to True. The ByRef ID parameters carry back whatever identifiers the
	''' underlying call assigns. The order of the ID parameters differs between Validate,
	''' ValidateGroups and ValidateVersions, so pass them by name.
	''' </summary>
	Public Function Validate(<Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(True)> throwException As Boolean, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidQuestionID As String, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidVersionID As String, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidGroupID As String) As Boolean
		Return _Base.Validate(throwException, invalidQuestionID, invalidVersionID, invalidGroupID)
	End Function
	Public Function ValidateGroups(<Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(True)> throwException As Boolean, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidGroupID As String, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidVersionID As String) As Boolean
		Return _Base.ValidateGroups(throwException, invalidGroupID, invalidVersionID)
	End Function
	Public Function ValidateVersions(<Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(True)> throwException As Boolean, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidVersionID As String, _
			   <Global.System.Runtime.InteropServices.Optional(), Global.System.Runtime.InteropServices.DefaultParameterValue(Nothing)> ByRef invalidGroupID As String, _
			   Optional validatePositions As Boolean = True) As Boolean
		Return _Base.ValidateVersions(throwException, invalidVersionID, invalidGroupID, validatePositions)
	End Function
	''' <summary>
	''' An omitted totalPossibleScore arrives as RQSValue.Undefined converted to Double, so -999 is
	''' passed as -999.0, and the wrapped key decides what that sentinel means.
	''' </summary>
	Public Function CalculatePercentScore(totalScore As Double, Optional totalPossibleScore As Double = Key.RQSValue.Undefined) As Double
		Return _Base.CalculatePercentScore(totalScore, totalPossibleScore)
	End Function
	''' <summary>
	''' This shares the same -999.0 default as CalculatePercentScore and is passed through
	''' unchanged.
	''' </summary>
	Public Function CalculateTotalScore(percentScore As Double, Optional totalPossibleScore As Double = Key.RQSValue.Undefined) As Double
		Return _Base.CalculateTotalScore(percentScore, totalPossibleScore)
	End Function
	''' <summary>
	''' versionID and groupID default to Nothing and extra credit is included unless the caller
	''' passes False.
	''' </summary>
	Public Function CalculateTotalPossibleScore( _
							Optional versionID As Object = Nothing, _
							Optional groupID As Object = Nothing, _
							Optional includeExtraCredit As Boolean = True) As Double
		Return _Base.CalculateTotalPossibleScore(versionID, groupID, includeExtraCredit)
	End Function
#End Region

#Region "Enumerations"
	''' <summary>
	''' These enums reach COM clients as their integer values, so renumbering a member changes what
	''' existing callers send and receive.
	''' </summary>
	Public Enum RQSDataType
		Numeric = 1
		Text = 2
	End Enum
	Public Enum RQSMultiplesPermitted
		No = 0
		All = 1
	End Enum
	Public Enum RQSReportDataType
		Numeric = 1
		Text = 2
	End Enum
	Public Enum RQSReportType
		None = 0
		Grade = 1
		Survey = 2
		GenericGrade = 3
	End Enum
	Public Enum RQSScaledScoreCriteria
		None = 0
		Overall = 1
		Objective = 2
		Subjective = 3
		LearningObjective = 4
	End Enum
	Public Enum RQSScaledScoreValues
		None = 0
		DBTotal = 1
		DBPercent = 2
		DBPercentile = 3
		DBScore = 4
		DBGrade = 5
	End Enum
	''' <summary>
	''' Undefined supplies the default total possible score in the Calculate functions above.
	''' </summary>
	Public Enum RQSValue
		Undefined = -999
		ClassAverage = -998
		RoundDecimals = 10
	End Enum
	Public Enum RQSVersionType
		None = 0
		Standard = 1
		Advanced = 2
		Identifier = 3
		Answer = 4
	End Enum
#End Region

#Region "IDisposable Support"
	''' <summary>
	''' The flag makes a second Dispose call a no-op, so the wrapped key is disposed at most once.
	''' </summary>
	Private disposedValue As Boolean ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			' The only shown caller passes True, because this class declares no finalizer that
			' would pass False.
			If disposing Then
				_Base.Dispose()
			End If
		End If
		' The flag is set even when disposing is False, so a later call with True will not dispose
		' the wrapped key.
		Me.disposedValue = True
	End Sub

#Region " IDisposable Support "
	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		' The class itself declares no finalizer, so suppression only matters for a derived class
		' that adds one.
		GC.SuppressFinalize(Me)
	End Sub
#End Region
#End Region

End Class
