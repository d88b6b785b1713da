Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Analysis.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AchievementGap() As String
            Get
                Return ResourceManager.GetString("AchievementGap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AnswerKey() As String
            Get
                Return ResourceManager.GetString("AnswerKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Benchmark() As String
            Get
                Return ResourceManager.GetString("Benchmark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CCA() As String
            Get
                Return ResourceManager.GetString("CCA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfidenceIntervals() As String
            Get
                Return ResourceManager.GetString("ConfidenceIntervals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Correct() As String
            Get
                Return ResourceManager.GetString("Correct", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CorrectAnswer() As String
            Get
                Return ResourceManager.GetString("CorrectAnswer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CorrectGroupresponses() As String
            Get
                Return ResourceManager.GetString("CorrectGroupresponses", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Data() As String
            Get
                Return ResourceManager.GetString("Data", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataInvalidChar() As String
            Get
                Return ResourceManager.GetString("DataInvalidChar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescriptiveStats() As String
            Get
                Return ResourceManager.GetString("DescriptiveStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCannotGenerateSurveyReport() As String
            Get
                Return ResourceManager.GetString("ExceptionCannotGenerateSurveyReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCannotGenerateTestReport() As String
            Get
                Return ResourceManager.GetString("ExceptionCannotGenerateTestReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionLocation() As String
            Get
                Return ResourceManager.GetString("ExceptionLocation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMessage() As String
            Get
                Return ResourceManager.GetString("ExceptionMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNotInitialized() As String
            Get
                Return ResourceManager.GetString("ExceptionNotInitialized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Excluded() As String
            Get
                Return ResourceManager.GetString("Excluded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExtraCredit() As String
            Get
                Return ResourceManager.GetString("ExtraCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Frequency() As String
            Get
                Return ResourceManager.GetString("Frequency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Grade() As String
            Get
                Return ResourceManager.GetString("Grade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Graded() As String
            Get
                Return ResourceManager.GetString("Graded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Graph() As String
            Get
                Return ResourceManager.GetString("Graph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IQR() As String
            Get
                Return ResourceManager.GetString("IQR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IncludesBonusPoints() As String
            Get
                Return ResourceManager.GetString("IncludesBonusPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Incorrect() As String
            Get
                Return ResourceManager.GetString("Incorrect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Item() As String
            Get
                Return ResourceManager.GetString("Item", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KRF20() As String
            Get
                Return ResourceManager.GetString("KRF20", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KRF21() As String
            Get
                Return ResourceManager.GetString("KRF21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Kurtosis() As String
            Get
                Return ResourceManager.GetString("Kurtosis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LearnngObjective() As String
            Get
                Return ResourceManager.GetString("LearnngObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LowerPartition() As String
            Get
                Return ResourceManager.GetString("LowerPartition", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MAD() As String
            Get
                Return ResourceManager.GetString("MAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Max() As String
            Get
                Return ResourceManager.GetString("Max", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaxScore() As String
            Get
                Return ResourceManager.GetString("MaxScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Mean() As String
            Get
                Return ResourceManager.GetString("Mean", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeanPercentScore() As String
            Get
                Return ResourceManager.GetString("MeanPercentScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeanScore() As String
            Get
                Return ResourceManager.GetString("MeanScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Median() As String
            Get
                Return ResourceManager.GetString("Median", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Min() As String
            Get
                Return ResourceManager.GetString("Min", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinScore() As String
            Get
                Return ResourceManager.GetString("MinScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Missing() As String
            Get
                Return ResourceManager.GetString("Missing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultipleTotal() As String
            Get
                Return ResourceManager.GetString("MultipleTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoResponse() As String
            Get
                Return ResourceManager.GetString("NoResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nondistractor() As String
            Get
                Return ResourceManager.GetString("Nondistractor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Note() As String
            Get
                Return ResourceManager.GetString("Note", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedItems() As String
            Get
                Return ResourceManager.GetString("NumGradedItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumMissing() As String
            Get
                Return ResourceManager.GetString("NumMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Numb() As String
            Get
                Return ResourceManager.GetString("Numb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Objective() As String
            Get
                Return ResourceManager.GetString("Objective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjetivoSheetName() As String
            Get
                Return ResourceManager.GetString("ObjetivoSheetName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overall() As String
            Get
                Return ResourceManager.GetString("Overall", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Percent() As String
            Get
                Return ResourceManager.GetString("Percent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PercentCorrect() As String
            Get
                Return ResourceManager.GetString("PercentCorrect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PercentScore() As String
            Get
                Return ResourceManager.GetString("PercentScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Percentile25() As String
            Get
                Return ResourceManager.GetString("Percentile25", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Percentile75() As String
            Get
                Return ResourceManager.GetString("Percentile75", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Percentiles() As String
            Get
                Return ResourceManager.GetString("Percentiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PointBiserial() As String
            Get
                Return ResourceManager.GetString("PointBiserial", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Points() As String
            Get
                Return ResourceManager.GetString("Points", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PossibleObjectivePoints() As String
            Get
                Return ResourceManager.GetString("PossibleObjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Question() As String
            Get
                Return ResourceManager.GetString("Question", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuestionPoints() As String
            Get
                Return ResourceManager.GetString("QuestionPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RangeOfScores() As String
            Get
                Return ResourceManager.GetString("RangeOfScores", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RawScore() As String
            Get
                Return ResourceManager.GetString("RawScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberAnalysisGroup() As String
            Get
                Return ResourceManager.GetString("ReportNumberAnalysisGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberBallotResults() As String
            Get
                Return ResourceManager.GetString("ReportNumberBallotResults", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberBasicItemAnalysis() As String
            Get
                Return ResourceManager.GetString("ReportNumberBasicItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberBasicItemAnalysisStatistics() As String
            Get
                Return ResourceManager.GetString("ReportNumberBasicItemAnalysisStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberClassFreqDistr() As String
            Get
                Return ResourceManager.GetString("ReportNumberClassFreqDistr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberClassLearningObj() As String
            Get
                Return ResourceManager.GetString("ReportNumberClassLearningObj", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberCondensedItemAnalysis() As String
            Get
                Return ResourceManager.GetString("ReportNumberCondensedItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberCondensedItemAnalysisStatistics() As String
            Get
                Return ResourceManager.GetString("ReportNumberCondensedItemAnalysisStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberCondensedTest() As String
            Get
                Return ResourceManager.GetString("ReportNumberCondensedTest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberDetailedItemAnalysisGrade() As String
            Get
                Return ResourceManager.GetString("ReportNumberDetailedItemAnalysisGrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberDetailedItemAnalysisSurvey() As String
            Get
                Return ResourceManager.GetString("ReportNumberDetailedItemAnalysisSurvey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberItemAnalysisGraph() As String
            Get
                Return ResourceManager.GetString("ReportNumberItemAnalysisGraph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberItemStatistics() As String
            Get
                Return ResourceManager.GetString("ReportNumberItemStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberQuestionMean() As String
            Get
                Return ResourceManager.GetString("ReportNumberQuestionMean", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberStudentAchievement() As String
            Get
                Return ResourceManager.GetString("ReportNumberStudentAchievement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberStudentResponse() As String
            Get
                Return ResourceManager.GetString("ReportNumberStudentResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberStudentStats() As String
            Get
                Return ResourceManager.GetString("ReportNumberStudentStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberTestItemStats() As String
            Get
                Return ResourceManager.GetString("ReportNumberTestItemStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportNumberTestStats() As String
            Get
                Return ResourceManager.GetString("ReportNumberTestStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleAnalysisGroup() As String
            Get
                Return ResourceManager.GetString("ReportTitleAnalysisGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleBallotResults() As String
            Get
                Return ResourceManager.GetString("ReportTitleBallotResults", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleBasicItemAnalysis() As String
            Get
                Return ResourceManager.GetString("ReportTitleBasicItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleBasicItemAnalysisStatistics() As String
            Get
                Return ResourceManager.GetString("ReportTitleBasicItemAnalysisStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleClassFreqDistr() As String
            Get
                Return ResourceManager.GetString("ReportTitleClassFreqDistr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleClassLearningObj() As String
            Get
                Return ResourceManager.GetString("ReportTitleClassLearningObj", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleCondensedItemAnalysis() As String
            Get
                Return ResourceManager.GetString("ReportTitleCondensedItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleCondensedItemAnalysisStatistics() As String
            Get
                Return ResourceManager.GetString("ReportTitleCondensedItemAnalysisStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleCondensedTest() As String
            Get
                Return ResourceManager.GetString("ReportTitleCondensedTest", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleDetailedItemAnalysis() As String
            Get
                Return ResourceManager.GetString("ReportTitleDetailedItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleItemAnalysisGraph() As String
            Get
                Return ResourceManager.GetString("ReportTitleItemAnalysisGraph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleItemStatistics() As String
            Get
                Return ResourceManager.GetString("ReportTitleItemStatistics", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleMulti() As String
            Get
                Return ResourceManager.GetString("ReportTitleMulti", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleNone() As String
            Get
                Return ResourceManager.GetString("ReportTitleNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleObjetivo() As String
            Get
                Return ResourceManager.GetString("ReportTitleObjetivo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleQuestionMean() As String
            Get
                Return ResourceManager.GetString("ReportTitleQuestionMean", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleStudentAchievement() As String
            Get
                Return ResourceManager.GetString("ReportTitleStudentAchievement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleStudentResponse() As String
            Get
                Return ResourceManager.GetString("ReportTitleStudentResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleStudentStats() As String
            Get
                Return ResourceManager.GetString("ReportTitleStudentStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleTestItemStats() As String
            Get
                Return ResourceManager.GetString("ReportTitleTestItemStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTitleTestStats() As String
            Get
                Return ResourceManager.GetString("ReportTitleTestStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Response() As String
            Get
                Return ResourceManager.GetString("Response", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseFrequency() As String
            Get
                Return ResourceManager.GetString("ResponseFrequency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Responses() As String
            Get
                Return ResourceManager.GetString("Responses", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SEOM() As String
            Get
                Return ResourceManager.GetString("SEOM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SampleSize() As String
            Get
                Return ResourceManager.GetString("SampleSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Score() As String
            Get
                Return ResourceManager.GetString("Score", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Skewness() As String
            Get
                Return ResourceManager.GetString("Skewness", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StandardDev() As String
            Get
                Return ResourceManager.GetString("StandardDev", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Stats() As String
            Get
                Return ResourceManager.GetString("Stats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StdD() As String
            Get
                Return ResourceManager.GetString("StdD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StdErr() As String
            Get
                Return ResourceManager.GetString("StdErr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Students() As String
            Get
                Return ResourceManager.GetString("Students", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Subjective() As String
            Get
                Return ResourceManager.GetString("Subjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SubjectiveFeedback() As String
            Get
                Return ResourceManager.GetString("SubjectiveFeedback", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryStats() As String
            Get
                Return ResourceManager.GetString("SummaryStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TValue() As String
            Get
                Return ResourceManager.GetString("TValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TestCode() As String
            Get
                Return ResourceManager.GetString("TestCode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TestReliability() As String
            Get
                Return ResourceManager.GetString("TestReliability", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Total() As String
            Get
                Return ResourceManager.GetString("Total", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalPer() As String
            Get
                Return ResourceManager.GetString("TotalPer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalPossiblePoints() As String
            Get
                Return ResourceManager.GetString("TotalPossiblePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalStudents() As String
            Get
                Return ResourceManager.GetString("TotalStudents", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalValid() As String
            Get
                Return ResourceManager.GetString("TotalValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpperPartition() As String
            Get
                Return ResourceManager.GetString("UpperPartition", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Value() As String
            Get
                Return ResourceManager.GetString("Value", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Variance() As String
            Get
                Return ResourceManager.GetString("Variance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ZalbevioTagline() As String
            Get
                Return ResourceManager.GetString("ZalbevioTagline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property per1() As String
            Get
                Return ResourceManager.GetString("per1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property per5() As String
            Get
                Return ResourceManager.GetString("per5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property per95() As String
            Get
                Return ResourceManager.GetString("per95", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property per99() As String
            Get
                Return ResourceManager.GetString("per99", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
