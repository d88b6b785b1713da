''' <summary>
''' Report information for one question: its statistics from the data set's QuestionStats and
''' AnswerItemStats tables, and what the answer key says of it (correct answers, subjective
''' maximum, value range, order).
''' </summary>
Public Class QuestionData

	Public Property QuestionID() As Integer
	Public Property QuestionName() As String
	Public Property QuestionText() As String
	Public Property Order() As Integer
	Public Property Mean() As Double
	Public Property PointBiserial() As Double
	Public Property NumberNA() As Integer
	Public Property NumberBlank() As Integer
	Public Property NumberMultiple() As Integer
	Public Property NumberMissing() As Integer
	Public Property TotalValid() As Integer

	''' <summary>
	''' Counted by the student response report, which runs before the reports that read them.
	''' </summary>
	Public Property NumberCorrect() As Integer
	Public Property NumberIncorrect() As Integer
	Public Property NumberInvalid() As Integer

	Public Property IsSubjective() As Boolean
	Public Property SubjectiveMaxScore() As Double
	Public Property IsNumeric() As Boolean
	Public Property IsAnyPartOfAnswerCorrect() As Boolean
	Public Property PointsCorrect() As Double
	Public Property MinValue() As Double
	Public Property MaxValue() As Double

	''' <summary>The response options, in the data set's answer order.</summary>
	Public ReadOnly Property Answers() As New List(Of AnswerData)

	''' <summary>The key's correct choices, over all versions.</summary>
	Public ReadOnly Property CorrectAnswerList() As New List(Of String)

	Public Sub New(ByVal iQuestionID As Integer, ByVal sQuestionName As String, ByVal sQuestionText As String, ByVal iOrder As Integer, ByVal iNumberNA As Integer,
				   ByVal iTotalValid As Integer, ByVal iNumberBlank As Integer, ByVal iNumberMultiple As Integer, ByVal iNumberMissing As Integer,
				   ByVal dPointBiserial As Double, ByVal dMean As Double)
		Me.QuestionID = iQuestionID
		Me.QuestionName = sQuestionName
		Me.QuestionText = sQuestionText
		Me.Order = iOrder
		Me.NumberNA = iNumberNA
		Me.TotalValid = iTotalValid
		Me.NumberBlank = iNumberBlank
		Me.NumberMultiple = iNumberMultiple
		Me.NumberMissing = iNumberMissing
		Me.PointBiserial = dPointBiserial
		Me.Mean = dMean
	End Sub

	''' <summary>A question the key holds but the data set does not.</summary>
	Public Sub New(ByVal bIsSubjective As Boolean, ByVal iSubjectiveMaxScore As Integer, ByVal sQuestionName As String, ByVal iOrder As Integer)
		Me.IsSubjective = bIsSubjective
		Me.SubjectiveMaxScore = iSubjectiveMaxScore
		Me.QuestionName = sQuestionName
		Me.QuestionText = sQuestionName
		Me.Order = iOrder
	End Sub

	''' <summary>Every respondent: the valid answers and the blank, multiple and missing ones.</summary>
	Public ReadOnly Property TotalResponses() As Integer
		Get
			Return TotalValid + NumberBlank + NumberMultiple + NumberMissing
		End Get
	End Property

	Public ReadOnly Property PercentCorrect() As Double
		Get
			Return If(TotalResponses = 0, 0, NumberCorrect / TotalResponses * 100)
		End Get
	End Property

	''' <summary>The correct choices, comma-separated; Nothing when the key gives none.</summary>
	Public ReadOnly Property CorrectAnswer() As String
		Get
			Return If(CorrectAnswerList.Count = 0, Nothing, String.Join(",", CorrectAnswerList))
		End Get
	End Property

	''' <summary>The response options in order, which tells questions with other options apart.</summary>
	Public ReadOnly Property AnswerString() As String
		Get
			Return String.Join(",", Answers.Select(Function(a) a.Response))
		End Get
	End Property

	''' <summary>
	''' A response is correct when it is one of the correct choices where any of them is accepted,
	''' or all of them marked together where all are needed.
	''' </summary>
	Public Function CheckIfCorrectAnswer(ByVal sResponse As String) As Boolean
		If sResponse Is Nothing OrElse CorrectAnswerList.Count = 0 Then Return False
		If IsAnyPartOfAnswerCorrect OrElse CorrectAnswerList.Count = 1 Then Return CorrectAnswerList.Contains(sResponse)
		Return sResponse = String.Join(String.Empty, CorrectAnswerList)
	End Function

	''' <summary>True when the response is one of the question's options.</summary>
	Public Function CheckIfValidAnswer(ByVal sResponse As String) As Boolean
		Return Answers.Any(Function(a) a.Response = sResponse)
	End Function

	''' <summary>The value of the option given by that response; a response that is no option reads as a number.</summary>
	Public Function NumericEquivalent(ByVal sResponse As String) As Double
		Dim oAnswer As AnswerData = Answers.FirstOrDefault(Function(a) a.Response = sResponse)
		Return If(oAnswer Is Nothing, Val(sResponse), oAnswer.Value)
	End Function

End Class
