''' <summary>
''' Selects report kinds as bit flags, so several reports can be combined into one value with Or and
''' tested with And. The composite members at the end gather the test-oriented set and the
''' survey-oriented set.
''' </summary>
<Flags()> _
Public Enum ReportType
    ''' <summary>
    ''' Zero has no bit, so testing a flag with And against None always gives zero. Compare with
    ''' None for equality instead.
    ''' </summary>
    None = 0
    StudentStats = 1
    ClassFrequency = 2
    TestStatistics = 4
    StudentResponse = 8
    Condensedtest = 16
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
    ''' <summary>
    ''' Sums to 5119. It leaves out BasicItemAnalysis, ItemStatistics, QuestionMean and
    ''' AnalysisGroup, which appear only in AllSurvey.
    ''' </summary>
    AllTest = ReportType.StudentStats Or _
              ReportType.ClassFrequency Or _
              ReportType.TestStatistics Or _
              ReportType.StudentResponse Or _
              ReportType.Condensedtest Or _
              ReportType.LearningObjectives Or _
              ReportType.StudentAchievement Or _
              ReportType.DetailedItemAnalysisGrade Or _
              ReportType.ItemAnalysisGraph Or _
              ReportType.CondensedItemAnalysis Or _
              ReportType.TestItemStatistics
    ''' <summary>
    ''' Sums to 28544 and shares the 128, 256 and 512 bits with AllTest.
    ''' </summary>
    AllSurvey = ReportType.DetailedItemAnalysisSurvey Or _
                ReportType.ItemAnalysisGraph Or _
                ReportType.CondensedItemAnalysis Or _
                ReportType.BasicItemAnalysis Or _
                ReportType.ItemStatistics Or _
                ReportType.QuestionMean Or _
                ReportType.AnalysisGroup
    ''' <summary>
    ''' Overlapping bits count once, so All is 32767, with every bit from 1 through 16384 set.
    ''' </summary>
    All = ReportType.AllTest Or ReportType.AllSurvey Or ReportType.AnalysisGroup
End Enum
