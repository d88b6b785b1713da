''' <summary>
''' Each report is one power-of-two bit, so report sets combine with Or; None (0) selects none.
''' The same reports as Excel11's, with the two statistics variants of the item analyses.
''' </summary>
<Flags()> _
Public Enum ReportType
    None = 0
    StudentStats = 1
    ClassFrequency = 2
    TestStatistics = 4
    StudentResponse = 8
    CondensedTest = 16
    LearningObjectives = 32
    StudentAchievement = 64
    DetailedItemAnalysisGrade = 128
    DetailedItemAnalysisSurvey = 128
    ItemAnalysisGraph = 256
    CondensedItemAnalysis = 512
    BasicItemAnalysis = 1024
    ItemStatistics = 2048
    TestItemStatistics = 4096
    QuestionMean = 8192
    AnalysisGroup = 16384
    BasicItemAnalysisStatistics = 32768
    CondensedItemAnalysisStatistics = 65536
    AllTest = StudentStats Or ClassFrequency Or TestStatistics Or StudentResponse Or CondensedTest Or
              LearningObjectives Or StudentAchievement Or DetailedItemAnalysisGrade Or ItemAnalysisGraph Or
              CondensedItemAnalysis Or TestItemStatistics
    AllSurvey = DetailedItemAnalysisSurvey Or ItemAnalysisGraph Or CondensedItemAnalysis Or BasicItemAnalysis Or
                ItemStatistics Or QuestionMean Or AnalysisGroup Or BasicItemAnalysisStatistics Or CondensedItemAnalysisStatistics
    ''' <summary>The sets All stands for, on a test and on a survey.</summary>
    All_Test = AllTest
    All_Survey = AllSurvey
    All = AllTest Or AllSurvey
End Enum
