' Holds an answer key (questions, versions, objectives, grade scales, scaled scores, a report
' header and descriptive text) and guards its copy, load, save, validation and import operations
' behind an authentication flag. The constructor builds one Questions collection and passes that
' same instance to Versions and Objectives, so those two read this key's questions. Load and Save
' overloads hand the key to Utilities and raise AfterLoad or AfterSave only when Utilities reports
' success. ImportTextKey reads a text file and either maps each row to the next graded question or
' passes the whole text to ImportMultiVersionTextKey, which treats each row as one version.
' ImportGenericKey copies settings question by question from another key of type GenericGrade. The
' two text imports end by running IsValid on the updated key.
Option Explicit On 

Imports Zalbevio.Remark.AnswerKey.Questions

''' <summary>
''' Because the class is serializable, every object stored in its fields must also be serializable
''' for the whole Key to be serialized.
''' </summary>
<Serializable()> _
Public Class Key

    ' Information Events...

    Public Event AfterLoad()
    ''' <summary>
    ''' Raised by the Save overloads only after Utilities.SaveAnswerKey returns True; the file-path
    ''' overloads set FileName first.
    ''' </summary>
    Public Event AfterSave()

    ' Read Write Information Fields

    Public Enum RQSVersionType
        None = 0
        StandardKey = 1
        AdvancedKey = 2
    End Enum

    ''' <summary>
    ''' The Type setter copies the chosen value into Objectives.ReportType as well; a new Key and
    ''' Reset both start from Survey rather than None.
    ''' </summary>
    Public Enum RQSReportType
        None = 0 'Initialization yields an invalid key until set.
        Grade = 1
        Survey = 2
        GenericGrade = 3
        TRF = 4 'The Excel102 report flags each question's not-applicable answer on a TRF key.
        SextantNotGraded = 5 'The Excel11 report treats this key type alone as non-test data.
    End Enum

    ''' <summary>
    ''' ImportMultiVersionTextKey assigns these to Question.MaxSelectedAnswers: All when the text
    ''' carries multi-answer markers or the first version lists more than one correct answer for a
    ''' question, otherwise None.
    ''' </summary>
    Public Enum RQSMultiplesPermitted
        None = 0
        All = 1
    End Enum

    Public Enum RQSValue
        Undefined = -999
    End Enum


    ' Read Only Information Fields

    Protected Friend _AssemblyVersion As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString & Embedded.EmbeddedStringTable.ReadString(93) & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString
    ''' <summary>
    ''' The field is set directly here and in Reset, so those paths do not pass the value on to
    ''' Objectives the way the Type setter does.
    ''' </summary>
    Private _Type As Key.RQSReportType = RQSReportType.Survey
    ''' <summary>
    ''' False until the security Manager accepts a serial number and code; almost every operation
    ''' below tests this flag first and throws InvalidOperationException when it is False.
    ''' </summary>
    Private _IsAuthenticated As Boolean
    ''' <summary>
    ''' Holds the Manager's Status text from the last attempt that reached it; it stays Nothing when
    ''' blank input skips the Manager. The not-authenticated exception message includes it.
    ''' </summary>
    Private _AuthenticationStatus As String

    Public ReadOnly Property IsAuthenticated() As Boolean
        Get
            Return _IsAuthenticated
        End Get
    End Property
    Public ReadOnly Property AuthenticationStatus() As String
        Get
            Return _AuthenticationStatus
        End Get
    End Property

    Public Shadows Const SubjectivePointsVersionSync As String = "-1"

    ' Properties
    Private _Questions As Questions
    ''' <summary>
    ''' Versions and Objectives are built around the same Questions instance. Replacing any of the
    ''' three through its property setter changes only that field and does not relink the other two.
    ''' </summary>
    Private _Versions As Versions

    ''' <summary>
    ''' ImportGenericKey clears and refills the two grade scales in place but replaces both scaled
    ''' score fields with objects obtained from the source key.
    ''' </summary>
    Private _OverallGradeScale As GradeScale
    Private _Objectives As Objectives
    Private _ObjectivesGradeScale As GradeScale
    Private _OverallScaledScore As ScaledScore
    Private _ObjectivesScaledScore As ScaledScore

    ''' <summary>
    ''' Reset by the constructor and by Reset; ImportGenericKey clears it and adds every key and
    ''' value pair from the source key.
    ''' </summary>
    Private _ReportHeader As ReportHeader

    Private _TemplateName As String
    ''' <summary>
    ''' Written only by a successful file-path Load or Save; Reset leaves it as it is.
    ''' </summary>
    Private _FileName As String
    Private _Description As String
    Private _Notes As String
    Private _CustomReportHeaderEnabled As Boolean
    Private _PageCount As Integer

    ''' <summary>
    ''' Untyped slot for caller data that Reset sets to Nothing; because Key is serializable, any
    ''' object kept here must be serializable too.
    ''' </summary>
    Private _ApplicationState As Object

    ' <summary>
    ' Constructor
    ' </summary>
    ' <param name="SerialNumber">Software serial number.</param>
    ' <param name="AuthenticationCode">Software authentication code.</param>
    ' <remarks>The Serial Number and Authentication Code are required.</remarks>
    Public Sub New(ByVal SerialNumber As String, ByVal AuthenticationCode As String)

        MyBase.New()

        ' Questions must exist before Versions and Objectives because both take it as a
        ' constructor argument.
        _Questions = New Questions
        _Versions = New Versions(_Questions)
        _OverallGradeScale = New GradeScale
        _Objectives = New Objectives(_Questions)
        _ObjectivesGradeScale = New GradeScale
        _OverallScaledScore = New ScaledScore
        _ObjectivesScaledScore = New ScaledScore
        _ReportHeader = New ReportHeader

        ' The Boolean result is discarded here; the outcome is kept in IsAuthenticated and
        ' AuthenticationStatus. A Key built with blank or rejected credentials still constructs
        ' but refuses guarded operations until Authenticate succeeds.
        Try
            Me.Authenticate(SerialNumber, AuthenticationCode)
            'This will empty out the values in the element, but will set the elements to the
            'default element that it was initially set to Nothing for.
            Me.ReportHeader.Reset()
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ' <summary>
    ' Default Constructor.
    ' </summary>
    Public Sub New()
        ' Passes Nothing for both arguments, which Authenticate rejects without contacting the
        ' Manager, so callers must call Authenticate before Load, Save, Copy, IsValid or any
        ' import.
        Me.New(Nothing, Nothing)
    End Sub


    Public Property Questions() As Questions
        Get
            Return _Questions
        End Get
        Set(ByVal Value As Questions)
            _Questions = Value
        End Set
    End Property

    Public Property Versions() As Versions
        Get
            Return _Versions
        End Get
        Set(ByVal Value As Versions)
            _Versions = Value
        End Set
    End Property

    Public Property OverallGradeScale() As GradeScale
        Get
            Return _OverallGradeScale
        End Get
        Set(ByVal Value As GradeScale)
            _OverallGradeScale = Value
        End Set
    End Property

    Public Property Objectives() As Objectives
        Get
            Return _Objectives
        End Get
        Set(ByVal Value As Objectives)
            _Objectives = Value
        End Set
    End Property

    Public Property ObjectivesGradeScale() As GradeScale
        Get
            Return _ObjectivesGradeScale
        End Get
        Set(ByVal Value As GradeScale)
            _ObjectivesGradeScale = Value
        End Set
    End Property

    Public Property OverallScaledScore() As ScaledScore
        Get
            Return _OverallScaledScore
        End Get
        Set(ByVal Value As ScaledScore)
            _OverallScaledScore = Value
        End Set
    End Property

    Public Property ObjectivesScaledScore() As ScaledScore
        Get
            Return _ObjectivesScaledScore
        End Get
        Set(ByVal Value As ScaledScore)
            _ObjectivesScaledScore = Value
        End Set
    End Property
    Public Property ReportHeader() As ReportHeader
        Get
            Return _ReportHeader
        End Get
        Set(ByVal Value As ReportHeader)
            _ReportHeader = Value
        End Set
    End Property

    Public Property TemplateName() As String
        Get
            Return Me._TemplateName
        End Get
        Set(ByVal Value As String)
            Me._TemplateName = Value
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

    ''' <summary>
    ''' The setter updates the Objectives instance held at the time of the call; after Objectives is
    ''' replaced, set Type again if the new collection needs the report type.
    ''' </summary>
    Public Property Type() As Key.RQSReportType
        Get
            Return _Type
        End Get
        Set(ByVal Value As Key.RQSReportType)
            _Type = Value
            _Objectives.ReportType = Value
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

    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal Value As String)
            _Notes = Value
        End Set
    End Property

    Public Property CustomReportHeaderEnabled() As Boolean
        Get
            Return _CustomReportHeaderEnabled
        End Get
        Set(ByVal Value As Boolean)
            _CustomReportHeaderEnabled = Value
        End Set
    End Property

    Public Property PageCount() As Integer
        Get
            Return _PageCount
        End Get
        Set(ByVal Value As Integer)
            _PageCount = Value
        End Set
    End Property

    Public Property ApplicationState() As Object
        Get
            Return _ApplicationState
        End Get
        Set(ByVal Value As Object)
            _ApplicationState = Value
        End Set
    End Property

    ReadOnly Property AssemblyVersion() As String
        Get
            Return _AssemblyVersion
        End Get
    End Property
    ''' <summary>
    ''' Returns whether the security Manager accepted the serial number and code, and records the
    ''' result and the Manager's status for the guard checks elsewhere in the class.
    ''' </summary>
    Public Function Authenticate(ByVal SerialNumber As String, ByVal AuthenticationCode As String) As Boolean

        Dim ismgr As Zalbevio.Security.Manager
        Dim bAuthenticated As Boolean

        Try
            ' When either argument is Nothing, empty or whitespace the method returns False and
            ' leaves the stored flag and status unchanged, so an earlier successful result stays
            ' in force.
            If String.IsNullOrWhiteSpace(SerialNumber) OrElse _
                String.IsNullOrWhiteSpace(AuthenticationCode) Then
                'Failed Authentication
            Else
                ismgr = New Zalbevio.Security.Manager()    'No Authentication code or Serial number needed

                ' Embedded string 173 is removed from every position in the code before the
                ' Manager sees it, so the code is accepted with or without that text; embedded
                ' string 156 is passed as the first argument.
                bAuthenticated = ismgr.Authenticate(Embedded.EmbeddedStringTable.ReadString(156), SerialNumber, AuthenticationCode.Replace(Embedded.EmbeddedStringTable.ReadString(173), [String].Empty))
                ' Both fields are overwritten on every attempt that reaches the Manager, so a
                ' rejected retry revokes an earlier success.
                _IsAuthenticated = bAuthenticated
                _AuthenticationStatus = ismgr.Status

            End If
            Return bAuthenticated
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Empties every content collection in place, which keeps the links between Questions, Versions
    ''' and Objectives, and restores default values; FileName, the authentication state and
    ''' AssemblyVersion are left as they are.
    ''' </summary>
    Public Sub Reset()
        Try
            Me.Questions.Clear()
            Me.Objectives.Clear()
            Me.Versions.Clear()
            Me.OverallGradeScale.Clear()
            Me.ObjectivesGradeScale.Clear()
            Me.OverallScaledScore.Reset()
            Me.ObjectivesScaledScore.Reset()
            Me.ReportHeader.Reset()

            Me._TemplateName = String.Empty
            Me._Description = String.Empty
            Me._Notes = String.Empty
            ' Assigned directly, so Objectives.ReportType keeps whatever value it had before
            ' Reset.
            Me._Type = RQSReportType.Survey
            Me._CustomReportHeaderEnabled = False
            Me._PageCount = 0
            Me._ApplicationState = Nothing

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Requires authentication and returns the Key produced by Utilities.Copy from this instance.
    ''' </summary>
    Public Function Copy() As Key

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If

            Return Utilities.Copy(Of Key)(Me)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Passing the literal Nothing to the ByRef Exception parameter means any error detail from
    ''' Utilities is lost, and the caller gets only the Boolean result.
    ''' </summary>
    Public Function Load(ByVal FileName As String) As Boolean

        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Load(FileName:=FileName, Exception:=Nothing)
    End Function

    Public Function Load(ByVal Stream As IO.Stream) As Boolean
        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Load(Stream:=Stream, Exception:=Nothing)
    End Function

    Public Function Load(ByVal ByteArray() As Byte) As Boolean
        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Load(ByteArray:=ByteArray, Exception:=Nothing)
    End Function

    ''' <summary>
    ''' FileName is stored and AfterLoad raised only when Utilities.LoadAnswerKey returns True; on
    ''' False, Exception holds whatever LoadAnswerKey wrote and nothing else is changed here.
    ''' </summary>
    Public Function Load(ByVal FileName As String, ByRef Exception As System.Exception) As Boolean

        Dim bSuccessful As Boolean

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If
            If Utilities.LoadAnswerKey(FileName, Me, Exception) Then
                bSuccessful = True
                _FileName = FileName 'FileName can be set immediately after a successful load.
                RaiseEvent AfterLoad()
            End If
            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same flow as the file overload, but FileName is left unchanged because a stream carries no
    ''' path.
    ''' </summary>
    Public Function Load(ByVal Stream As IO.Stream, ByRef Exception As System.Exception) As Boolean

        Dim bSuccessful As Boolean

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If
            If Utilities.LoadAnswerKey(Stream, Me, Exception) Then
                bSuccessful = True
                RaiseEvent AfterLoad()
            End If
            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function Load(ByVal ByteArray() As Byte, ByRef Exception As System.Exception) As Boolean

        Dim bSuccessful As Boolean

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If
            If Utilities.LoadAnswerKey(ByteArray, Me, Exception) Then
                bSuccessful = True
                RaiseEvent AfterLoad()
            End If
            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Unlike the other overloads, this one returns False instead of throwing when the key is not
    ''' authenticated, and Exception is then left as the caller passed it.
    ''' </summary>
    Public Function Save(ByVal FileName As String, ByVal IsEncrypted As Boolean, ByRef Exception As System.Exception, ByVal IsQuiet As Boolean) As Boolean

        Dim bSuccessful As Boolean

        Try
            If _IsAuthenticated Then
                If Utilities.SaveAnswerKey(FileName, Me, IsEncrypted, Exception, IsQuiet) Then
                    _FileName = FileName
                    bSuccessful = True
                    RaiseEvent AfterSave()
                End If
            End If
            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Delegates to the overload that takes IsEncrypted, so the authentication check happens here
    ''' and the same flag is read again there.
    ''' </summary>
    Public Function Save(ByVal FileName As String, ByVal IsEncrypted As Boolean, ByVal IsQuiet As Boolean) As Boolean

        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Save(FileName:=FileName, IsEncrypted:=IsEncrypted, Exception:=Nothing, IsQuiet:=IsQuiet)
    End Function

    ''' <summary>
    ''' Stream is ByRef and is passed on by reference to the overload below, so a replacement made
    ''' there reaches the caller's variable.
    ''' </summary>
    Public Function Save(ByRef Stream As IO.Stream, ByVal IsQuiet As Boolean) As Boolean

        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Save(Stream:=Stream, Exception:=Nothing, IsQuiet:=IsQuiet)
    End Function

    ''' <summary>
    ''' The caller's array variable is passed by reference to the overload below, so it receives
    ''' whatever array that overload ends up holding.
    ''' </summary>
    Public Function Save(ByRef ByteArray() As Byte, ByVal IsQuiet As Boolean) As Boolean

        If Not _IsAuthenticated Then
            Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
        End If
        Return Me.Save(ByteArray:=ByteArray, Exception:=Nothing, IsQuiet:=IsQuiet)
    End Function

    ''' <summary>
    ''' Always passes True for IsEncrypted to Utilities.SaveAnswerKey; use the overload that takes
    ''' IsEncrypted to choose otherwise.
    ''' </summary>
    Public Function Save(ByVal FileName As String, ByRef Exception As System.Exception, ByVal IsQuiet As Boolean) As Boolean

        Dim bSuccessful As Boolean
        Try
            If Utilities.SaveAnswerKey(FileName, Me, True, Exception, IsQuiet) Then
                bSuccessful = True
                _FileName = FileName
                RaiseEvent AfterSave()
            End If

            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Raises AfterSave on success but does not touch FileName, since a stream has no path.
    ''' </summary>
    Public Function Save(ByRef Stream As IO.Stream, ByRef Exception As System.Exception, ByVal IsQuiet As Boolean) As Boolean
        Dim bSuccessful As Boolean

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If
            If Utilities.SaveAnswerKey(Stream, Me, Exception, IsQuiet) Then
                bSuccessful = True
                RaiseEvent AfterSave()
            End If

            Return bSuccessful

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Save(ByRef ByteArray() As Byte, ByRef Exception As System.Exception, ByVal IsQuiet As Boolean) As Boolean
        Dim bSuccessful As Boolean

        Try
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If
            If Utilities.SaveAnswerKey(ByteArray, Me, Exception, IsQuiet) Then
                bSuccessful = True
                RaiseEvent AfterSave()
            End If

            Return bSuccessful
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears oException first, so a value passed in never survives, and returns True only when no
    ''' check recorded a problem. Question-level checks run first, then objective-level checks.
    ''' </summary>
    Public Function IsValid(ByRef oException As System.Exception) As Boolean

        Dim nMultiples As Integer
        Dim i As Integer

        Try
            oException = Nothing
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If

            ' Or evaluates both FindFirst calls; when neither kind of graded question is found,
            ' both results are negative and the key fails with the no-graded-questions message.
            If (_Questions.FindFirst(QuestionType.GradedObjective) >= 0 Or _Questions.FindFirst(QuestionType.GradedSubjective) >= 0) Then 'Questions that are actually graded.
                'Integrity checks for graded items
                For Each Question As Question In _Questions
                    If Question.IsGradedObjective Then
                        If Not Question.IsRespondentTracker Then
                            ' A graded objective question needs at least one correct answer in
                            ' every version slot from 0 to Versions.Count - 1; with no versions
                            ' this loop does not run and nothing is required.
                            For nMultiples = 0 To (_Versions.Count - 1)
                                If Question.CorrectAnswers.Count(nMultiples) <= 0 Then
                                    oException = New Exception(My.Resources.ExceptionKeyCorrectAnswers)
                                    oException.Source = i.ToString
                                    ' This Exit For leaves only the version loop; the loop over
                                    ' questions continues with the next question.
                                    Exit For
                                End If
                            Next
                        Else
                            ' A respondent tracker may not be graded; Exit For here ends the loop
                            ' over questions.
                            oException = New Exception(My.Resources.ExceptionKeyGradedTracker)
                            oException.Source = i.ToString
                            Exit For
                        End If
                    ElseIf Question.IsGradedSubjective Then
                        ' Subjective questions have no correct-answer requirement; only the
                        ' tracker rule applies to them.
                        If Question.IsRespondentTracker Then
                            oException = New Exception(My.Resources.ExceptionKeyGradedTracker)
                            oException.Source = i.ToString
                            Exit For
                        End If
                    End If

                    i += 1
                Next

            Else
                oException = New Exception(My.Resources.ExceptionKeyNoGradedQuestions)
            End If

            ' These objective checks run whatever the question stage found, and a problem found
            ' here replaces the earlier one in oException. The overall objective must cover every
            ' question in the key: covering 18 of 20 fails.
            If _Objectives.GetOverallObjective().Questions(_Questions).Count < _Questions.Count Then
                oException = New Exception(My.Resources.ExceptionOverallMissingQuestions)
            Else
                ' Every objective, the overall one included, must cover at least one question;
                ' every other objective must also have at least one question that is not extra
                ' credit.
                For Each Objective As Objective In _Objectives
                    If Objective.Questions(_Questions).Count = 0 Then
                        oException = New Exception(String.Format(My.Resources.ExceptionObjectiveNoQuestions, Objective.Name))
                        Exit For
                    ElseIf Not Objective.IsOverall Then
                        ' Compares the count of extra-credit questions with the objective's total;
                        ' for example an objective whose 3 questions are all extra credit fails
                        ' with its name in the message.
                        If Objective.Questions(_Questions).FindAll(Function(_Question As Question) _Question.IsExtraCredit).Count = Objective.Questions(_Questions).Count Then
                            oException = New Exception(String.Format(My.Resources.ExceptionObjectiveAllExtraCredit, Objective.Name))
                            Exit For
                        End If
                    End If
                Next

            End If
            Return oException Is Nothing

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Parses text in which each row, split on embedded string 176, is one version: the first
    ''' tab-separated column names the version and the remaining columns give, in order, the answer
    ''' for each graded question. Rows are numbered by nCounter from 0.
    ''' </summary>
    Private Function ImportMultiVersionTextKey(ByVal sKeyData As String, ByRef Exception As Exception) As Boolean

        Dim nColumn As Integer
        Dim nCounter As Integer
        Dim nLastColumn As Integer
        Dim nQuestionID As Integer
        Dim bMultiVersion As Boolean
        Dim bImportProcessingFailure As Boolean
        Dim OverallBenchmark As Double

        Dim Answer As Answer = Nothing

        Dim GradedQuestions As List(Of Question)

        Dim Question As Question

        Dim Objective As Objective

        Dim NewQuestion As Question
        Dim NewVersion As Version

        Dim VersionCols As List(Of String)

        Dim VersionCorrectAnswers As String

        Dim saCorrectAnswers As String()

        Dim sCorrectAnswerBuff As String

        Dim sRows() As String

        Dim sRowBuff As String
        Dim sColBuff As String

        Dim iCorrectAnswer As Integer

        Try
            Exception = Nothing
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If

            ' The import needs a source question that belongs to this key; otherwise nothing is
            ' parsed and the result is False with an invalid-version-ID FormatException.
            If _Versions.SourceQuestion IsNot Nothing Then
                If _Questions.Contains(_Versions.SourceQuestion) Then
                    GradedQuestions = New List(Of Question)
                    ' nLastColumn starts as the number of graded objective and subjective
                    ' questions, which is the most answer columns a row may carry.
                    nLastColumn = _Questions.Count(QuestionType.GradedObjective Or QuestionType.GradedSubjective)
                    Answer = Nothing
                    ' The source question is held aside across Versions.Clear and reassigned right
                    ' after, so it survives the clear whatever Clear does to it.
                    NewQuestion = _Versions.SourceQuestion
                    ' Trailing row separators are removed one at a time, and embedded string 181
                    ' is then removed from every position in the text.
                    While sKeyData.EndsWith(Embedded.EmbeddedStringTable.ReadString(176))
                        sKeyData = sKeyData.Substring(0, sKeyData.Length - Embedded.EmbeddedStringTable.ReadString(176).Length)
                    End While
                    sKeyData = sKeyData.Replace(Embedded.EmbeddedStringTable.ReadString(181), [String].Empty)

                    _Versions.Clear()

                    _Versions.SourceQuestion = NewQuestion

                    ' If embedded string 184 or 187 appears anywhere in the text, every question
                    ' is set to allow all multiple selections.
                    bMultiVersion = sKeyData.Contains(Embedded.EmbeddedStringTable.ReadString(184)) OrElse sKeyData.Contains(Embedded.EmbeddedStringTable.ReadString(187))

                    ' Only the overall objective's benchmark is carried across Objectives.Clear;
                    ' every other objective setting is discarded.
                    Objective = _Objectives.GetOverallObjective

                    If Objective IsNot Nothing Then
                        OverallBenchmark = Objective.Benchmark
                    End If

                    _Objectives.Clear() 'Keep the benchmark for the overall objective
                    ' The overall objective is looked up again after Clear instead of reusing the
                    ' earlier reference.
                    Objective = _Objectives.GetOverallObjective

                    If Objective IsNot Nothing Then
                        Objective.Benchmark = OverallBenchmark
                    End If

                    ' Every question, graded or not, loses its correct answers and text and is set
                    ' not to accept any answer.
                    For Each Question In _Questions
                        With Question
                            .CorrectAnswers.Clear()
                            .IsAnyCorrectAnswerAccepted = False
                            If bMultiVersion Then
                                .MaxSelectedAnswers = RQSMultiplesPermitted.All
                            Else
                                .MaxSelectedAnswers = RQSMultiplesPermitted.None
                            End If
                            .Text = [String].Empty
                        End With
                    Next

                    ' RemoveEmptyEntries skips blank rows, so two separators in a row do not
                    ' create an empty version.
                    sRows = sKeyData.Split(New String() {Embedded.EmbeddedStringTable.ReadString(176)}, StringSplitOptions.RemoveEmptyEntries)
                    For Each sRowBuff In sRows
                        VersionCols = sRowBuff.Split(vbTab).ToList
                        ' nColumn is the graded question count minus the answer columns in this
                        ' row; 25 graded questions and a row with 20 answers after the version
                        ' column gives 5, and a negative value means the row has too many answers.
                        nColumn = nLastColumn - (VersionCols.Count - 1)
                        If nColumn >= 0 Then
                            If nColumn > 0 Then
                                ' Only the first row may carry fewer answers than there are graded
                                ' questions: the surplus graded questions are ungraded from the
                                ' end of the list backwards and nLastColumn shrinks to match, so
                                ' each later row must then have exactly that many answer columns.
                                If nCounter = 0 Then
                                    For Each Question In _Questions.ToArray().Reverse()
                                        If Question.IsGradedObjective OrElse Question.IsGradedSubjective Then
                                            Question.IsGradedObjective = False
                                            Question.IsGradedSubjective = False
                                            nColumn -= 1
                                            nLastColumn -= 1
                                            If nColumn <= 0 Then
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Else
                                    Exception = New FormatException(My.Resources.ExceptionImportKeyDisparateGradedQuestions)
                                    bImportProcessingFailure = True
                                    Exit For
                                End If
                            End If
                            'Recall that Version 1 == template (therefore master) key, already contains upgraded text.
                            'Thus, make sure that previous behavior is maintained
                            If Not _Versions.Exists(VersionCols(0)) Then
                                ' When the version name matches an answer choice of the source
                                ' question the version is built from that Answer, otherwise from
                                ' the raw text; a name already in Versions stops the import with
                                ' an invalid-version-ID error.
                                Answer = _Versions.SourceQuestion.Answers.FindByChoice(VersionCols(0))

                                If Answer IsNot Nothing Then
                                    NewVersion = New Version(Answer)
                                Else
                                    NewVersion = New Version(VersionCols(0))
                                End If
                                ' Starting at -1 makes FindNext return the first graded question,
                                ' and removing the version column lines the remaining columns up
                                ' one to one with the graded questions.
                                nQuestionID = -1
                                VersionCols.RemoveAt(0)
                                For Each VersionCorrectAnswers In VersionCols
                                    ' If graded questions run out before the columns do, the Else
                                    ' branch leaves the loop and the extra columns are ignored.
                                    nQuestionID = _Questions.FindNext(nQuestionID, QuestionType.GradedObjective Or QuestionType.GradedSubjective)
                                    If nQuestionID >= 0 Then
                                        Question = _Questions(nQuestionID)
                                        ' Splits on embedded string 190 into at most two parts;
                                        ' this method uses only the first part, the answer.
                                        saCorrectAnswers = VersionCorrectAnswers.Split(New String() {Embedded.EmbeddedStringTable.ReadString(190)}, 2, StringSplitOptions.None)
                                        If saCorrectAnswers.Length > 0 Then
                                            ' On rows after the first, an answer for a question
                                            ' listed in GradedQuestions stops the import with the
                                            ' disparate-graded-questions error and the question's
                                            ' text as Source.
                                            If nCounter > 0 Then
                                                If GradedQuestions.Contains(Question) Then
                                                    Exception = New Exception(My.Resources.ExceptionImportKeyDisparateGradedQuestions)
                                                    Exception.Source = Question.Text
                                                    bImportProcessingFailure = True
                                                    Exit For
                                                End If
                                            End If
                                        Else
                                            If nCounter = 0 Then
                                                GradedQuestions.Add(Question)
                                                Continue For
                                            ElseIf Not GradedQuestions.Contains(Question) Then
                                                Exception = New Exception(My.Resources.ExceptionImportKeyDisparateGradedQuestions)
                                                Exception.Source = Question.Text
                                                bImportProcessingFailure = True
                                                Exit For
                                            End If
                                            Continue For
                                        End If

                                        ' For subjective questions this first part is used
                                        ' unchanged as the points value below.
                                        sCorrectAnswerBuff = saCorrectAnswers(0)
                                        If Question.IsGradedObjective Then
                                            If Question.Answers.Count > 0 Then
                                                'trapping for the clause that may not be trimmed off.
                                                If sCorrectAnswerBuff.StartsWith(Embedded.EmbeddedStringTable.ReadString(1)) Then
                                                    ' When the answer starts with embedded string 1 and
                                                    ' ends with embedded string 4, one character is cut
                                                    ' from each end, so a 5-character value keeps its
                                                    ' middle 3.
                                                    If sCorrectAnswerBuff.EndsWith(Embedded.EmbeddedStringTable.ReadString(4)) Then
                                                        sCorrectAnswerBuff = sCorrectAnswerBuff.Substring(1, sCorrectAnswerBuff.Length - 2)
                                                    End If
                                                End If
                                                ' Embedded string 187 becomes 184 before the comma
                                                ' split. The sort compares strings, so "10" comes
                                                ' before "2"; this changes only the order in which
                                                ' answers are added.
                                                sCorrectAnswerBuff = sCorrectAnswerBuff.Replace(Embedded.EmbeddedStringTable.ReadString(187), Embedded.EmbeddedStringTable.ReadString(184))
                                                saCorrectAnswers = sCorrectAnswerBuff.Split(",")
                                                Array.Sort(saCorrectAnswers)
                                                sCorrectAnswerBuff = [String].Empty
                                                Try
                                                    For Each sColBuff In saCorrectAnswers
                                                        ' Assigning the string to an Integer uses VB
                                                        ' conversion: " 3" gives 3, "2.6" rounds to 3, and a
                                                        ' non-numeric item such as "B" throws, which the
                                                        ' Catch below turns into a FormatException with that
                                                        ' message.
                                                        iCorrectAnswer = sColBuff
                                                        ' Choices are 1-based, so 1 maps to Answers(0); 0 or
                                                        ' any number above Answers.Count fails the import.
                                                        ' Each correct answer is stored under version index
                                                        ' nCounter.
                                                        If iCorrectAnswer >= 1 AndAlso iCorrectAnswer <= Question.Answers.Count Then
                                                            Question.CorrectAnswers.Add(Question.Answers(iCorrectAnswer - 1).Choice, iCorrectAnswer, nCounter)
                                                        Else
                                                            Exception = New FormatException(My.Resources.ExceptionImportKeyInvalidAnswerChoice)
                                                            bImportProcessingFailure = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bImportProcessingFailure Then
                                                        Exit For
                                                    ElseIf nCounter = 0 Then
                                                        ' Only the first version can widen
                                                        ' MaxSelectedAnswers; later versions with several
                                                        ' correct answers leave it as it is.
                                                        If Question.CorrectAnswers.Count(nCounter) > 1 AndAlso Not Question.IsAnyCorrectAnswerAccepted Then
                                                            Question.MaxSelectedAnswers = RQSMultiplesPermitted.All 'All acceptable correct answer combinations are valid
                                                        End If
                                                    End If
                                                    ' Continue For skips the points step, so an
                                                    ' objective question that has answer choices gets no
                                                    ' Points entry for this version.
                                                    Continue For
                                                Catch ex As Exception
                                                    Exception = New FormatException(ex.Message)
                                                    bImportProcessingFailure = True
                                                    Exit For
                                                End Try
                                            End If
                                        End If
                                        ' Val reads the leading number and gives 0 when there is
                                        ' none, so "7.5abc" stores 7.5 points for this version's
                                        ' ID.
                                        If Question.IsGradedSubjective Then
                                            Question.Points(NewVersion.ID) = Val(sCorrectAnswerBuff)
                                        End If
                                    Else
                                        Exit For
                                    End If
                                Next
                                If bImportProcessingFailure Then
                                    Exit For
                                Else
                                    ' The third argument is True only for the first row added.
                                    _Versions.Add(NewVersion, False, nCounter = 0)
                                End If

                                'Bump the counter
                                nCounter += 1
                            Else
                                ' Reached when a version name repeats one already added.
                                Exception = New FormatException(My.Resources.ExceptionInvalidVersionID)
                                bImportProcessingFailure = True
                                Exit For
                            End If
                        Else
                            ' Reached when a row has more answer columns than there are graded
                            ' questions.
                            Exception = New FormatException(My.Resources.ExceptionImportKeyTooManyQuestions)
                            bImportProcessingFailure = True
                            Exit For
                        End If
                    Next

                    ' Questions collected in GradedQuestions are ungraded at the end whether or
                    ' not the import failed.
                    For Each Question In GradedQuestions
                        Question.IsGradedObjective = False
                        Question.IsGradedSubjective = False
                    Next

                Else
                    ImportMultiVersionTextKey = False
                    Exception = New FormatException(My.Resources.ExceptionInvalidVersionID)
                End If
                ' Validation runs only when parsing recorded no error; AndAlso skips
                ' Versions.IsValid when IsValid fails, and either call can set Exception.
                If Exception Is Nothing Then
                    If IsValid(Exception) AndAlso _Versions.IsValid(_Objectives, Exception) Then
                        ImportMultiVersionTextKey = True
                    Else
                        ImportMultiVersionTextKey = False
                    End If
                Else
                    ImportMultiVersionTextKey = False
                End If
            Else
                ' Reached when Versions has no source question at all.
                ImportMultiVersionTextKey = False
                Exception = New FormatException(My.Resources.ExceptionInvalidVersionID)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns False with Exception left as Nothing when the file does not exist. Otherwise the
    ''' file's text decides which format is parsed, and single-version results are stored under
    ''' version index 0.
    ''' </summary>
    Public Function ImportTextKey(ByVal FileName As String, ByRef Exception As Exception) As Boolean

        Dim sData As String
        Dim iColBuff As Integer
        Dim iStringBuff As Integer
        Dim iCorrectAnswer As Integer
        Dim dblOverallBenchmark As Double

        Dim bImportProcessingFailure As Boolean

        Dim sRowBuff As String
        Dim sRows As String()

        Dim oQuestion As Question
        Dim sColBuff As String
        Dim sResults As String()

        Dim iQuestionID As Integer
        Dim oObjective As Objective

        Try
            Exception = Nothing
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If

            If System.IO.File.Exists(FileName) Then

                ImportTextKey = False
                sRows = Nothing

                ' StreamReader detects the encoding from a byte order mark and otherwise reads
                ' UTF-8.
                Using oFile As New IO.StreamReader(FileName)
                    sData = oFile.ReadToEnd()
                End Using

                iStringBuff = sData.Length

                ' Select Case True takes the first case whose condition holds, so the order of the
                ' cases sets which format wins when the text matches several.
                Select Case True
                    ' Text containing both embedded string 193 and an occurrence of embedded
                    ' string 176 that starts before the last character is treated as
                    ' multi-version.
                    Case sData.Contains(Embedded.EmbeddedStringTable.ReadString(193)) AndAlso sData.Contains(Embedded.EmbeddedStringTable.ReadString(176)) AndAlso sData.IndexOf(Embedded.EmbeddedStringTable.ReadString(176)) < (iStringBuff - 1)
                        ImportTextKey = ImportMultiVersionTextKey(sKeyData:=sData, Exception:=Exception)
                        ' The flag is set only to skip the single-version parsing below; the
                        ' result is whatever ImportMultiVersionTextKey returned.
                        bImportProcessingFailure = True
                    ' Embedded string 193 without a usable row separator means one line of
                    ' tab-separated fields, one per graded question; trailing tabs are trimmed so
                    ' there is no empty last field.
                    Case sData.Contains(Embedded.EmbeddedStringTable.ReadString(193))
                        sData = sData.TrimEnd(vbTab)
                        sRows = sData.Split(vbTab)
                    ' Otherwise embedded string 196 selects carriage returns as the separator, and
                    ' embedded string 199 selects line feeds in the next case.
                    Case sData.Contains(Embedded.EmbeddedStringTable.ReadString(196)) AndAlso sData.IndexOf(ControlChars.Cr) < iStringBuff
                        sData = sData.TrimEnd(vbCr)
                        sRows = sData.Split(vbCr)
                    Case sData.Contains(Embedded.EmbeddedStringTable.ReadString(199)) AndAlso sData.IndexOf(ControlChars.Lf) < iStringBuff
                        sData = sData.TrimEnd(vbLf)
                        sRows = sData.Split(vbLf)
                    ' Empty entries are kept here, so a blank row still uses up a graded question.
                    Case sData.Contains(Embedded.EmbeddedStringTable.ReadString(176)) AndAlso sData.IndexOf(Embedded.EmbeddedStringTable.ReadString(176)) < (iStringBuff - 1)
                        While sData.EndsWith(Embedded.EmbeddedStringTable.ReadString(176))     'make sure that old data files are completely up converted
                            sData = sData.Substring(0, sData.Length - Embedded.EmbeddedStringTable.ReadString(176).Length)
                        End While
                        sRows = sData.Split(New String() {Embedded.EmbeddedStringTable.ReadString(176)}, StringSplitOptions.None)
                    ' No format matched: the FormatException has no message and the result stays
                    ' False.
                    Case Else
                        Exception = New FormatException()
                        bImportProcessingFailure = True
                End Select

                If Not bImportProcessingFailure AndAlso sRows.Count > 0 Then
                    ' iColBuff is the graded question count minus the row count; 30 graded
                    ' questions and 28 rows gives 2, so the last 2 graded questions are ungraded,
                    ' while more rows than graded questions is rejected.
                    iColBuff = _Questions.Count(QuestionType.GradedObjective Or QuestionType.GradedSubjective) - sRows.Count
                    If iColBuff >= 0 Then
                        If iColBuff > 0 Then
                            For Each oQuestion In _Questions.ToArray.Reverse
                                If oQuestion.IsGradedObjective OrElse oQuestion.IsGradedSubjective Then
                                    oQuestion.IsGradedObjective = False
                                    oQuestion.IsGradedSubjective = False
                                    iColBuff -= 1
                                    If iColBuff <= 0 Then
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        oObjective = _Objectives.GetOverallObjective
                        iQuestionID = -1

                        If oObjective IsNot Nothing Then
                            dblOverallBenchmark = oObjective.Benchmark
                        End If

                        ' Unlike the multi-version import, every question starts out accepting any
                        ' correct answer; each objective row then sets this again for its own
                        ' question.
                        For Each oQuestion In _Questions
                            oQuestion.CorrectAnswers.Clear()
                            oQuestion.IsAnyCorrectAnswerAccepted = True
                        Next
                        ' Only the overall objective's benchmark is carried across Clear.
                        Me.Objectives.Clear() 'Keep the benchmark for the overall objective
                        oObjective = _Objectives.GetOverallObjective

                        If oObjective IsNot Nothing Then
                            oObjective.Benchmark = dblOverallBenchmark
                        End If

                        ' Versions is emptied entirely; correct answers below are stored under
                        ' version index 0.
                        _Versions.Clear()
                        For Each sRowBuff In sRows
                            ' iQuestionID carries over between rows, so row n fills the nth
                            ' remaining graded question.
                            iQuestionID = _Questions.FindNext(iQuestionID, QuestionType.GradedObjective Or QuestionType.GradedSubjective)
                            If iQuestionID >= 0 Then
                                oQuestion = _Questions(iQuestionID)
                                ' Any text after the first embedded string 190 becomes the
                                ' question's Text; without it, Text is emptied.
                                sResults = sRowBuff.Split(New String() {Embedded.EmbeddedStringTable.ReadString(190)}, 2, StringSplitOptions.None)
                                If sResults.Count > 0 Then
                                    sColBuff = sResults(0)
                                    If sResults.Count > 1 Then
                                        oQuestion.Text = sResults(1)
                                    Else
                                        oQuestion.Text = [String].Empty
                                    End If
                                    If oQuestion.IsGradedObjective Then
                                        If oQuestion.Answers.Count > 0 Then
                                            'trapping for the clause that may not be trimmed off.
                                            If sColBuff.StartsWith(Embedded.EmbeddedStringTable.ReadString(1)) Then
                                                If sColBuff.EndsWith(Embedded.EmbeddedStringTable.ReadString(4)) Then
                                                    sColBuff = sColBuff.Substring(1, sColBuff.Length - 2)
                                                End If
                                            End If

                                            ' The question accepts any listed answer unless its
                                            ' field contains embedded string 187, which is then
                                            ' changed to 184 before splitting.
                                            oQuestion.IsAnyCorrectAnswerAccepted = Not sColBuff.Contains(Embedded.EmbeddedStringTable.ReadString(187))
                                            sColBuff = sColBuff.Replace(Embedded.EmbeddedStringTable.ReadString(187), Embedded.EmbeddedStringTable.ReadString(184))
                                            ' Extra credit is only ever switched on here: a
                                            ' question already marked stays marked, and an
                                            ' unmarked one becomes extra credit when its field
                                            ' contains embedded string 181, which is then removed.
                                            If Not oQuestion.IsExtraCredit Then
                                                oQuestion.IsExtraCredit = sColBuff.Contains(Embedded.EmbeddedStringTable.ReadString(181))
                                            End If

                                            sColBuff = sColBuff.Replace(Embedded.EmbeddedStringTable.ReadString(181), [String].Empty)

                                            sResults = sColBuff.Split(",")
                                            Array.Sort(sResults)
                                            sColBuff = [String].Empty
                                            Try
                                                For Each sStringBuff In sResults
                                                    ' Same VB string-to-Integer conversion as the
                                                    ' multi-version import: a non-numeric item throws
                                                    ' and is caught below, and 1 maps to Answers(0).
                                                    iCorrectAnswer = sStringBuff
                                                    If iCorrectAnswer >= 1 AndAlso iCorrectAnswer <= oQuestion.Answers.Count Then
                                                        oQuestion.CorrectAnswers.Add(oQuestion.Answers(iCorrectAnswer - 1).Choice, iCorrectAnswer, 0)
                                                    Else
                                                        Exception = New FormatException(My.Resources.ExceptionImportKeyInvalidAnswerChoice)
                                                        bImportProcessingFailure = True
                                                        Exit For
                                                    End If
                                                Next
                                                ' Leaves the loop over rows after an out-of-range
                                                ' choice ended the inner loop.
                                                If bImportProcessingFailure Then
                                                    Exit For
                                                End If
                                            Catch ex As Exception
                                                ' Turns a failed conversion into a FormatException
                                                ' with the conversion's message and stops the loop
                                                ' over rows.
                                                Exception = New FormatException(ex.Message)
                                                bImportProcessingFailure = True
                                                Exit For
                                            End Try
                                        End If
                                    End If
                                Else
                                    oQuestion.IsGradedObjective = False
                                    oQuestion.IsGradedSubjective = False
                                End If
                            Else
                                Exit For
                            End If
                        Next
                        ImportTextKey = IsValid(Exception)
                    Else
                        Exception = New FormatException(My.Resources.ExceptionImportKeyTooManyQuestions)
                    End If
                End If

            End If 'File.Exists

            Return ImportTextKey

        Catch ex As Exception

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Copies grade scales, scaled scores, objectives, report header and per-question settings from
    ''' a GenericGrade key, pairing graded objective questions by position. When GenericKey is
    ''' Nothing or of another type nothing is changed and the result is True, because Exception
    ''' stays Nothing.
    ''' </summary>
    Public Function ImportGenericKey(ByVal GenericKey As Key, ByRef Exception As Exception) As Boolean

        Try
            Exception = Nothing
            If Not _IsAuthenticated Then
                Throw New InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, _AuthenticationStatus))
            End If

            If GenericKey IsNot Nothing AndAlso GenericKey.Type = RQSReportType.GenericGrade Then

                'Shrink the Questions collection to eliminate diff reduction
                Dim nColumn As Integer = _Questions.Count(QuestionType.GradedObjective) - GenericKey.Questions.Count(QuestionType.GradedObjective)

                ' nColumn is this key's graded objective count minus the generic key's; 40 and 35
                ' gives 5, so the last 5 graded objective questions here are ungraded, while fewer
                ' here than there is rejected.
                If nColumn >= 0 Then
                    If nColumn > 0 Then
                        For Each Question As Question In _Questions.ToArray.Reverse
                            If Question.IsGradedObjective Then
                                Question.IsGradedObjective = False
                                Question.IsGradedSubjective = False
                                nColumn -= 1
                                If nColumn <= 0 Then
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'Copy over the bits..
                    _OverallGradeScale.Clear()
                    _ObjectivesGradeScale.Clear()

                    ' Each grade scale is rebuilt by exporting the source's grades and minimum
                    ' scores as strings joined by vertical tabs and adding them back with the same
                    ' separator.
                    _OverallGradeScale.Name = GenericKey.OverallGradeScale.Name
                    _OverallGradeScale.Add(GenericKey.OverallGradeScale.GradesToString(Microsoft.VisualBasic.ControlChars.VerticalTab), _
                                            GenericKey.OverallGradeScale.MinScoresToString(Microsoft.VisualBasic.ControlChars.VerticalTab), _
                                            Microsoft.VisualBasic.ControlChars.VerticalTab)

                    _ObjectivesGradeScale.Name = GenericKey.ObjectivesGradeScale.Name
                    _ObjectivesGradeScale.Add(GenericKey.ObjectivesGradeScale.GradesToString(Microsoft.VisualBasic.ControlChars.VerticalTab), _
                                            GenericKey.ObjectivesGradeScale.MinScoresToString(Microsoft.VisualBasic.ControlChars.VerticalTab), _
                                             Microsoft.VisualBasic.ControlChars.VerticalTab)

                    _OverallScaledScore.Reset()
                    _ObjectivesScaledScore.Reset()
                    ' The Reset calls act on the objects that these assignments then replace with
                    ' the results of the source's Copy.
                    _OverallScaledScore = GenericKey.OverallScaledScore.Copy
                    _ObjectivesScaledScore = GenericKey.ObjectivesScaledScore.Copy

                    _Objectives.ClearWeights()
                    ' After ClearWeights runs on the old collection, this key holds the generic
                    ' key's own Objectives instance, so both keys refer to the same collection
                    ' from here on.
                    _Objectives = GenericKey.Objectives
                    Dim oObj As Objective = _Objectives.GetOverallObjective()

                    'Reset all the questions to the one overall objective..
                    For Each question As Question In _Questions
                        question.Objectives.Clear()
                        question.Objectives.Add(oObj)
                        oObj.Weight(question.ID) = 1.0
                    Next

                    ' The report header is rebuilt entry by entry from the generic key, in the
                    ' source's enumeration order.
                    _CustomReportHeaderEnabled = GenericKey.CustomReportHeaderEnabled
                    _ReportHeader.Clear()
                    For Each rhkvp In GenericKey.ReportHeader
                        _ReportHeader.Add(rhkvp.Key, rhkvp.Value)
                    Next

                    _Versions.Clear()

                    Dim ThisQuestion As Question            'current question 
                    Dim GenericKeyCurrentQuestion As Question  'current question in the generic key...
                    Dim iColumn As Integer

                    ' Pairing is by position among graded objective questions: the 3rd one here
                    ' takes the settings of the 3rd one in the generic key, and the walk stops
                    ' when either key runs out.
                    Dim ThisQuestionIndex As Integer = _Questions.FindFirst(QuestionType.GradedObjective)
                    Dim GenericKeyCurrentQuestionIndex As Integer = GenericKey.Questions.FindFirst(QuestionType.GradedObjective)

                    '------------------------------------------------------------------------------------------------------
                    'Assume that the questions in both exports and the answer key are in the same order...
                    '------------------------------------------------------------------------------------------------------

                    'Loop thru each question that has answers for each existing question and copy over the correct answers.
                    'The objective points are in correct answers and the versions objectives have points in the real objectives

                    While ((ThisQuestionIndex >= 0) AndAlso (GenericKeyCurrentQuestionIndex >= 0))

                        ThisQuestion = _Questions(ThisQuestionIndex)
                        GenericKeyCurrentQuestion = GenericKey.Questions(GenericKeyCurrentQuestionIndex)

                        ' The scalar settings of the source question are copied onto this
                        ' question, overwriting what was there.
                        ThisQuestion.Benchmark = GenericKeyCurrentQuestion.Benchmark
                        ThisQuestion.IsAnyCorrectAnswerAccepted = GenericKeyCurrentQuestion.IsAnyCorrectAnswerAccepted
                        ThisQuestion.Points.CorrectResponse = GenericKeyCurrentQuestion.Points.CorrectResponse
                        ThisQuestion.DataType = GenericKeyCurrentQuestion.DataType
                        ThisQuestion.Difficulty = GenericKeyCurrentQuestion.Difficulty
                        ThisQuestion.IsExtraCredit = GenericKeyCurrentQuestion.IsExtraCredit
                        ThisQuestion.IsPartialCredit = GenericKeyCurrentQuestion.IsPartialCredit
                        ThisQuestion.IsRespondentTracker = GenericKeyCurrentQuestion.IsRespondentTracker
                        ' IsGradedObjective is overwritten here, but the walk still advances from
                        ' the current index, so later pairing is not affected.
                        ThisQuestion.IsGradedObjective = GenericKeyCurrentQuestion.IsGradedObjective
                        ThisQuestion.IsTallied = GenericKeyCurrentQuestion.IsTallied
                        ThisQuestion.Points.IncorrectResponse = GenericKeyCurrentQuestion.Points.IncorrectResponse
                        ThisQuestion.Keywords = GenericKeyCurrentQuestion.Keywords
                        ThisQuestion.Miscellaneous = GenericKeyCurrentQuestion.Miscellaneous
                        ThisQuestion.MissingResponseText = GenericKeyCurrentQuestion.MissingResponseText
                        ThisQuestion.MissingResponseValue = GenericKeyCurrentQuestion.MissingResponseValue
                        ThisQuestion.MultipleResponsesText = GenericKeyCurrentQuestion.MultipleResponsesText
                        ThisQuestion.MultipleResponsesValue = GenericKeyCurrentQuestion.MultipleResponsesValue
                        ThisQuestion.MaxSelectedAnswers = GenericKeyCurrentQuestion.MaxSelectedAnswers
                        ThisQuestion.NoResponseText = GenericKeyCurrentQuestion.NoResponseText
                        ThisQuestion.NoResponseValue = GenericKeyCurrentQuestion.NoResponseValue
                        ThisQuestion.NotApplicableResponseValue = GenericKeyCurrentQuestion.NotApplicableResponseValue
                        ThisQuestion.Points.NonResponse = GenericKeyCurrentQuestion.Points.NonResponse
                        ThisQuestion.Notes = GenericKeyCurrentQuestion.Notes
                        ThisQuestion.Text = GenericKeyCurrentQuestion.Text
                        ThisQuestion.Reference = GenericKeyCurrentQuestion.Reference
                        ThisQuestion.IsGradedSubjective = GenericKeyCurrentQuestion.IsGradedSubjective
                        ThisQuestion.Topic = GenericKeyCurrentQuestion.Topic

                        ' A source objective is added to the question if absent, and the weight it
                        ' gives the generic question's ID is copied to this question's ID on the
                        ' same objective.
                        For Each objective As Objective In GenericKeyCurrentQuestion.Objectives
                            If Not ThisQuestion.Objectives.Contains(objective) Then
                                ThisQuestion.Objectives.Add(objective)
                            End If
                            objective.Weight(ThisQuestion.ID) = objective.Weight(GenericKeyCurrentQuestion.ID)
                        Next

                        ' Points are copied for each version ID currently in Versions.
                        For Each version As Version In _Versions
                            ThisQuestion.Points(version.ID) = GenericKeyCurrentQuestion.Points(version.ID)
                        Next

                        'For each version
                        For Version As Integer = 0 To _Versions.Count - 1
                            ' Each version index with correct answers in the source has them
                            ' mapped onto this question's own answers, but only when this question
                            ' has answer choices.
                            If GenericKeyCurrentQuestion.CorrectAnswers.Item(Version).Count > 0 Then
                                'if there are answers to copy
                                If ThisQuestion.Answers.Count > 0 Then
                                    'For each answer
                                    For Each correctanswer As CorrectAnswer In GenericKeyCurrentQuestion.CorrectAnswers.Item(Version)
                                        ' The source choice is read as a 1-based position: "2"
                                        ' gives column 1, so Answers(1); Val with CInt turns "2.7"
                                        ' into 3 and gives column 2.
                                        iColumn = CInt(Val(correctanswer.Choice)) - 1

                                        If IsNumeric(correctanswer.Choice) AndAlso iColumn >= 0 Then
                                            If iColumn < ThisQuestion.Answers.Count Then
                                                ' Stores the local answer's Choice and NumericValue
                                                ' with the source answer's points under the same
                                                ' version index.
                                                ThisQuestion.CorrectAnswers.Add(ThisQuestion.Answers.Item(iColumn).Choice, ThisQuestion.Answers.Item(iColumn).NumericValue, correctanswer.Points, Version)
                                            Else
                                                ' The message carries embedded string 202 and the
                                                ' zero-based index of the question in the generic
                                                ' key; Exit While ends the whole walk over
                                                ' questions.
                                                Exception = New FormatException(String.Format(My.Resources.ExceptionGenericKeyTooManyAnswers, Embedded.EmbeddedStringTable.ReadString(202), CStr(GenericKeyCurrentQuestionIndex)))
                                                Exit While
                                            End If
                                        Else
                                            Exception = New FormatException(String.Format(My.Resources.ExceptionGenericKeyTooManyAnswers, Embedded.EmbeddedStringTable.ReadString(202), CStr(GenericKeyCurrentQuestionIndex)))
                                            Exit While
                                        End If
                                    Next correctanswer
                                End If
                            End If
                        Next Version

                        'Bump the question id
                        ThisQuestionIndex = Me.Questions.FindNext(ThisQuestionIndex, QuestionType.GradedObjective)
                        ' Both indexes advance together, so the questions stay paired by position.
                        GenericKeyCurrentQuestionIndex = GenericKey.Questions.FindNext(GenericKeyCurrentQuestionIndex, QuestionType.GradedObjective)
                    End While

                    If (Exception Is Nothing) Then
                        ' Orphaned objectives are removed only when the walk finished without
                        ' recording an error.
                        _Objectives.RemoveOrphans()
                    End If
                Else
                    ' an error occured..
                    Exception = New FormatException(My.Resources.ExceptionImportKeyTooManyQuestions)
                End If
            End If

            ' True only when no step recorded an exception.
            Return (Exception Is Nothing)

        Catch ex As Exception
            Throw
        End Try

    End Function


End Class
