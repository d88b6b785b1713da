' Exports test-analysis reports from an RQS101U.clsRQSReport into an Excel workbook through
' Syncfusion XlsIO, and is exposed to COM by the ComClass attribute. Initialize must be called
' first: it stores the report with its Stats and RDD objects and the error object, reads user
' preferences, and builds the number formats. ReportName, GetAvailableReports and Export each
' raise a not-initialized error until bInitialized is set. Export turns a ReportType flag set into
' one worksheet per selected report by calling a per-report exporter, and drops any sheet whose
' exporter returns False before saving. Every colour can be read and written either as a
' Drawing.Color or as an OLE integer, and both views share one backing field.
Option Explicit On

Imports Zalbevio.Remark.Analysis.CodeForReuse
Imports Syncfusion.XlsIO

<ComClass(Excel30.ClassId, Excel30.InterfaceId, Excel30.EventsId)>
Partial Public Class Excel30
#Region "ClassMembers"
    ''' <summary>
    ''' Fixed GUIDs passed to the ComClass attribute as the class, interface and events identifiers,
    ''' so changing any of them gives the COM class a different identity.
    ''' </summary>
    Public Const ClassId As String = "66F18865-9889-472A-99EF-EE99306F9C4F"
    Public Const InterfaceId As String = "DF641A5D-CA8B-493D-B1DA-2945847B6AC7"
    Public Const EventsId As String = "05F43D1C-75D6-4552-AE11-73EB1C33D322"

    Friend Const RQSClassAverage = -998

    ''' <summary>
    ''' Preference keys that Initialize looks up in RQS.Preferences; when a key is absent, the
    ''' matching field keeps its default below.
    ''' </summary>
    Friend Const PreferenceUserDecimalPlacesExcel As String = "PreferenceUserDecimalPlacesExcel"
    Friend Const PreferenceUserPartitionFactor As String = "PreferenceUserPartitionFactor"
    Friend Const PreferenceUserIDDelimiter As String = "PreferenceUserIDDelimiter"
    Friend Const PreferenceUserPartiallyCorrectCategory As String = "PreferenceUserPartiallyCorrectCategory"

    ''' <summary>
    ''' Error object handed to HandleError by every Catch block. It stays Nothing until Initialize
    ''' stores the caller's object, so a not-initialized error is reported with Nothing.
    ''' </summary>
    Private oError As Object = Nothing
    ''' <summary>
    ''' Defaults used when a preference is missing: 27 for the partition factor, 2 decimal places, a
    ''' single space as the ID delimiter, and partial credit counted as incorrect.
    ''' </summary>
    Private iPartitionFactor As Integer = 27
    Private iDecimalPlaces As Integer = 2
    Private sIDDelimiter As String = " "
    Private bTreatPartialCreditAsIncorrect As Boolean = True
    ''' <summary>
    ''' These formats stay empty until Initialize builds them from iDecimalPlaces;
    ''' GeneralNumberFormat is given the same text as DecimalNumberFormat.
    ''' </summary>
    Private PercentNumberFormat As String = String.Empty
    Private DecimalNumberFormat As String = String.Empty
    Private GeneralNumberFormat As String = String.Empty

    ''' <summary>
    ''' The report source and its Stats and RDD objects are all assigned together in Initialize, and
    ''' bInitialized is the flag the public methods check before they use any of them.
    ''' </summary>
    Private oRQS As RQS101U.clsRQSReport = Nothing
    Private oStats As RQS101U.clsRQSGroupsStats = Nothing
    Private oRDD As RQSRdd100.clsRQSRDD = Nothing
    Private bInitialized As Boolean
