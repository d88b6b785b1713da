' Builds lookup caches over one template's questions at construction: by name, by id (the
' question's Key), id to name, question to name, and a flat list. Validator creates one per
' Initialize and hands it to profile loading and to every rule. The generic lookups accept only
' String or Question keys; any other key type, including Nothing, yields Nothing or an empty
' string.
Imports Zalbevio.Remark.Template

Public Class TemplateReferences
	Private _Template As Template
	''' <summary>
	''' Replaced by the template's own dictionary in the constructor, so this initial instance is
	''' discarded.
	''' </summary>
	Private _QuestionsByName As New Generic.Dictionary(Of String, Question)
	''' <summary>
	''' If two questions share a Key, the one enumerated later overwrites the earlier entry.
	''' </summary>
	Private _QuestionsById As New Generic.Dictionary(Of String, Question)
	Private _QuestionNamesById As New Generic.Dictionary(Of String, String)
	Private _QuestionNamesByQuestion As New Generic.Dictionary(Of Question, String)
	Private _Questions As New Generic.List(Of Question)

	Public ReadOnly Property Template() As Template
		Get
			Return _Template
		End Get
	End Property

	Private ReadOnly Property QuestionsByName() As Generic.Dictionary(Of String, Question)
		Get
			Return _QuestionsByName
		End Get
	End Property

	Private ReadOnly Property QuestionsById() As Generic.Dictionary(Of String, Question)
		Get
			Return _QuestionsById
		End Get
	End Property

	Private ReadOnly Property QuestionNamesById() As Generic.Dictionary(Of String, String)
		Get
			Return _QuestionNamesById
		End Get
	End Property

	Public ReadOnly Property QuestionNamesByQuestion() As Generic.Dictionary(Of Question, String)
		Get
			Return _QuestionNamesByQuestion
		End Get
	End Property

	''' <summary>
	''' Only ByName and ById are valid; any other value cast to SearchType throws ArgumentException.
	''' </summary>
	Public ReadOnly Property Questions(ByVal mapType As SearchType) As Generic.Dictionary(Of String, Question)
		Get
			Select Case mapType
				Case SearchType.ByName
					Return QuestionsByName
				Case SearchType.ById
					Return QuestionsById
			End Select

			Throw New ArgumentException("mapType")
		End Get
	End Property

	Public ReadOnly Property Questions() As Generic.List(Of Question)
		Get
			Return _Questions
		End Get
	End Property

	Public Sub New(ByVal template As Template)
		' Assign the reference to the template document for other classes to use.
		If template Is Nothing Then
			Throw New ArgumentNullException("template")
		End If

		_Template = template

		' Initialize the lists of cached references.
		_QuestionsByName = template.GetItemsByName()

		' Initialize the lists of individual questions by ID. Cache their names too, to simplify lookups.
		For Each kvp As Generic.KeyValuePair(Of String, Question) In QuestionsByName
			' The list keeps the enumeration order of the name dictionary.
			Me.Questions.Add(kvp.Value)
			' Indexer assignment rather than Add, so duplicate ids overwrite instead of throwing.
			QuestionsById(kvp.Value.Key) = kvp.Value
			QuestionNamesById(kvp.Value.Key) = kvp.Key
			QuestionNamesByQuestion(kvp.Value) = kvp.Key
		Next
	End Sub

	Public Enum SearchType
		ByName
		ById
	End Enum

	Public Function FindQuestion(Of T)(ByVal key As T) As Question
		' Without a search type, keys are treated as ids.
		Return FindQuestion(Of T)(key, SearchType.ById)
	End Function

	Public Function FindQuestion(Of T)(ByVal key As T, ByVal searchType As SearchType) As Question
		' Non-string keys return Nothing, even a Question; e.g. FindQuestion(5) or a Nothing key
		' gives Nothing.
		If Not TypeOf key Is String Then
			Return Nothing
		End If

		' A missing key returns Nothing instead of raising KeyNotFoundException.
		If Not Questions(searchType).ContainsKey(key.ToString()) Then
			Return Nothing
		End If

		Return Questions(searchType)(key.ToString())
	End Function

	Public Function FindQuestionName(Of T)(ByVal key As T) As String
		Select Case True
			' String keys are looked up as ids, not names, so passing a name returns empty unless
			' it also happens to be an id.
			Case TypeOf key Is String
				If Not QuestionNamesById.ContainsKey(key.ToString()) Then
					Return String.Empty
				End If

				Return QuestionNamesById(key.ToString())
			Case TypeOf key Is Question
				' Going through CObj lets the generic T be cast to Question.
				Dim keyQuestion As Question = DirectCast(CObj(key), Question)
				If Not QuestionNamesByQuestion.ContainsKey(keyQuestion) Then
					Return String.Empty
				End If

				Return QuestionNamesByQuestion(keyQuestion)
			Case Else
				Return String.Empty
		End Select
	End Function

End Class
