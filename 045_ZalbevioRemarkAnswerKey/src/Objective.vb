''' <summary>An Objective in an answer key.
''' This class represents an objective in a test. An objective is a grouping of questions.</summary>
''' <remarks>Though a question may reference more than one objective,
''' it may only be graded within at most one objective.</remarks>
<Serializable()> Public Class Objective

    ''' <summary>Gets or sets a value indicating whether this instance is the master "overall" objective.</summary> 
    ''' <remarks>Setting this value is done only through Objectives.AddOverallObjective and the class only grants read access via IsOverall.</remarks>
    Protected Friend _IsOverall As Boolean

    ''' <summary>
    ''' Gets or sets the weights for this objective's contained questions.</summary>
    ''' <remarks>If a given question is not present in the dictionary, that question's weight in this objective is 1.</remarks>
    Private _Weights As New Dictionary(Of String, Double)

    ''' <summary>
    ''' Gets or sets the grade scale for this objective.</summary>
    ''' <remarks>All points represent a percent score; the meaning of bench, in, and out are based on user interpretation.</remarks>
    Private _GradeScale As New GradeScale

    ''' <summary>
    ''' Gets or sets the scaled score range for this objective.</summary>
    Private _ScaledScore As New ScaledScore

    ''' <summary>Gets or sets the benchmark.</summary>
    Private _Benchmark As Double = Key.RQSValue.Undefined

    ''' <summary>Gets or sets the name of this objective.</summary> 
    Private _Name As String
    ''' <summary>
    ''' Gets or sets the description of this objective.</summary>
    Private _Description As String
    ''' <summary>GUID string representation of the id.</summary>
    ''' <remarks>This value is automatically generated to be unique.</remarks>
    Private _ID As String = System.Guid.NewGuid.ToString

    ''' <summary>Initializes a new instance of the Objective class.</summary>
    Sub New()
        ' nothing needed
    End Sub
    ''' <summary>Initializes a new instance of the Objective class.</summary>
    ''' <param name="Name">The name to assign to the Objective</param>
    Sub New(ByVal Name As String)
        _Name = Name
    End Sub

    ''' <summary>
    ''' Gets or sets the grade scale for this objective.</summary>
    ''' <remarks>All points represent a percent score; the meaning of bench, in, and out are based on user interpretation.</remarks>
    Public Property GradeScale As GradeScale
        Get
            Return _GradeScale
        End Get
        Set(ByVal Value As GradeScale)
            _GradeScale = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the scaled score range for this objective.</summary>
    Public Property ScaledScore As ScaledScore
        Get
            Return _ScaledScore
        End Get
        Set(ByVal Value As ScaledScore)
            _ScaledScore = Value
        End Set
    End Property
    ''' <summary>Gets or sets the benchmark.</summary>
    Public Property Benchmark As Double
        Get
            Return _Benchmark
        End Get
        Set(ByVal Value As Double)
            _Benchmark = Value
        End Set
    End Property
    ''' <summary>Gets or sets the name of this objective.</summary> 
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the description of this objective.</summary>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    ''' <summary>GUID string representation of the id.</summary>
    ''' <remarks>This value is automatically generated to be unique.</remarks>
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            ' Assigning an ID replaces the generated GUID, so uniqueness then depends on the value
            ' given.
            _ID = value
        End Set
    End Property

    ''' <summary>Gets a value indicating whether this instance is the master "overall" objective.</summary>
    ReadOnly Property IsOverall As Boolean
        Get
            Return _IsOverall
        End Get
    End Property

    ''' <summary>Gets or sets the weight for the associated question.</summary>
    ''' <param name="QuestionID">The QuestionID string matching the Question.ID value. The question must be tied to this specific objective.</param>
    ''' <value>The weight to assign to the associated question.
    ''' If no such question is found, a value of 1 is returned when reading.
    ''' Setting a previously unset question weight creates an entry.
    ''' An unspecified weight in the internal dictionary
    ''' is synonymous with a value of 1.</value>
    Default Public Property Weight(ByVal QuestionID As String) As Double
        Get
            ' A Nothing QuestionID makes ContainsKey throw ArgumentNullException; any other ID
            ' without an entry reads as 1.
            If (_Weights.ContainsKey(QuestionID)) Then
                Return _Weights(QuestionID)
            Else
                ' no recorded weight means it's the default of 1
                Return 1
            End If
        End Get
        Set(ByVal Value As Double)
            ' Only Nothing or empty IDs are ignored, and the weight given for them is dropped
            ' without notice; a whitespace-only ID is stored like any other.
            If (Not String.IsNullOrEmpty(QuestionID)) Then
                If (Not _Weights.ContainsKey(QuestionID)) Then
                    ' add a new entry for the weight
                    _Weights.Add(QuestionID, Value)
                Else
                    _Weights(QuestionID) = Value
                End If
            End If
        End Set
    End Property

    ''' <summary>Gets the list of question references in this objective</summary>
    ''' <param name="oAllQuestions">All questions in the parent answer key.</param>
    ''' <returns>A list of matching questions.</returns>
    Public Function Questions(ByVal oAllQuestions As Questions) As List(Of Question)
        Try
            Dim oQuestions As New List(Of Question)
            If (oAllQuestions IsNot Nothing) Then
                For Each question As Question In oAllQuestions
                    ' Membership comes from the question's own Objectives list, not from the
                    ' weights dictionary, so a weight entry alone does not place a question here.
                    ' Results keep the order of oAllQuestions, and Nothing yields an empty list.
                    If (question.Objectives.Contains(Me)) Then
                        oQuestions.Add(question)
                    End If
                Next
            End If
            Return oQuestions
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Function

    ''' <summary>Gets whether this objective contains at least one question of a kind that counts for the given report type.</summary>
    ''' <param name="oAllQuestions">Reference to all questions in the answer key to use when validating the object.  </param>
    ''' <param name="ReportType">Type of answer key to use for checking which questions are valid in the specified objective</param>
    ''' <returns>True if valid; False otherwise.</returns>
    ''' <remarks>Graded objective questions count for every report type except Survey,
    ''' graded subjective questions count for Grade reports, and tallied questions count for Survey reports.
    ''' </remarks>
    Public Function IsValid(ByVal oAllQuestions As Questions, ByVal ReportType As Key.RQSReportType) As Boolean
        Try
            If (oAllQuestions IsNot Nothing) Then
                ' Survey counts only tallied questions, Grade counts graded objective and graded
                ' subjective questions, and any other report type counts only graded objective
                ' questions. An objective holding just one graded subjective question is therefore
                ' valid for Grade but not for Survey or any other type.
                Dim bCountGradedObjective As Boolean = (ReportType <> Key.RQSReportType.Survey)
                Dim bCountTallied As Boolean = (ReportType = Key.RQSReportType.Survey)
                Dim bCountGradedSubjective As Boolean = (ReportType = Key.RQSReportType.Grade)
                For Each question As Question In oAllQuestions
                    If ((bCountGradedObjective AndAlso question.IsGradedObjective) OrElse
                         (bCountGradedSubjective AndAlso question.IsGradedSubjective) OrElse
                         (bCountTallied AndAlso question.IsTallied)) Then
                        ' the question counts for this report type; look for it in the objective
                        If (question.Objectives.Contains(Me)) Then
                            ' One counting question that references this objective is enough; the
                            ' remaining questions are not checked.
                            Return True
                        End If
                    End If
                Next
            End If

            ' No such question found.
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>Removes all weights</summary>
    Public Sub ClearWeights()
        ' just clear the internal collection
        _Weights.Clear()
    End Sub
    ''' <summary>Removes the weight for the given question</summary>
    ''' <param name="sQuestionID">Question to remove the weight of. 
    ''' If such a question is not present in the collection, nothing happens.</param>
    Public Sub ClearWeights(ByVal sQuestionID As String)
        ' Nothing, empty or whitespace-only IDs leave the weights unchanged, and an ID with no
        ' entry is not an error.
        If (Not String.IsNullOrWhiteSpace(sQuestionID)) Then
            If (_Weights.ContainsKey(sQuestionID)) Then
                _Weights.Remove(sQuestionID)
            End If
        End If
    End Sub
    ''' <summary>Count the number of questions in the objective that are marked as extra credit.</summary>
    ''' <param name="oAllQuestions">all answer key questions, which this objective contains a subset of</param>
    ''' <returns>Count of questions</returns>
    Public Function ExtraCreditQuestionCount(ByVal oAllQuestions As Questions) As Integer
        ' The literal 0 goes to a ByRef parameter, so VB passes a temporary and the computed
        ' points are discarded.
        Return ExtraCreditQuestionCount(oAllQuestions, 0, Nothing)
    End Function
    ''' <summary>Count the number of questions in the objective that are marked as extra credit; 
    ''' optionally compute the possible points.</summary>
    ''' <param name="oAllQuestions">all answer key questions, which this objective contains a subset of</param>
    ''' <param name="dMaxPossiblePoints">OUT: maximum number of possible points scored based on graded objective and subjective question point settings</param>
    ''' <param name="sVersionID">Version ID for which dMaxPossiblePoints is calculated. If Nothing, default, dMaxPossiblePoints is the sum total over the objective.
    ''' Must reflect the exact ID from Answer_Key.Versions.</param>
    ''' <returns>Count of questions</returns>
    Public Function ExtraCreditQuestionCount(ByVal oAllQuestions As Questions, ByRef dMaxPossiblePoints As Double, ByVal sVersionID As String) As Integer
        Try
            ' Reset first so the output never builds on the caller's earlier value; with Nothing
            ' or no matching questions it stays 0.
            dMaxPossiblePoints = 0

            Dim iCount As Integer = 0
            If (oAllQuestions IsNot Nothing) Then
                For Each question As Question In oAllQuestions
                    If (question.Objectives.Contains(Me)) Then
                        ' Extra-credit questions that are neither graded objective nor graded
                        ' subjective add nothing to the count or to the points.
                        If (question.IsExtraCredit) Then
                            If (question.IsGradedObjective) Then
                                iCount += 1
                                dMaxPossiblePoints += question.Points.CorrectResponse
                            ElseIf (question.IsGradedSubjective) Then
                                iCount += 1
                                ' Subjective points depend on the version, so sVersionID is passed
                                ' only here; objective questions add CorrectResponse whatever the
                                ' version. Example: an extra-credit objective question worth 2 and
                                ' a subjective one worth 5 for that version give a count of 2 and
                                ' 7 points.
                                dMaxPossiblePoints += question.Points(sVersionID)
                            End If
                        End If
                    End If
                Next
            End If

            Return iCount
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
