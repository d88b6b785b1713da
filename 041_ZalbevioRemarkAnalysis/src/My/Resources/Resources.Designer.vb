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

        Friend ReadOnly Property AllResponseBlankExcelName() As String
            Get
                Return ResourceManager.GetString("AllResponseBlankExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllResponseMissingExcelName() As String
            Get
                Return ResourceManager.GetString("AllResponseMissingExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllResponseMultiExcelName() As String
            Get
                Return ResourceManager.GetString("AllResponseMultiExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AnalysisGroupReport() As String
            Get
                Return ResourceManager.GetString("AnalysisGroupReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AnswerKey() As String
            Get
                Return ResourceManager.GetString("AnswerKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AnswerKeyExcelName() As String
            Get
                Return ResourceManager.GetString("AnswerKeyExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BasicItemAnalysisTitle() As String
            Get
                Return ResourceManager.GetString("BasicItemAnalysisTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Benchmark() As String
            Get
                Return ResourceManager.GetString("Benchmark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BenchmarkExcelName() As String
            Get
                Return ResourceManager.GetString("BenchmarkExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BlankResponseValueExcelName() As String
            Get
                Return ResourceManager.GetString("BlankResponseValueExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CCA() As String
            Get
                Return ResourceManager.GetString("CCA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClassAvg() As String
            Get
                Return ResourceManager.GetString("ClassAvg", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClassFreqDistrReport() As String
            Get
                Return ResourceManager.GetString("ClassFreqDistrReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClassLearningObjReport() As String
            Get
                Return ResourceManager.GetString("ClassLearningObjReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CondensedItemAnalysis() As String
            Get
                Return ResourceManager.GetString("CondensedItemAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CondensedTestReport() As String
            Get
                Return ResourceManager.GetString("CondensedTestReport", resourceCulture)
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

        Friend ReadOnly Property CorrectWeightExcelName() As String
            Get
                Return ResourceManager.GetString("CorrectWeightExcelName", resourceCulture)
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

        Friend ReadOnly Property DataSheetGradesInstructions() As String
            Get
                Return ResourceManager.GetString("DataSheetGradesInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSheetRawDataInstructions() As String
            Get
                Return ResourceManager.GetString("DataSheetRawDataInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSheetResponsesInstructions() As String
            Get
                Return ResourceManager.GetString("DataSheetResponsesInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSheetStatsInstructions() As String
            Get
                Return ResourceManager.GetString("DataSheetStatsInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSheetWeightsInstructions() As String
            Get
                Return ResourceManager.GetString("DataSheetWeightsInstructions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DecimalFormat() As String
            Get
                Return ResourceManager.GetString("DecimalFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DescriptiveStats() As String
            Get
                Return ResourceManager.GetString("DescriptiveStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DetailedItemAnalysisTitle() As String
            Get
                Return ResourceManager.GetString("DetailedItemAnalysisTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcCannotGenTestReport() As String
            Get
                Return ResourceManager.GetString("ExcCannotGenTestReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelBlankChar() As String
            Get
                Return ResourceManager.GetString("ExcelBlankChar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMissingChar() As String
            Get
                Return ResourceManager.GetString("ExcelMissingChar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMultiChar() As String
            Get
                Return ResourceManager.GetString("ExcelMultiChar", resourceCulture)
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

        Friend ReadOnly Property ExcExportErrTitle() As String
            Get
                Return ResourceManager.GetString("ExcExportErrTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcMissingAK() As String
            Get
                Return ResourceManager.GetString("ExcMissingAK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcMultAnsKey() As String
            Get
                Return ResourceManager.GetString("ExcMultAnsKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcRequiresRespondent() As String
            Get
                Return ResourceManager.GetString("ExcRequiresRespondent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExtraCredit() As String
            Get
                Return ResourceManager.GetString("ExtraCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExtraCreditExcelName() As String
            Get
                Return ResourceManager.GetString("ExtraCreditExcelName", resourceCulture)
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

        Friend ReadOnly Property GradeScoreExcelName() As String
            Get
                Return ResourceManager.GetString("GradeScoreExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GradeTextExcelName() As String
            Get
                Return ResourceManager.GetString("GradeTextExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Graph() As String
            Get
                Return ResourceManager.GetString("Graph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ZalbevioTagline() As String
            Get
                Return ResourceManager.GetString("ZalbevioTagline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property High() As String
            Get
                Return ResourceManager.GetString("High", resourceCulture)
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

        Friend ReadOnly Property IncorrectWeightExcelName() As String
            Get
                Return ResourceManager.GetString("IncorrectWeightExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IQR() As String
            Get
                Return ResourceManager.GetString("IQR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsQuestionInSubtestExcelName() As String
            Get
                Return ResourceManager.GetString("IsQuestionInSubtestExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Item() As String
            Get
                Return ResourceManager.GetString("Item", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ItemAnalysisGraph() As String
            Get
                Return ResourceManager.GetString("ItemAnalysisGraph", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ItemStatistics() As String
            Get
                Return ResourceManager.GetString("ItemStatistics", resourceCulture)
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

        Friend ReadOnly Property Legend() As String
            Get
                Return ResourceManager.GetString("Legend", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Low() As String
            Get
                Return ResourceManager.GetString("Low", resourceCulture)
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

        Friend ReadOnly Property MeanExcelName() As String
            Get
                Return ResourceManager.GetString("MeanExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MeanNBenchmark() As String
            Get
                Return ResourceManager.GetString("MeanNBenchmark", resourceCulture)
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

        Friend ReadOnly Property MissingNA() As String
            Get
                Return ResourceManager.GetString("MissingNA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingResponseValueExcelName() As String
            Get
                Return ResourceManager.GetString("MissingResponseValueExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingWeightExcelName() As String
            Get
                Return ResourceManager.GetString("MissingWeightExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Mult() As String
            Get
                Return ResourceManager.GetString("Mult", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Multipleresponses() As String
            Get
                Return ResourceManager.GetString("Multipleresponses", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultipleResponseValueExcelName() As String
            Get
                Return ResourceManager.GetString("MultipleResponseValueExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NA() As String
            Get
                Return ResourceManager.GetString("NA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nondistractor() As String
            Get
                Return ResourceManager.GetString("Nondistractor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoResponse() As String
            Get
                Return ResourceManager.GetString("NoResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Numb() As String
            Get
                Return ResourceManager.GetString("Numb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberMultiple() As String
            Get
                Return ResourceManager.GetString("NumberMultiple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberNA() As String
            Get
                Return ResourceManager.GetString("NumberNA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedExtraCreditExcelName() As String
            Get
                Return ResourceManager.GetString("NumGradedExtraCreditExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedItems() As String
            Get
                Return ResourceManager.GetString("NumGradedItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedItemsExcelName() As String
            Get
                Return ResourceManager.GetString("NumGradedItemsExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedObjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("NumGradedObjectiveExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumGradedSubjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("NumGradedSubjectiveExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumMissing() As String
            Get
                Return ResourceManager.GetString("NumMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Objective() As String
            Get
                Return ResourceManager.GetString("Objective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("ObjectiveExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ObjectiveExtraCredit() As String
            Get
                Return ResourceManager.GetString("ObjectiveExtraCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overall() As String
            Get
                Return ResourceManager.GetString("Overall", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PartialCredit() As String
            Get
                Return ResourceManager.GetString("PartialCredit", resourceCulture)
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

        Friend ReadOnly Property PercentScore() As String
            Get
                Return ResourceManager.GetString("PercentScore", resourceCulture)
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

        Friend ReadOnly Property PossibleResponsesExcelName() As String
            Get
                Return ResourceManager.GetString("PossibleResponsesExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropCorrectPerQuestionExcelName() As String
            Get
                Return ResourceManager.GetString("PropCorrectPerQuestionExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropIncorrectPerQuestionExcelName() As String
            Get
                Return ResourceManager.GetString("PropIncorrectPerQuestionExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Proportion() As String
            Get
                Return ResourceManager.GetString("Proportion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Question() As String
            Get
                Return ResourceManager.GetString("Question", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuestionMeanReport() As String
            Get
                Return ResourceManager.GetString("QuestionMeanReport", resourceCulture)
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

        Friend ReadOnly Property RespondentExcelName() As String
            Get
                Return ResourceManager.GetString("RespondentExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Response() As String
            Get
                Return ResourceManager.GetString("Response", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseBlankExcelName() As String
            Get
                Return ResourceManager.GetString("ResponseBlankExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseFrequency() As String
            Get
                Return ResourceManager.GetString("ResponseFrequency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseMissingExcelName() As String
            Get
                Return ResourceManager.GetString("ResponseMissingExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseMultipleExcelName() As String
            Get
                Return ResourceManager.GetString("ResponseMultipleExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResponseValuesExcelName() As String
            Get
                Return ResourceManager.GetString("ResponseValuesExcelName", resourceCulture)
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

        Friend ReadOnly Property SEOM() As String
            Get
                Return ResourceManager.GetString("SEOM", resourceCulture)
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

        Friend ReadOnly Property StudentAchievementReport() As String
            Get
                Return ResourceManager.GetString("StudentAchievementReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StudentResponseReport() As String
            Get
                Return ResourceManager.GetString("StudentResponseReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Students() As String
            Get
                Return ResourceManager.GetString("Students", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StudentsAtRisk() As String
            Get
                Return ResourceManager.GetString("StudentsAtRisk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StudentStatsReport() As String
            Get
                Return ResourceManager.GetString("StudentStatsReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StudentSurveyResponseValuesExcelName() As String
            Get
                Return ResourceManager.GetString("StudentSurveyResponseValuesExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Subjective() As String
            Get
                Return ResourceManager.GetString("Subjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SubjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("SubjectiveExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SubjectiveExtraCredit() As String
            Get
                Return ResourceManager.GetString("SubjectiveExtraCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryStats() As String
            Get
                Return ResourceManager.GetString("SummaryStats", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TestItemStatsReport() As String
            Get
                Return ResourceManager.GetString("TestItemStatsReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TestReliability() As String
            Get
                Return ResourceManager.GetString("TestReliability", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TestStatsReport() As String
            Get
                Return ResourceManager.GetString("TestStatsReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Total() As String
            Get
                Return ResourceManager.GetString("Total", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalExcelName() As String
            Get
                Return ResourceManager.GetString("TotalExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalInvalid() As String
            Get
                Return ResourceManager.GetString("TotalInvalid", resourceCulture)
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

        Friend ReadOnly Property TotalPossiblePointsExcelName() As String
            Get
                Return ResourceManager.GetString("TotalPossiblePointsExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalPossiblePointsExtraCreditExcelName() As String
            Get
                Return ResourceManager.GetString("TotalPossiblePointsExtraCreditExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalPossiblePointsObjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("TotalPossiblePointsObjectiveExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TotalPossiblePointsSubjectiveExcelName() As String
            Get
                Return ResourceManager.GetString("TotalPossiblePointsSubjectiveExcelName", resourceCulture)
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

        Friend ReadOnly Property TValue() As String
            Get
                Return ResourceManager.GetString("TValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TypeExcelName() As String
            Get
                Return ResourceManager.GetString("TypeExcelName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Ungraded() As String
            Get
                Return ResourceManager.GetString("Ungraded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnweightedScore() As String
            Get
                Return ResourceManager.GetString("UnweightedScore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnweightedScoreExcelName() As String
            Get
                Return ResourceManager.GetString("UnweightedScoreExcelName", resourceCulture)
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

        Friend ReadOnly Property VariancePerQuestionExcelName() As String
            Get
                Return ResourceManager.GetString("VariancePerQuestionExcelName", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
