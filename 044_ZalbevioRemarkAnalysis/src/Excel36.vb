' Builds an Excel workbook of analysis reports for a COM caller, using statistics, a response
' definition and preferences supplied once through Initialize. Initialize stores these objects in
' fields, reads the preferences, derives the number formats and then sets bInitialized.
' ReportName, GetAvailableReports and Export each refuse to work until that flag is set.
' GetAvailableReports returns an OR-combined set of ReportType flags chosen by IsTest and the
' version type, and Export takes such a set, fills one worksheet per flag through the per-report
' export functions and saves the workbook. Errors in these methods go to basError.HandleError with
' the stored error object, and the method returns an empty or False value instead.
#Region " Imports "

Imports System.IO
Imports System.Runtime.InteropServices
Imports Syncfusion.XlsIO
Imports Scripting
Imports System.Threading
Imports System.Globalization
Imports System.Reflection
Imports Zalbevio.Remark.Analysis.Definition.Interop

#End Region ' Imports

''' <summary>
''' Main Class for Exporting REMARK form data to Excel
''' </summary>
<ComClass(Excel36.ClassId, Excel36.InterfaceId, Excel36.EventsId)>
Partial Public Class Excel36

#Region " Constants "

    ''' <summary>
    ''' COM class identifier passed to the ComClass attribute above; it, InterfaceId and EventsId
    ''' must stay fixed, or existing COM clients registered against them no longer find this class.
    ''' </summary>
    Public Const ClassId As String = "e19d4767-fc92-447a-87b5-cb49ca27b7f8"
    ''' <summary>
    ''' COM interface identifier for the same ComClass attribute.
    ''' </summary>
    Public Const InterfaceId As String = "dbb3fd69-f946-4273-8320-d75b7131d751"
    ''' <summary>
    ''' COM events identifier for the same ComClass attribute.
    ''' </summary>
    Public Const EventsId As String = "707aad8c-b80a-4561-9678-cc791e399f24"

    ''' <summary>
    ''' Friend scope makes these two values visible throughout the assembly but not to COM clients.
    ''' </summary>
    Friend Const RQSInvalidValue As Integer = -999
    Friend Const RQSClassAverage As Integer = -998

    ''' <summary>
    ''' Key names for entries in the Preferences dictionary given to Initialize.
    ''' </summary>
    Friend Const PreferenceUserDecimalPlacesExcel As String = "PreferenceUserDecimalPlacesExcel"
    Friend Const PreferenceUserPartitionFactor As String = "PreferenceUserPartitionFactor"
    Friend Const PreferenceUserIDDelimiter As String = "PreferenceUserIDDelimiter"
    Friend Const PreferenceUserPartiallyCorrectCategory As String = "PreferenceUserPartiallyCorrectCategory"

#End Region ' Constants

#Region " Enumerations "

#End Region ' Enumerations

#Region " Data Members "

    ''' <summary>
    ''' Set from the Err argument of Initialize and passed as the first argument to every
    ''' basError.HandleError call. Before Initialize it is Nothing, which is what ReportName,
    ''' GetAvailableReports or Export pass if they fail on the not-initialized check.
    ''' </summary>
    Private oError As Object = Nothing ' Error Buffer

    ''' <summary>
    ''' Starting values held until ReadPreferencesAndSettings runs inside Initialize.
    ''' </summary>
    Private iPartitionFactor As Integer = 27

    ''' <summary>
    ''' Read by Initialize when it builds the number formats below, so it must hold its final value
    ''' before those lines run.
    ''' </summary>
    Private iDecimalPlaces As Integer = 2
    Private sIDDelimiter As String = " "
    Private bTreatPartialCreditAsIncorrect As Boolean = True

    ''' <summary>
    ''' These three start empty and are filled only by Initialize, after the preferences are read.
    ''' </summary>
    Private PercentNumberFormat As String = String.Empty
    Private DecimalNumberFormat As String = String.Empty
    Private GeneralNumberFormat As String = String.Empty

    ' Data accessed by reports 
    Private oResponses As Object = Nothing

    ''' <summary>
    ''' Statistics object stored by Initialize; Initialize rejects Nothing for it, so it is set once
    ''' initialization succeeds.
    ''' </summary>
    Private oStats As RQSStats107.clsRQSGroupsStats = Nothing
    ''' <summary>
    ''' Response definition stored by Initialize. GetAvailableReports and Export read its version
    ''' type, and Export clears its Questions.VersionID after a successful save.
    ''' </summary>
    Private oRDD As Key = Nothing

    ''' <summary>
    ''' Set to True only as the last step of Initialize, so a call that throws part way does not
    ''' mark a fresh instance as ready.
    ''' </summary>
    Private bInitialized As Boolean