#End Region

    ''' <summary>
    ''' Sets the default colours through the properties, so the backing fields are filled the same
    ''' way a caller's assignment would fill them. BarYellowColor starts with the same RGB values as
    ''' YellowColor, but the two remain separate fields.
    ''' </summary>
    Public Sub New()
        HeaderBackgroundColor = Drawing.Color.LightGray
        AnswerListColor = Drawing.Color.AliceBlue
        TitleBackgroundColor = Drawing.Color.Navy
        GreenColor = Drawing.Color.FromArgb(198, 239, 206)
        RedColor = Drawing.Color.FromArgb(255, 199, 206)
        BrownColor = Drawing.Color.FromArgb(255, 192, 128)
        YellowColor = Drawing.Color.FromArgb(255, 235, 156)
        BarGreenColor = Drawing.Color.FromArgb(155, 200, 89)
        BarRedColor = Drawing.Color.FromArgb(200, 80, 77)
        BarYellowColor = Drawing.Color.FromArgb(255, 235, 156)
    End Sub

#Region "Number Formats"
    ''' <summary>
    ''' Whole-number format with a thousands separator and no decimals, fixed regardless of the
    ''' decimal-places preference that shapes DecimalNumberFormat.
    ''' </summary>
    Private Const WholeNumberFormat As String = "#,##0"             'Whole Number - CHG051109011
    Private _HeaderBackgroundColor As Drawing.Color
    Private _AnswerListColor As Drawing.Color
    Private _TitleBackgroundColor As Drawing.Color
    Private _GreenColor As Drawing.Color
    Private _RedColor As Drawing.Color
    Private _BrownColor As Drawing.Color
    Private _YellowColor As Drawing.Color
    Private _BarGreenColor As Drawing.Color
    Private _BarRedColor As Drawing.Color
    Private _BarYellowColor As Drawing.Color
    ''' <summary>
    ''' Each colour has an Integer OLE twin that reads and writes through the Drawing.Color
    ''' property. ToOle packs red into the low byte, then green, then blue, so GreenColor (198, 239,
    ''' 206) reads back as 198 + 239*256 + 206*65536 = 13561798. FromOle of that number gives the
    ''' same RGB values with full alpha.
    ''' </summary>
    Public Property HeaderBackgroundOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(HeaderBackgroundColor)
        End Get
        Set(ByVal value As Integer)
            HeaderBackgroundColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property HeaderBackgroundColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _HeaderBackgroundColor = value
        End Set
        Get
            Return _HeaderBackgroundColor
        End Get
    End Property
    Public Property AnswerListOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(AnswerListColor)
        End Get
        Set(ByVal value As Integer)
            AnswerListColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property AnswerListColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _AnswerListColor = value
        End Set
        Get
            Return _AnswerListColor
        End Get
    End Property
    Public Property TitleBackgroundOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(TitleBackgroundColor)
        End Get
        Set(ByVal value As Integer)
            TitleBackgroundColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property TitleBackgroundColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _TitleBackgroundColor = value
        End Set
        Get
            Return _TitleBackgroundColor
        End Get
    End Property
    Public Property GreenOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(GreenColor)
        End Get
        Set(ByVal value As Integer)
            GreenColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property GreenColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _GreenColor = value
        End Set
        Get
            Return _GreenColor
        End Get
    End Property
    Public Property RedOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(RedColor)
        End Get
        Set(ByVal value As Integer)
            RedColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property RedColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _RedColor = value
        End Set
        Get
            Return _RedColor
        End Get
    End Property
    ''' <summary>
    ''' BrownColorColor is the OLE-integer view of BrownColor and converts the same way as the other
    ''' OLE colour properties.
    ''' </summary>
    Public Property BrownColorColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(BrownColor)
        End Get
        Set(ByVal value As Integer)
            BrownColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property BrownColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _BrownColor = value
        End Set
        Get
            Return _BrownColor
        End Get
    End Property
    Public Property YellowOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(YellowColor)
        End Get
        Set(ByVal value As Integer)
            YellowColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property YellowColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _YellowColor = value
        End Set
        Get
            Return _YellowColor
        End Get
    End Property

    ''' <summary>
    ''' The bar colours form a separate set from the cell colours above, each with its own OLE view;
    ''' changing YellowColor does not change BarYellowColor.
    ''' </summary>
    Public Property BarGreenOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(BarGreenColor)
        End Get
        Set(ByVal value As Integer)
            BarGreenColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property BarGreenColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _BarGreenColor = value
        End Set
        Get
            Return _BarGreenColor
        End Get
    End Property
    Public Property BarRedOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(BarRedColor)
        End Get
        Set(ByVal value As Integer)
            BarRedColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property BarRedColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _BarRedColor = value
        End Set
        Get
            Return _BarRedColor
        End Get
    End Property
    Public Property BarYellowOleColor() As Integer
        Get
            Return System.Drawing.ColorTranslator.ToOle(BarYellowColor)
        End Get
        Set(ByVal value As Integer)
            BarYellowColor = System.Drawing.ColorTranslator.FromOle(value)
        End Set
    End Property
    Public Property BarYellowColor() As Drawing.Color
        Set(ByVal value As Drawing.Color)
            _BarYellowColor = value
        End Set
        Get
            Return _BarYellowColor
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Maps one ReportType value to its display name. Select Case matches by equality, so only a
    ''' single listed flag gets its own name. A combination such as StudentStats Or TestStatistics,
    ''' or the All value, falls to Case Else and returns the multi-report title. None returns its
    ''' title directly, while every other listed case passes a number resource and a title resource
    ''' to the two-argument ReportName overload.
    ''' </summary>
    Public Function ReportName(ReportType As Excel30.ReportType) As String
        Try
            If Not bInitialized Then
                Throw New Exception(My.Resources.ExceptionNotInitialized)
            End If

            Select Case ReportType
                Case Excel30.ReportType.None
                    Return My.Resources.ReportTitleNone
                Case Excel30.ReportType.StudentStats
                    Return ReportName(My.Resources.ReportNumberStudentStats, My.Resources.ReportTitleStudentStats)
                Case Excel30.ReportType.ClassFrequency
                    Return ReportName(My.Resources.ReportNumberClassFreqDistr, My.Resources.ReportTitleClassFreqDistr)
                Case Excel30.ReportType.TestStatistics
                    Return ReportName(My.Resources.ReportNumberTestStats, My.Resources.ReportTitleTestStats)
                Case Excel30.ReportType.StudentResponse
                    Return ReportName(My.Resources.ReportNumberStudentResponse, My.Resources.ReportTitleStudentResponse)
                Case Excel30.ReportType.CondensedTest
                    Return ReportName(My.Resources.ReportNumberCondensedTest, My.Resources.ReportTitleCondensedTest)
                Case Excel30.ReportType.LearningObjectives
                    Return ReportName(My.Resources.ReportNumberClassLearningObj, My.Resources.ReportTitleClassLearningObj)
                Case Excel30.ReportType.StudentAchievement
                    Return ReportName(My.Resources.ReportNumberStudentAchievement, My.Resources.ReportTitleStudentAchievement)
                ' Both detailed item analysis variants share one title resource and differ only in
                ' the number resource passed with it.
                Case Excel30.ReportType.DetailedItemAnalysisGrade
                    Return ReportName(My.Resources.ReportNumberDetailedItemAnalysisGrade, My.Resources.ReportTitleDetailedItemAnalysis)
                Case Excel30.ReportType.DetailedItemAnalysisSurvey
                    Return ReportName(My.Resources.ReportNumberDetailedItemAnalysisSurvey, My.Resources.ReportTitleDetailedItemAnalysis)
                Case Excel30.ReportType.ItemAnalysisGraph
                    Return ReportName(My.Resources.ReportNumberItemAnalysisGraph, My.Resources.ReportTitleItemAnalysisGraph)
                Case Excel30.ReportType.CondensedItemAnalysis
                    Return ReportName(My.Resources.ReportNumberCondensedItemAnalysis, My.Resources.ReportTitleCondensedItemAnalysis)
                Case Excel30.ReportType.BasicItemAnalysis
                    Return ReportName(My.Resources.ReportNumberBasicItemAnalysis, My.Resources.ReportTitleBasicItemAnalysis)
                Case Excel30.ReportType.ItemStatistics
                    Return ReportName(My.Resources.ReportNumberItemStatistics, My.Resources.ReportTitleItemStatistics)
                Case Excel30.ReportType.TestItemStatistics
                    Return ReportName(My.Resources.ReportNumberTestItemStats, My.Resources.ReportTitleTestItemStats)
                Case Excel30.ReportType.QuestionMean
                    Return ReportName(My.Resources.ReportNumberQuestionMean, My.Resources.ReportTitleQuestionMean)
                Case Excel30.ReportType.AnalysisGroup
                    Return ReportName(My.Resources.ReportNumberAnalysisGroup, My.Resources.ReportTitleAnalysisGroup)
                Case Excel30.ReportType.BasicItemAnalysisStatistics
                    Return ReportName(My.Resources.ReportNumberBasicItemAnalysisStatistics, My.Resources.ReportTitleBasicItemAnalysisStatistics)
                Case Excel30.ReportType.CondensedItemAnalysisStatistics
                    Return ReportName(My.Resources.ReportNumberCondensedItemAnalysisStatistics, My.Resources.ReportTitleCondensedItemAnalysisStatistics)
                Case Excel30.ReportType.BallotResults
                    Return ReportName(My.Resources.ReportNumberBallotResults, My.Resources.ReportTitleBallotResults)
                Case Else
                    Return My.Resources.ReportTitleMulti
            End Select

        Catch e As Exception
            ' Any failure, including the not-initialized check, goes to HandleError with the line
            ' number parsed from the exception text, the full text, an Assembly.Method name and
            ' code 9000. The method then returns an empty string instead of throwing.
            HandleError(oError, GetLineNumber(e.ToString), e.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            ReportName = String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Returns a ReportType mask of the reports that can be offered: one fixed mask for tests whose
    ''' RDD version type is advanced, another for other tests, and a third when IsTest is False. On
    ''' any error it returns 0 after HandleError.
    ''' </summary>
    Public Function GetAvailableReports() As Integer
        Try
            If Not bInitialized Then
                Throw New Exception(My.Resources.ExceptionNotInitialized)
            End If
            ' The non-advanced test mask and the non-test mask are the same numbers that Export
            ' substitutes for ReportType.All. Export still uses the non-advanced test mask for
            ' advanced-version tests, so for those tests Export's expansion differs from what this
            ' method returns.
            If IsTest() Then
                If oRDD.Versions.VersionType = RQSRdd100.RQSVersionType.RQSVersionTypeAdvanced Then
                    Return 9975
                Else
                    Return 9983
                End If
            End If
            Return 515840
        Catch e As Exception
            HandleError(oError, GetLineNumber(e.ToString), e.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            GetAvailableReports = 0
        End Try
    End Function
    ''' <summary>
    ''' Must run before any other public method. Unlike them, it has no Try block, so a Nothing RQS
    ''' or a failing preference read throws to the caller. Because bInitialized is set last, such a
    ''' failure leaves the object uninitialized, although fields assigned before the failure keep
    ''' their new values.
    ''' </summary>
    Public Sub Initialize(ByVal RQS As RQS101U.clsRQSReport, Err As Object)

        oRQS = RQS
        oStats = RQS.Stats
        oRDD = RQS.RDD
        oError = Err

        ' Val reads the leading number of the stored text and yields 0 when there is none, so a
        ' non-numeric decimal-places preference produces whole-number formats. The Double result
        ' is converted to Integer on assignment.
        If RQS.Preferences.Exists(PreferenceUserDecimalPlacesExcel) Then iDecimalPlaces = Val(RQS.Preferences(PreferenceUserDecimalPlacesExcel))
        If RQS.Preferences.Exists(PreferenceUserPartitionFactor) Then iPartitionFactor = Val(RQS.Preferences(PreferenceUserPartitionFactor))
        If RQS.Preferences.Exists(PreferenceUserIDDelimiter) Then sIDDelimiter = RQS.Preferences(PreferenceUserIDDelimiter)
        ' Only a stored value equal to 1 sets bTreatPartialCreditAsIncorrect to False. Any other
        ' value, like an absent key, leaves partial credit treated as incorrect.
        If RQS.Preferences.Exists(PreferenceUserPartiallyCorrectCategory) Then bTreatPartialCreditAsIncorrect = (RQS.Preferences(PreferenceUserPartiallyCorrectCategory) <> 1)
        ' With iDecimalPlaces = 2 these lines build "#,##0.00" and "0.00%", and with 0 they build
        ' "#,##0" and "0%". The count must be zero or more, because New String throws on a
        ' negative count and that exception leaves Initialize.
        DecimalNumberFormat = "#,##0" & If(iDecimalPlaces = 0, "", "." & New String("0", iDecimalPlaces))
        PercentNumberFormat = "0" & If(iDecimalPlaces = 0, "", "." & New String("0", iDecimalPlaces)) + "%"
        GeneralNumberFormat = DecimalNumberFormat
        bInitialized = True

    End Sub
    ''' <summary>
    ''' Builds one workbook holding a sheet per selected report and saves it to sFileName. It
    ''' returns True only when every step, including the save, completes. Questions.VersionID is
    ''' cleared only on that successful path, so when an exception reaches the Catch, VersionID
    ''' keeps its current value and the method returns False after HandleError.
    ''' </summary>
    Public Function Export(ByVal eReportTypes As ReportType, ByVal sFileName As String) As Boolean
        Try
            If Not bInitialized Then
                Throw New Exception(My.Resources.ExceptionNotInitialized)
            End If

            Using engine As ExcelEngine = New ExcelEngine
                ' The default version is set before Workbooks.Create so that the new workbook is
                ' created with it. Create(1) starts the workbook with one sheet that serves only
                ' as a placeholder and is removed after all reports are added.
                engine.Excel.DefaultVersion = ExcelVersion.Excel2010
                Dim workbook As IWorkbook = engine.Excel.Workbooks.Create(1)
                ' When every All bit is present, the request is replaced by a fixed mask chosen by
                ' IsTest, and any other bits of the request are dropped. A request that lacks any
                ' All bit is used as given.
                If (eReportTypes And ReportType.All) = ReportType.All Then
                    eReportTypes = CType(If(IsTest(), 9983, 515840), ReportType)
                End If
                Dim worksheet As IWorksheet = Nothing
                ' Each report follows the same steps: append a sheet, let the exporter fill it,
                ' and remove the last sheet, which is the one just appended, when the exporter
                ' returns False. Sheet order in the saved file follows the order of these checks,
                ' not the flag values.
                If eReportTypes.HasFlag(ReportType.StudentStats) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportStudentStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.ClassFrequency) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportFrequencyDistribution(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.TestStatistics) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportTestStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                ' Student responses are skipped for advanced-version RDDs even when the flag is
                ' set, including when All was expanded to the test mask.
                If eReportTypes.HasFlag(ReportType.StudentResponse) AndAlso oRDD.Versions.VersionType <> RQSRdd100.RQSVersionType.RQSVersionTypeAdvanced Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportStudentResponse(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.CondensedTest) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportCondensedTest(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.LearningObjectives) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportLearningObjective(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.StudentAchievement) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportStudentAchievement(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                ' Either detailed item analysis flag, or both together, produce a single sheet
                ' from one ExportDetailedItemAnalysis call.
                If eReportTypes.HasFlag(ReportType.DetailedItemAnalysisSurvey) OrElse eReportTypes.HasFlag(ReportType.DetailedItemAnalysisGrade) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportDetailedItemAnalysis(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.ItemAnalysisGraph) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportItemAnalysisGraph(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysis) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportCondensedItemAnalysis(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.BasicItemAnalysis) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportBasicItemAnalysis(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysisStatistics) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportCondensedItemAnalysisStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.BasicItemAnalysisStatistics) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportBasicItemAnalysisWithStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.BallotResults) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportBallotResults(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.ItemStatistics) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportItemStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.TestItemStatistics) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportTestItemStatistics(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.QuestionMean) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportQuestionMean(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                If eReportTypes.HasFlag(ReportType.AnalysisGroup) Then
                    worksheet = workbook.Worksheets.Create
                    If Not ExportAnalysisGroup(worksheet) Then
                        workbook.Worksheets.Remove(workbook.Worksheets.Count - 1)
                    End If
                End If
                ' Removes the placeholder sheet made by Create(1). It is still at index 0 because
                ' report sheets are always appended after it.
                workbook.Worksheets.Remove(0)

                ' An exception from the save or from any exporter leaves through the Using block,
                ' which disposes the engine, and then reaches the Catch.
                workbook.SaveAs(sFileName, ExcelSaveType.SaveAsXLS)
                workbook.Close()

            End Using

            'Reset VersionID
            oRDD.Questions.VersionID = String.Empty

            Export = True

        Catch e As Exception
            HandleError(oError, GetLineNumber(e.ToString), e.ToString, Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Export = False
        End Try
    End Function
End Class
