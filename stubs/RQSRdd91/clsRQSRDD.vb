' Stand-in for the VB6 COM reader of series-95 answer keys, created by its ProgId
' "RQSRdd91.clsRQSRDD". The old binary format is not in the repository; this reader takes a plain
' text form of the members 001's Legacy.LoadLegacyKey reads, and Read returns False for any file
' not in that form, which the caller turns into its "legacy key could not be loaded" error.
'
' The form: UTF-8 text, one "Name=Value" line per value, lists separated by tabs.
'   [REPORT]             first line. Description, Notes, NumPages, ReportType, TemplateName;
'                        Header=name<TAB>value (one line each); ScaledScore and SubtestScaledScore
'                        (Name=Value fields such as ScaledScoreName=...<TAB>ScaledScoreValues=...).
'   [GRADESCALE], [SUBTESTGRADESCALE]   the key's and the subtests' shared grade scale:
'                        ScaleName, Grades (grades, best first) and StartValues (their start values).
'   [SUBTEST]            one section per subtest, in order: SubtestName, Description, Benchmark,
'                        ScaledScore, and ScaleName/Grades/StartValues for a scale of its own.
'   [VERSIONS]           VType, Question (its 1-based number), Answers (list),
'                        Sequence (list of 1-based question numbers; one line per version).
'   [QUESTION]           one section per question, in order: QuestionName, QuestionText, Topic,
'                        Benchmark, BlankText, BlankValue, CorrectAnd, DataType, Difficulty,
'                        ExtraCredit, IDField, IncludeGrade, IncludeTally, Keywords, Miscellaneous,
'                        MissingText, MissingValue, MultiplesPermitted, MultipleText, MultipleValue, NAValue,
'                        Notes, PartialCredit, CorrectPoints, IncorrectPoints, NoResponsePoints,
'                        SubjectivePoints, MinValue, Reference, SubjectiveField;
'                        AnswerValues and AnswerCodes (lists); CorrectAnswers and
'                        CorrectAnswerPoints (a list with one field per version, such as "(A,B)"
'                        and "1,1"); Subtests (a list with each subtest's weight).
' In AnswerCodes, CorrectAnswers, CorrectAnswerPoints and Subtests an empty field means none (not
' in that subtest). Numbers use "." for decimals; flags are True/False or 1/0. FileName is the file
' read. An unknown section or name, a line without "=" or a value that does not parse makes Read
' return False.
Imports System.Runtime.InteropServices