#End Region ' Data Members

#Region " Report Settings"
    ''' <summary>
    ''' Thousands-grouped whole-number pattern; Initialize appends the decimal part to it to form
    ''' DecimalNumberFormat.
    ''' </summary>
    Private Const WholeNumberFormat As String = "#,##0"
#Region " ReportAlterations "

    ''' <summary>
    ''' Each Ole property reads and writes the same backing colour as its Color twin, converted with
    ''' ColorTranslator, so COM clients can pass a plain integer. The OLE value drops alpha and
    ''' packs red, green and blue as R + G*256 + B*65536; for the default GreenColor 198, 239, 206
    ''' that gives 198 + 61184 + 13500416 = 13561798.
    ''' </summary>
    Public Property HeaderBackgroundOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.HeaderBackgroundColor)
        End Get
        Set(value As Integer)
            ' FromOle turns the integer back into a Color, so a value set here is what
            ' HeaderBackgroundColor returns afterwards.
            Me.HeaderBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default header fill used until a caller sets either header property.
    ''' </summary>
    Private _HeaderBackgroundColor As Color = Color.LightGray

    Public Property HeaderBackgroundColor As Color
        Get
            Return _HeaderBackgroundColor
        End Get
        Set(value As Color)
            _HeaderBackgroundColor = value
        End Set
    End Property

#Region " ReportAlterations"
    ''' <summary>
    ''' OLE integer view of AnswerListColor, converted both ways with ColorTranslator.
    ''' </summary>
    Public Property AnswerListOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.AnswerListColor)
        End Get
        Set(value As Integer)
            Me.AnswerListColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default answer-list fill used until a caller sets either answer-list property.
    ''' </summary>
    Private _AnswerListColor As Color = Color.AliceBlue

    Public Property AnswerListColor As Color
        Get
            Return _AnswerListColor
        End Get
        Set(value As Color)
            _AnswerListColor = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' OLE integer view of TitleBackgroundColor.
    ''' </summary>
    Public Property TitleBackgroundOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.TitleBackgroundColor)
        End Get
        Set(value As Integer)
            Me.TitleBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default title fill used until a caller sets either title property.
    ''' </summary>
    Private _TitleBackgroundColor As Color = Color.Navy

    Public Property TitleBackgroundColor As Color
        Get
            Return _TitleBackgroundColor
        End Get
        Set(value As Color)
            _TitleBackgroundColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of GreenColor.
    ''' </summary>
    Public Property GreenOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.GreenColor)
        End Get
        Set(value As Integer)
            Me.GreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default green fill, given as explicit RGB components rather than a named colour.
    ''' </summary>
    Private _GreenColor As Color = Color.FromArgb(198, 239, 206)

    Public Property GreenColor As Color
        Get
            Return _GreenColor
        End Get
        Set(value As Color)
            _GreenColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of RedColor.
    ''' </summary>
    Public Property RedOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.RedColor)
        End Get
        Set(value As Integer)
            Me.RedColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default red fill, in explicit RGB components.
    ''' </summary>
    Private _RedColor As Color = Color.FromArgb(255, 199, 206)

    Public Property RedColor As Color
        Get
            Return _RedColor
        End Get
        Set(value As Color)
            _RedColor = value
        End Set
    End Property

    ''' <summary>
    ''' Despite its name, this is the OLE integer view of BrownColor, reading and writing the same
    ''' backing field.
    ''' </summary>
    Public Property BrownColorColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.BrownColor)
        End Get
        Set(value As Integer)
            Me.BrownColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default brown fill, in explicit RGB components.
    ''' </summary>
    Private _BrownColor As Color = Color.FromArgb(255, 192, 128)

    Public Property BrownColor As Color
        Get
            Return _BrownColor
        End Get
        Set(value As Color)
            _BrownColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of YellowColor.
    ''' </summary>
    Public Property YellowOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.YellowColor)
        End Get
        Set(value As Integer)
            Me.YellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default yellow fill; it has the same RGB components as the default BarYellowColor, but the
    ''' two are separate fields and change independently.
    ''' </summary>
    Private _YellowColor As Color = Color.FromArgb(255, 235, 156)

    Public Property YellowColor As Color
        Get
            Return _YellowColor
        End Get
        Set(value As Color)
            _YellowColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of BarGreenColor.
    ''' </summary>
    Public Property BarGreenOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.BarGreenColor)
        End Get
        Set(value As Integer)
            Me.BarGreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default green used for bars, distinct from the lighter GreenColor fill.
    ''' </summary>
    Private _BarGreenColor As Color = Color.FromArgb(155, 200, 89)

    Public Property BarGreenColor As Color
        Get
            Return _BarGreenColor
        End Get
        Set(value As Color)
            _BarGreenColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of BarRedColor.
    ''' </summary>
    Public Property BarRedOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.BarRedColor)
        End Get
        Set(value As Integer)
            Me.BarRedColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default red used for bars, distinct from the lighter RedColor fill.
    ''' </summary>
    Private _BarRedColor As Color = Color.FromArgb(200, 80, 77)

    Public Property BarRedColor As Color
        Get
            Return _BarRedColor
        End Get
        Set(value As Color)
            _BarRedColor = value
        End Set
    End Property

    ''' <summary>
    ''' OLE integer view of BarYellowColor.
    ''' </summary>
    Public Property BarYellowOleColor As Integer
        Get
            Return ColorTranslator.ToOle(Me.BarYellowColor)
        End Get
        Set(value As Integer)
            Me.BarYellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property
    ''' <summary>
    ''' Default yellow used for bars.
    ''' </summary>
    Private _BarYellowColor As Color = Color.FromArgb(255, 235, 156)

    Public Property BarYellowColor As Color
        Get
            Return _BarYellowColor
        End Get
        Set(value As Color)
            _BarYellowColor = value
        End Set
    End Property

#End Region
#End Region ' Report Settings

#Region " Public Methods "

    ''' <summary>
    ''' method to retrieve report name from the report type
    ''' </summary>
    ''' <param name="ReportType"></param>
    ''' <returns>Worksheet name for the report. Empty string if ReportType is invalid</returns>
    Public Function ReportName(ReportType As ReportType) As String

        ' Any exception, including the not-initialized one, is reported through HandleError, and
        ' the function then returns String.Empty from its last line.
        Try

            If Not bInitialized Then Throw New Exception(My.Resources.ExceptionNotInitialized)

            ' Select Case matches exact values only, so a combination of flags, or a value not
            ' listed, such as All or Objetivo, falls through to Case Else and gets the
            ' multi-report title.
            Select Case ReportType

                ' None is the only case that returns a title directly; every other listed case
                ' builds the name from a report number and a title through the two-string
                ' ReportName overload.
                Case ReportType.None : Return My.Resources.ReportTitleNone
                Case ReportType.StudentStats : Return ReportName(My.Resources.ReportNumberStudentStats, My.Resources.ReportTitleStudentStats)
                Case ReportType.ClassFrequency : Return ReportName(My.Resources.ReportNumberClassFreqDistr, My.Resources.ReportTitleClassFreqDistr)
                Case ReportType.TestStatistics : Return ReportName(My.Resources.ReportNumberTestStats, My.Resources.ReportTitleTestStats)
                Case ReportType.StudentResponse : Return ReportName(My.Resources.ReportNumberStudentResponse, My.Resources.ReportTitleStudentResponse)
                Case ReportType.CondensedTest : Return ReportName(My.Resources.ReportNumberCondensedTest, My.Resources.ReportTitleCondensedTest)
                Case ReportType.LearningObjectives : Return ReportName(My.Resources.ReportNumberClassLearningObj, My.Resources.ReportTitleClassLearningObj)
                Case ReportType.StudentAchievement : Return ReportName(My.Resources.ReportNumberStudentAchievement, My.Resources.ReportTitleStudentAchievement)
                ' The Grade and Survey variants share one title and differ only in report number,
                ' so their worksheet names stay distinct.
                Case ReportType.DetailedItemAnalysisGrade : Return ReportName(My.Resources.ReportNumberDetailedItemAnalysisGrade, My.Resources.ReportTitleDetailedItemAnalysis)
                Case ReportType.DetailedItemAnalysisSurvey : Return ReportName(My.Resources.ReportNumberDetailedItemAnalysisSurvey, My.Resources.ReportTitleDetailedItemAnalysis)
                Case ReportType.ItemAnalysisGraph : Return ReportName(My.Resources.ReportNumberItemAnalysisGraph, My.Resources.ReportTitleItemAnalysisGraph)
                Case ReportType.CondensedItemAnalysis : Return ReportName(My.Resources.ReportNumberCondensedItemAnalysis, My.Resources.ReportTitleCondensedItemAnalysis)
                Case ReportType.BasicItemAnalysis : Return ReportName(My.Resources.ReportNumberBasicItemAnalysis, My.Resources.ReportTitleBasicItemAnalysis)
                Case ReportType.ItemStatistics : Return ReportName(My.Resources.ReportNumberItemStatistics, My.Resources.ReportTitleItemStatistics)
                Case ReportType.TestItemStatistics : Return ReportName(My.Resources.ReportNumberTestItemStats, My.Resources.ReportTitleTestItemStats)
                Case ReportType.QuestionMean : Return ReportName(My.Resources.ReportNumberQuestionMean, My.Resources.ReportTitleQuestionMean)
                Case ReportType.AnalysisGroup : Return ReportName(My.Resources.ReportNumberAnalysisGroup, My.Resources.ReportTitleAnalysisGroup)
                Case ReportType.BasicItemAnalysisStatistics : Return ReportName(My.Resources.ReportNumberBasicItemAnalysisStatistics, My.Resources.ReportTitleBasicItemAnalysisStatistics)
                Case ReportType.CondensedItemAnalysisStatistics : Return ReportName(My.Resources.ReportNumberCondensedItemAnalysisStatistics, My.Resources.ReportTitleCondensedItemAnalysisStatistics)
                Case ReportType.BallotResults : Return ReportName(My.Resources.ReportNumberBallotResults, My.Resources.ReportTitleBallotResults)
                ' For example, StudentStats Or ClassFrequency is not equal to either single flag,
                ' so it reaches this line.
                Case Else : Return My.Resources.ReportTitleMulti
            End Select

        Catch ex As Exception
            ' Reports the error under the assembly name and this method's name with code 9000;
            ' control then continues to the String.Empty return below.
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString(), String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodBase.GetCurrentMethod().Name), 9000)
        End Try

        ' Reached only after a caught exception, because every Select branch returns.
        Return String.Empty

    End Function ' ReportName
    '=========================================================================================================
    '
    ''' <summary>
    ''' retrieve available reports
    ''' </summary>
    ''' <returns>integer, a combination of all ReportTypes(combined by OR)</returns>
    Public Function GetAvailableReports() As Integer

        ' As in ReportName, a failure, including calling before Initialize, is routed to
        ' HandleError and yields 0, meaning no reports.
        Try

            If Not bInitialized Then Throw New Exception(My.Resources.ExceptionNotInitialized)

            ' Tests get grading reports and everything else gets survey-style reports; the two
            ' sets share only ItemAnalysisGraph and CondensedItemAnalysis.
            If IsTest() Then
                ' For the Advanced version type, StudentResponse is left out; this matches Export,
                ' which skips StudentResponse for Advanced even when it is requested.
                If oRDD.Versions.VersionType = Key.RQSVersionType.Advanced Then
                    ' The flags are OR-combined, so a caller checks one report with (result And
                    ' flag) = flag.
                    Return ReportType.StudentStats Or ReportType.ClassFrequency Or ReportType.TestStatistics Or
                           ReportType.CondensedTest Or ReportType.LearningObjectives Or ReportType.StudentAchievement Or
                           ReportType.DetailedItemAnalysisGrade Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis Or
                           ReportType.TestItemStatistics
                Else
                    ' Same set as the Advanced branch plus StudentResponse, and the same list
                    ' Export uses when it expands All for a test.
                    Return ReportType.StudentStats Or ReportType.ClassFrequency Or ReportType.TestStatistics Or
                           ReportType.StudentResponse Or ReportType.CondensedTest Or ReportType.LearningObjectives Or ReportType.StudentAchievement Or
                           ReportType.DetailedItemAnalysisGrade Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis Or
                           ReportType.TestItemStatistics
                End If

            Else
                ' Non-test set; it is also the list Export uses when it expands All in the
                ' non-test case.
                Return ReportType.DetailedItemAnalysisSurvey Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis Or
                       ReportType.BasicItemAnalysis Or ReportType.ItemStatistics Or ReportType.QuestionMean Or
                       ReportType.AnalysisGroup Or ReportType.BasicItemAnalysisStatistics Or
                       ReportType.CondensedItemAnalysisStatistics Or ReportType.BallotResults
            End If

        Catch ex As Exception
            ' Reports the failure with code 9000; the function then returns 0 below.
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString(), String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodBase.GetCurrentMethod().Name), 9000)
        End Try

        ' Reached only after a caught exception, since every branch above returns.
        Return 0

    End Function ' GetAvailableReports
    '=========================================================================================================
    '
    ''' <summary>
    ''' Initialize the COM interface with data for all reports
    ''' </summary>
    ''' <param name="Stats">sStats data that contains everything the reports need: Stats, Config Rec, Profile Rec</param>
    ''' <param name="RDD">Response Definition for the Form. </param>
    ''' <param name="Preferences">Dictionary that store various preferences, please use PreferenceUser* constants defined above.</param>
    ''' <param name="Responses">All Responses (paged)</param>
    ''' <param name="Err">IErrHandler for the reports to write error to.</param>
    ''' <param name="CultureName">Optional, specifies culture for generating formatted strings.</param>
    Public Sub Initialize(Stats As RQSStats107.clsRQSGroupsStats, RDD As Key, Preferences As Dictionary, Responses As Object, Err As Object, Optional CultureName As String = Nothing)

        ' These checks run before any field is touched, so a rejected call leaves earlier state as
        ' it was. Err is not checked and may be Nothing.
        If Stats Is Nothing Then Throw New ArgumentNullException("Stats")
        If RDD Is Nothing Then Throw New ArgumentNullException("RDD")
        If Preferences Is Nothing Then Throw New ArgumentNullException("Preferences")
        If Responses Is Nothing Then Throw New ArgumentNullException("Responses")

        ' Changes the UI culture of the calling thread, which My.Resources lookups use for report
        ' titles and messages; the change stays on that thread after Initialize returns. An
        ' unknown culture name makes the CultureInfo constructor throw, and that exception reaches
        ' the caller.
        If Not String.IsNullOrWhiteSpace(CultureName) Then Thread.CurrentThread.CurrentUICulture = New CultureInfo(CultureName)

        ' The four objects are kept by reference, and every later report reads them from these
        ' fields.
        Me.oResponses = Responses
        Me.oStats = Stats
        Me.oRDD = RDD
        Me.oError = Err

        ' Reads the Scripting.Dictionary preferences into the settings fields; the formats below
        ' are built from the result.
        ReadPreferencesAndSettings(Preferences)

        ' This must run after ReadPreferencesAndSettings because it depends on iDecimalPlaces.
        ' With 2 decimal places, two HZero characters follow HDot. With 0, HDot is left
        ' out. A negative count makes New String throw, and Initialize has no Try, so that
        ' exception reaches the caller.
        Me.DecimalNumberFormat = WholeNumberFormat & If(Me.iDecimalPlaces = 0, String.Empty, HDot & New String(HZero, Me.iDecimalPlaces))
        ' The percent pattern starts with a single HZero instead of the grouped whole-number part.
        ' With 2 decimal places it is HZero, HDot, two HZero and HPercent; with 0 it is HZero
        ' followed by HPercent.
        Me.PercentNumberFormat = HZero & If(Me.iDecimalPlaces = 0, String.Empty, HDot & New String(HZero, Me.iDecimalPlaces)) & HPercent
        ' General values use the same pattern as decimal values.
        Me.GeneralNumberFormat = Me.DecimalNumberFormat
        ' Set last, so the public methods stop rejecting calls only once every field and format
        ' above is in place.
        Me.bInitialized = True

    End Sub ' Initialize
    '=========================================================================================================
    '
    ''' <summary>
    ''' Export the requested reports to an Excel workbook
    ''' </summary>
    ''' <param name="eReportTypes">Reports to export, combined by OR</param>
    ''' <param name="sFileName">Full path of the workbook to write</param>
    ''' <returns>True on success</returns>
    Public Function Export(eReportTypes As ReportType, sFileName As String) As Boolean

        ' Any exception in the workbook work is passed to HandleError and the function returns
        ' False. The Using block still disposes the engine when that happens.
        Try

            ' Checked first, because the export functions depend on the fields that Initialize
            ' fills.
            If Not bInitialized Then Throw New Exception(My.Resources.ExceptionNotInitialized)

            ' The engine is disposed when the Using block ends, so the workbook must be saved and
            ' closed inside it.
            Using oEngine As New ExcelEngine()

                Dim oApplication As IApplication = oEngine.Excel
                ' Sets the default format for new workbooks; the file itself is written later with
                ' the XLS save type.
                oApplication.DefaultVersion = ExcelVersion.Excel2010
                ' Created with one worksheet, so the workbook is never empty while report sheets
                ' are added; that sheet is removed before saving.
                Dim oWorkbook As IWorkbook = oApplication.Workbooks.Create(1)

                ' Expansion happens only when every bit of All is set. The variable is then
                ' replaced by the full list for the form type, so any other flag passed with All
                ' is discarded; Objetivo is in neither list.
                If (eReportTypes And ReportType.All) = ReportType.All Then
                    ' The test list includes StudentResponse even for the Advanced version type;
                    ' the StudentResponse block below applies the version check.
                    eReportTypes = If(IsTest(),
                                      ReportType.StudentStats Or ReportType.ClassFrequency Or ReportType.TestStatistics Or
                                      ReportType.StudentResponse Or ReportType.CondensedTest Or ReportType.LearningObjectives Or ReportType.StudentAchievement Or
                                      ReportType.DetailedItemAnalysisGrade Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis Or
                                      ReportType.TestItemStatistics,
                                      ReportType.DetailedItemAnalysisSurvey Or ReportType.ItemAnalysisGraph Or ReportType.CondensedItemAnalysis Or
                                      ReportType.BasicItemAnalysis Or ReportType.ItemStatistics Or ReportType.QuestionMean Or
                                      ReportType.AnalysisGroup Or ReportType.BasicItemAnalysisStatistics Or
                                      ReportType.CondensedItemAnalysisStatistics Or ReportType.BallotResults)
                End If

                ' Each block below appends a new sheet, and if the export function returns False
                ' it removes the sheet at Count - 1, which is the one just created. Sheets appear
                ' in the order of these blocks, not in flag order.
                Dim oSheet As IWorksheet

                ' HasFlag is True when all bits of the flag are set in eReportTypes.
                If eReportTypes.HasFlag(ReportType.StudentStats) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportStudentStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.ClassFrequency) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportFrequencyDistribution(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.TestStatistics) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportTestStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                ' Skipped for the Advanced version type even when requested, matching
                ' GetAvailableReports.
                If eReportTypes.HasFlag(ReportType.StudentResponse) AndAlso oRDD.Versions.VersionType <> Key.RQSVersionType.Advanced Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportStudentResponse(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.CondensedTest) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportCondensedTest(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.LearningObjectives) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportLearningObjective(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.StudentAchievement) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportStudentAchievement(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                ' Either the Grade or the Survey flag, or both, produces one detailed item
                ' analysis sheet.
                If eReportTypes.HasFlag(ReportType.DetailedItemAnalysisSurvey) OrElse eReportTypes.HasFlag(ReportType.DetailedItemAnalysisGrade) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportDetailedItemAnalysis(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.ItemAnalysisGraph) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportItemAnalysisGraph(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysis) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportCondensedItemAnalysis(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.BasicItemAnalysis) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportBasicItemAnalysis(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysisStatistics) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportCondensedItemAnalysisStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.BasicItemAnalysisStatistics) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportBasicItemAnalysisWithStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.BallotResults) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportBallotResults(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.ItemStatistics) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportItemStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.TestItemStatistics) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportTestItemStatistics(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.QuestionMean) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportQuestionMean(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                If eReportTypes.HasFlag(ReportType.AnalysisGroup) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportAnalysisGroup(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                ' Objetivo is exported only when the caller sets it directly, since the All
                ' expansion above does not include it.
                If eReportTypes.HasFlag(ReportType.Objetivo) Then
                    oSheet = oWorkbook.Worksheets.Create()
                    If Not ExportObjetivo(oSheet) Then oWorkbook.Worksheets.Remove(oWorkbook.Worksheets.Count - 1)
                End If

                ' remove the initial blank worksheet
                oWorkbook.Worksheets.Remove(0)
                ' Saves with the XLS save type to the path given; a failure here is caught below
                ' and the method returns False.
                oWorkbook.SaveAs(sFileName, ExcelSaveType.SaveAsXLS)
                ' Closed before the Using block disposes the engine.
                oWorkbook.Close()

            End Using

            ' Runs only after a successful save, so on failure the response definition's
            ' Questions.VersionID is left unchanged.
            oRDD.Questions.VersionID = String.Empty
            ' True means the file was written.
            Return True

        Catch ex As Exception
            ' Reports the failure with code 9000; the function then returns False below.
            Call basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString(), String.Concat(Assembly.GetExecutingAssembly().GetName().Name, ".", MethodBase.GetCurrentMethod().Name), 9000)
        End Try

        ' Reached only after a caught exception, since the success path returns True inside the
        ' Try.
        Return False

    End Function ' Export
#End Region ' Public Methods

End Class ' Excel36
