' Stand-in for the statistics objects of the main program's COM statistics library (RQSStats107,
' VB6, not in the repository): what the main program computed for each analysis group, form
' version, respondent, question and answer. Only the members the reports read; the main program
' (here the host example) fills them.
Namespace RQSStats107

    ''' <summary>The analysis groups, keyed by the 1-based group position as a string.</summary>
    Public Class clsRQSGroupsStats
        Inherits clsRQSCollection(Of clsRQSGroupStats)
    End Class

    ''' <summary>
    ''' One analysis group: its whole-test figures, respondents and questions, and the same per form
    ''' version, keyed by the version ID.
    ''' </summary>
    Public Class clsRQSGroupStats
        Inherits clsRQSCollection(Of clsRQSGroupStats)

        Public Property Test As New clsRQSTestStats
        Public Property Respondents As New clsRQSRespondentsStats
        Public Property Questions As New clsRQSQuestionsStats
    End Class

    ''' <summary>The respondents of a group, keyed by record, each taken on one form version.</summary>
    Public Class clsRQSRespondentsStats
        Inherits clsRQSCollection(Of clsRQSRespondentStats)

        Private ReadOnly Versions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Overloads Sub Add(ByVal key As Object, ByVal item As clsRQSRespondentStats, ByVal version As Object)
            Add(key, item)
            Versions(CStr(key)) = CStr(version)
        End Sub

        Public Function Respondent(ByVal key As Object) As clsRQSRespondentStats
            Return Item(key)
        End Function

        ''' <summary>The keys of the respondents who took that version, Nothing when none did.</summary>
        Public Function KeysByVersion(ByVal version As Object) As Object()
            Dim found = Keys().Where(Function(k) String.Equals(Versions(CStr(k)), CStr(version), StringComparison.OrdinalIgnoreCase)).ToArray()
            Return If(found.Length = 0, Nothing, found)
        End Function

        Public Function NumByVersion(ByVal version As Object) As Integer
            Dim found = KeysByVersion(version)
            Return If(found Is Nothing, 0, found.Length)
        End Function

        Public Function HasAnyByVersion(ByVal version As Object) As Boolean
            Return NumByVersion(version) > 0
        End Function
    End Class

    Public Class clsRQSQuestionsStats
        Inherits clsRQSCollection(Of clsRQSQuestionStats)

        Public Function Question(ByVal key As Object) As clsRQSQuestionStats
            Return Item(key)
        End Function
    End Class

    ''' <summary>Scores of the whole test, and of its objective, subjective and extra credit parts.</summary>
    Public Class clsRQSTestStats
        Public Property NumTests As Integer
        Public Property NumGradedItems As Integer
        Public Property NumGradedItemsObjective As Integer
        Public Property NumGradedItemsSubjective As Integer
        Public Property NumGradedItemsExtraCredit As Integer
        Public Property TotalPossiblePoints As Double
        Public Property PossibleObjectivePoints As Double
        Public Property PossibleSubjectivePoints As Double
        Public Property PossibleExtraCreditPoints As Double
        ''' <summary>The mean score as a percent of the possible points, and its grade.</summary>
        Public Property Percent As Double
        Public Property Grade As String
        Public Property Mean As Double
        Public Property MeanObjective As Double
        Public Property MeanSubjective As Double
        Public Property MeanExtraCredit As Double
        Public Property Median As Double
        Public Property MedianObjective As Double
        Public Property MedianSubjective As Double
        Public Property MedianExtraCredit As Double
        Public Property HighScore As Double
        Public Property HighScoreObjective As Double
        Public Property HighScoreSubjective As Double
        Public Property HighScoreExtraCredit As Double
        Public Property LowScore As Double
        Public Property LowScoreObjective As Double
        Public Property LowScoreSubjective As Double
        Public Property LowScoreExtraCredit As Double
        Public Property Range As Double
        Public Property RangeObjective As Double
        Public Property RangeSubjective As Double
        Public Property RangeExtraCredit As Double
        Public Property StandardDeviation As Double
        Public Property StandardDeviationObjective As Double
        Public Property StandardDeviationSubjective As Double
        Public Property StandardDeviationExtraCredit As Double
        Public Property Variance As Double
        Public Property VarianceObjective As Double
        Public Property VarianceSubjective As Double
        Public Property VarianceExtraCredit As Double
        Public Property Test25Percentile As Double
        Public Property Test75Percentile As Double
        Public Property TestInterQuartileRange As Double
        Public Property Test1ConfidenceInterval As Double
        Public Property Test5ConfidenceInterval As Double
        Public Property Test95ConfidenceInterval As Double
        Public Property Test99ConfidenceInterval As Double
        Public Property KR20 As Double
        Public Property KR21 As Double
        Public Property CronbachAlpha As Double
        Public Property StandardErrorOfMeasurement As Double
        ''' <summary>The respondents in each grade, keyed by the grade's number counted from the lowest (1).</summary>
        Public Property Distribution As New clsRQSCollection(Of clsRQSCollection(Of Object))
    End Class

    Public Class clsRQSRespondentStats
        ''' <summary>The respondent's ID field values, keyed by the ID question.</summary>
        Public Property RespondentIDs As New clsRQSCollection(Of String)
        Public Property Grade As String
        Public Property TotalScore As Double
        Public Property TotalPossiblePoints As Double
        Public Property PercentScore As Double
        Public Property ObjectiveScore As Double
        Public Property PossibleObjectivePoints As Double
        Public Property SubjectiveScore As Double
        Public Property PossibleSubjectivePoints As Double
        Public Property ExtraCreditScore As Double
    End Class

    Public Class clsRQSQuestionStats
        ''' <summary>The counts of each answer given, keyed by answer.</summary>
        Public Property Answers As New clsRQSCollection(Of clsRQSAnswerItemStats)
        Public Property Blank As New clsRQSAnswerItemStats
        Public Property Multiple As New clsRQSAnswerItemStats
        Public Property Missing As New clsRQSAnswerItemStats
        Public Property NumValid As Integer
        Public Property NumNA As Integer
        Public Property NumCorrect As Integer
        Public Property NumIncorrect As Integer
        Public Property NumMissing As Integer
        Public Property QuestionPercentCorrect As Double
        Public Property QuestionPercentCorrectUpper27 As Double
        Public Property QuestionPercentCorrectLower27 As Double
        Public Property QuestionPointBiserial As Double
        Public Property QuestionMean As Double
        Public Property QuestionMedian As Double
        Public Property QuestionLow As Double
        Public Property QuestionHigh As Double
        Public Property QuestionVariance As Double
        Public Property QuestionStandardDeviation As Double
        Public Property QuestionStandardError As Double
        Public Property QuestionMeanAbsDev As Double
        Public Property QuestionSkewness As Double
        Public Property QuestionKurtosis As Double
        Public Property QuestionTValue As Double
        Public Property Question25Percentile As Double
        Public Property Question75Percentile As Double
        Public Property QuestionInterQuartileRange As Double
    End Class

    Public Class clsRQSAnswerItemStats
        Public Property AnswerValue As String
        Public Property AnswerCode As Double
        Public Property Total As Integer
        Public Property Percent As Double
        Public Property PointBiserial As Double
    End Class

End Namespace