Namespace RQSRdd91

    <ComVisible(True), ProgId("RQSRdd91.clsRQSRDD")>
    Public Class clsRQSRDD

        Public ReadOnly Property Header As New Dictionary(Of String, String)
        Public Property Description As String = ""
        Private _FileName As String = ""
        Public Property Notes As String = ""
        Public Property NumPages As Integer
        Public Property ReportType As Integer
        Public Property TemplateName As String = ""
        Public Property GradeScale As GradeScale
        Public Property SubtestGradeScale As GradeScale
        Public Property ScaledScore As ScaledScore
        Public Property SubtestScaledScore As ScaledScore
        Public ReadOnly Property Subtests As New Items
        Public ReadOnly Property Versions As New Versions
        Public ReadOnly Property Questions As New Items

        ''' <summary>The file read.</summary>
        Public ReadOnly Property FileName As String
            Get
                Return _FileName
            End Get
        End Property

        Public Function Read(ByVal fileName As String) As Boolean
            Dim lines As String() = IO.File.ReadAllLines(fileName)
            If lines.Length = 0 OrElse Not lines(0).Trim().Equals("[REPORT]", StringComparison.OrdinalIgnoreCase) Then Return False
            _FileName = fileName
            Dim owner As Object = Me
            Try
                For Each line As String In lines.Skip(1)
                    If line.Trim() = "" Then Continue For
                    If line.StartsWith("[") Then
                        Select Case line.Trim().ToUpperInvariant()
                            Case "[GRADESCALE]" : GradeScale = New GradeScale : owner = GradeScale
                            Case "[SUBTESTGRADESCALE]" : SubtestGradeScale = New GradeScale : owner = SubtestGradeScale
                            Case "[SUBTEST]" : owner = New Subtest : Subtests.Add(owner)
                            Case "[VERSIONS]" : owner = Versions
                            Case "[QUESTION]" : owner = New Question : Questions.Add(owner)
                            Case Else : Return False
                        End Select
                        Continue For
                    End If
                    Dim at As Integer = line.IndexOf("="c)
                    If at < 1 Then Return False
                    Dim name As String = line.Substring(0, at).Trim(), value As String = line.Substring(at + 1)
                    Select Case True
                        Case owner Is Me AndAlso name = "Header"
                            Dim pair As String() = value.Split(ControlChars.Tab)
                            Header(pair(0)) = If(pair.Length > 1, pair(1), "")
                        Case owner Is Me AndAlso (name = "ScaledScore" OrElse name = "SubtestScaledScore"),
                             TypeOf owner Is Subtest AndAlso name = "ScaledScore"
                            SetValue(owner, name, New ScaledScore(value))
                        Case TypeOf owner Is Subtest AndAlso (name = "ScaleName" OrElse name = "Grades" OrElse name = "StartValues")
                            With CType(owner, Subtest)
                                If .GradeScale Is Nothing Then .GradeScale = New GradeScale
                                SetValue(.GradeScale, name, value)
                            End With
                        Case TypeOf owner Is Versions AndAlso name = "Sequence"
                            Versions.Sequences.Add(New Items(value.Split(ControlChars.Tab).Select(Function(n) CObj(Integer.Parse(n, CultureInfo.InvariantCulture)))))
                        Case Else
                            SetValue(owner, name, value)
                    End Select
                Next
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
                Return False
            End Try
            Return True
        End Function

        ' Sets the named property of the section's object from its text (a list for an Items
        ' property); a name the object does not have is a format error.
        Private Shared Sub SetValue(ByVal owner As Object, ByVal name As String, ByVal value As Object)
            Dim prop = owner.GetType().GetProperty(name)
            Dim isList As Boolean = prop IsNot Nothing AndAlso prop.PropertyType Is GetType(Items) AndAlso Not TypeOf owner Is clsRQSRDD AndAlso name <> "Sequences"
            If prop Is Nothing OrElse Not (isList OrElse prop.CanWrite) Then Throw New FormatException(name)
            Dim text As String = TryCast(value, String)
            Select Case True
                Case text Is Nothing : prop.SetValue(owner, value)
                Case isList
                    Dim list = CType(prop.GetValue(owner), Items)
                    For Each field As String In text.Split(ControlChars.Tab)
                        If name = "Subtests" Then
                            list.Add(If(field = "", New QuestionSubtest(0, False), New QuestionSubtest(Double.Parse(field, NumberStyles.Float, CultureInfo.InvariantCulture))))
                        Else
                            list.Add(If(field = "", Nothing, field))
                        End If
                    Next
                Case prop.PropertyType Is GetType(Boolean)
                    prop.SetValue(owner, If(text = "1" OrElse text = "0", text = "1", Boolean.Parse(text)))
                Case prop.PropertyType Is GetType(String) : prop.SetValue(owner, text)
                Case prop.PropertyType Is GetType(Integer) : prop.SetValue(owner, Integer.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture))
                Case Else : prop.SetValue(owner, Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture))
            End Select
        End Sub

    End Class

    ''' <summary>A 1-based list; a field left empty in the file is held as Nothing and does not exist, except in Subtests, where it is a subtest the question is not in.</summary>
    <ComVisible(True)>
    Public Class Items
        Private ReadOnly _Items As New List(Of Object)

        Public Sub New()
        End Sub

        Friend Sub New(ByVal values As IEnumerable(Of Object))
            _Items.AddRange(values)
        End Sub

        Friend Sub Add(ByVal value As Object)
            _Items.Add(value)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return _Items(index - 1)
            End Get
        End Property

        Public Function Exists(ByVal index As Integer) As Boolean
            Return index >= 1 AndAlso index <= _Items.Count AndAlso _Items(index - 1) IsNot Nothing
        End Function
    End Class

    <ComVisible(True)>
    Public Class GradeScale
        Public Property ScaleName As String = ""
        Public Property Grades As String = ""
        Public Property StartValues As String = ""

        ''' <summary>The grades, or with startValues their start values, tab-separated.</summary>
        Public Function AsString(Optional ByVal startValues As Boolean = False) As String
            Return If(startValues, Me.StartValues, Grades)
        End Function

        ''' <summary>Valid when there are grades, each named, with as many start values, each lower than the one before.</summary>
        Public Function Validate() As Boolean
            Dim grade As String() = Grades.Split(ControlChars.Tab), start As String() = StartValues.Split(ControlChars.Tab)
            If Grades = "" OrElse grade.Length <> start.Length OrElse grade.Any(Function(g) g.Trim() = "") Then Return False
            Dim previous As Double = Double.MaxValue, current As Double
            For Each value As String In start
                If Not Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, current) OrElse current >= previous Then Return False
                previous = current
            Next
            Return True
        End Function
    End Class

    <ComVisible(True)>
    Public Class ScaledScore
        Private ReadOnly _Text As String

        Public Sub New(ByVal text As String)
            _Text = text
        End Sub

        ''' <summary>Checks the form only (Name=Value fields, one naming the scale); the key that takes it checks its rules.</summary>
        Public Function IsValid(ByVal key As Object, ByVal forSubtest As Boolean) As Boolean
            Dim fields As String() = _Text.Split(ControlChars.Tab)
            Return fields.All(Function(f) f.IndexOf("="c) > 0) AndAlso fields.Any(Function(f) f.StartsWith("ScaledScoreName=", StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Function ToString() As String
            Return _Text
        End Function
    End Class

    <ComVisible(True)>
    Public Class Subtest
        Public Property SubtestName As String = ""
        Public Property Description As String = ""
        Public Property Benchmark As Double
        Public Property GradeScale As GradeScale
        Public Property ScaledScore As ScaledScore
    End Class

    <ComVisible(True)>
    Public Class Versions
        Public Property VType As Integer
        Public Property Question As Integer
        Public ReadOnly Property Answers As New Items
        Public ReadOnly Property Sequences As New Items
    End Class

    <ComVisible(True)>
    Public Class QuestionSubtest
        Public Sub New(ByVal weight As Double, Optional ByVal include As Boolean = True)
            Me.Weight = weight
            Me.Include = include
        End Sub

        Public ReadOnly Property Include As Boolean
        Public ReadOnly Property Weight As Double
    End Class

    <ComVisible(True)>
    Public Class Question
        Public Property QuestionName As String = ""
        Public Property QuestionText As String = ""
        Public Property Topic As String = ""
        Public Property Benchmark As Double
        Public Property BlankText As String = ""
        Public Property BlankValue As Double
        Public Property CorrectAnd As Boolean
        Public Property DataType As Integer
        Public Property Difficulty As String = ""
        Public Property ExtraCredit As Boolean
        Public Property IDField As Boolean
        Public Property IncludeGrade As Boolean
        Public Property IncludeTally As Boolean
        Public Property Keywords As String = ""
        Public Property Miscellaneous As String = ""
        Public Property MissingText As String = ""
        Public Property MissingValue As Double
        Public Property MultiplesPermitted As Integer
        Public Property MultipleText As String = ""
        Public Property MultipleValue As Double
        Public Property NAValue As Integer
        Public Property Notes As String = ""
        Public Property PartialCredit As Boolean
        Public Property CorrectPoints As Double
        Public Property IncorrectPoints As Double
        Public Property NoResponsePoints As Double
        Public Property SubjectivePoints As Double
        Public Property MinValue As Double
        Public Property Reference As String = ""
        Public Property SubjectiveField As Boolean
        Public ReadOnly Property AnswerValues As New Items
        Public ReadOnly Property AnswerCodes As New Items
        Public ReadOnly Property CorrectAnswers As New Items
        Public ReadOnly Property CorrectAnswerPoints As New Items
        Public ReadOnly Property Subtests As New Items
    End Class

End Namespace
