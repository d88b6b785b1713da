' Exposes to COM clients a class that turns scored results, read through an OLE DB connection,
' into a multi-sheet Excel workbook built with Syncfusion XlsIO. Callers set colours and IsTest,
' and may store an error object through SetError, before calling Export with a flag set of report
' types. Export loads shared inputs once: the subtest count, question data, answer key and
' benchmarks. It then hands them to one exporter per selected flag, and each exporter fills a
' freshly created worksheet. The other functions map report types to display names, flag masks and
' lookups by number. Exceptions in them are passed to HandleError together with the stored error
' object, and a neutral value (empty string, 0, None or False) is returned instead of throwing.
Imports System.Data.OleDb 'added for OleDB connection
Imports System.Text.RegularExpressions
Imports Zalbevio.Remark.AnswerKey
Imports Syncfusion.XlsIO
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

<ComClass("3FC12C77-6FDF-474B-8D44-3999E7B99018", _
"E7F90889-51BA-4E79-A30C-156B7D9347CF", _
"52B48C8B-6BC8-48F1-A94D-632945AE4E85")> _
Partial Public Class Excel102

#Region " COM Registration Members "

    ''' <summary>
    ''' These three GUIDs repeat the ones given to the ComClass attribute above and fix the class,
    ''' interface and events identities COM sees. Changing one copy without the other, or changing
    ''' them at all, leaves clients registered against the old identities unable to find the class.
    ''' </summary>
    Public Const ClassId As String = "3FC12C77-6FDF-474B-8D44-3999E7B99018"
    Public Const InterfaceId As String = "E7F90889-51BA-4E79-A30C-156B7D9347CF"
    Public Const EventsId As String = "52B48C8B-6BC8-48F1-A94D-632945AE4E85"

#End Region

    'error object for basError
    Dim oError As Object = Nothing

#Region "Public Properties"

    Private _PartitionFactor As Integer


    'Properties to handle color setting
    Private _HeaderBackgroundColor As System.Drawing.Color
    Private _AnswerListColor As System.Drawing.Color
    Private _TitleBackgroundColor As System.Drawing.Color
    Private _GreenColor As System.Drawing.Color
    Private _RedColor As System.Drawing.Color
    Private _YellowColor As System.Drawing.Color
    Private _BarGreenColor As System.Drawing.Color
    Private _BarRedColor As System.Drawing.Color
    Private _BarYellowColor As System.Drawing.Color

    ''' <summary>
    ''' Loaded from the resource when the object is constructed, so the tagline has a value even if
    ''' a caller never assigns ZalbevioTagline.
    ''' </summary>
    Private _ZalbevioTagline As String = My.Resources.ZalbevioTagline
    Private _DataSet As String = "Primary"

    ''' <summary>
    ''' Decides three things: whether Export insists on an answer key, which full set a request for
    ''' All expands to, and which mask the parameterless GetAvailableReports returns. It starts
    ''' False, so a new instance expands All to the survey set until told otherwise.
    ''' </summary>
    Private _IsTest As Boolean
    Private _RespondentAttribute As String
    Private _ContainsExtraCredit As Boolean
    Private _ContainsSubjective As Boolean
    ''' <summary>
    ''' Refreshed near the start of every Export that opens its connection, from the highest subtest
    ''' number in the subtests table. It therefore reflects the most recent export and is zero
    ''' before any export.
    ''' </summary>
    Private _NumSubtests As Integer


    ''' <summary>
    ''' Assigns the default palette through the Color properties, so the OLE properties hand the
    ''' same defaults to COM callers from the start.
    ''' </summary>
    Public Sub New()
        'default colors
        HeaderBackgroundColor = System.Drawing.Color.LightGray
        AnswerListColor = System.Drawing.Color.AliceBlue
        TitleBackgroundColor = System.Drawing.Color.Navy
        GreenColor = System.Drawing.Color.FromArgb(198, 239, 206)
        RedColor = System.Drawing.Color.FromArgb(255, 199, 206)
        YellowColor = System.Drawing.Color.FromArgb(255, 235, 156)
        ' The bar colours begin as darker shades of the green and red cell fills, while bar yellow
        ' starts equal to the yellow fill. They are separate fields, so changing a fill colour
        ' never changes its bar colour.
        BarGreenColor = System.Drawing.Color.FromArgb(155, 200, 89)
        BarRedColor = System.Drawing.Color.FromArgb(200, 80, 77)
        BarYellowColor = System.Drawing.Color.FromArgb(255, 235, 156)
    End Sub


    Public Property PartitionFactor() As Integer
        Get
            Return _PartitionFactor
        End Get
        Set(ByVal value As Integer)
            _PartitionFactor = value
        End Set
    End Property


#Region "Color Properties"

    'To expose color for vb6
    Public Property HeaderBackgroundOleColor() As Integer
        Get
            ' ToOle packs the colour into the integer form COM clients use for colours. The setter
            ' converts back through the Color property, so both views read and write the one
            ' backing field. The same pairing repeats for every colour below.
            Return ColorTranslator.ToOle(HeaderBackgroundColor)
        End Get
        Set(ByVal value As Integer)
            HeaderBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property HeaderBackgroundColor() As System.Drawing.Color
        Get
            Return _HeaderBackgroundColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _HeaderBackgroundColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property AnswerListOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(AnswerListColor)
        End Get
        Set(ByVal value As Integer)
            AnswerListColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property AnswerListColor() As System.Drawing.Color
        Get
            Return _AnswerListColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _AnswerListColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property TitleBackgroundOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(TitleBackgroundColor)
        End Get
        Set(ByVal value As Integer)
            TitleBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property TitleBackgroundColor() As System.Drawing.Color
        Get
            Return _TitleBackgroundColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _TitleBackgroundColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property GreenOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(GreenColor)
        End Get
        Set(ByVal value As Integer)
            GreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property GreenColor() As System.Drawing.Color
        Get
            Return _GreenColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _GreenColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property RedOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(RedColor)
        End Get
        Set(ByVal value As Integer)
            RedColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property RedColor() As System.Drawing.Color
        Get
            Return _RedColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _RedColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property YellowOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(YellowColor)
        End Get
        Set(ByVal value As Integer)
            YellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property YellowColor() As System.Drawing.Color
        Get
            Return _YellowColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _YellowColor = value
        End Set
    End Property

#Region "Bar Color Proprties"

    'To expose color for vb6
    Public Property BarGreenOleColor() As Integer
        Get
            ' Bar colours follow the same OLE/Color pairing as the cell fills but keep their own
            ' backing fields, independent of GreenColor, RedColor and YellowColor.
            Return ColorTranslator.ToOle(BarGreenColor)
        End Get
        Set(ByVal value As Integer)
            BarGreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarGreenColor() As System.Drawing.Color
        Get
            Return _BarGreenColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BarGreenColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property BarRedOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(BarRedColor)
        End Get
        Set(ByVal value As Integer)
            BarRedColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarRedColor() As System.Drawing.Color
        Get
            Return _BarRedColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BarRedColor = value
        End Set
    End Property

    'To expose color for vb6
    Public Property BarYellowOleColor() As Integer
        Get
            Return ColorTranslator.ToOle(BarYellowColor)
        End Get
        Set(ByVal value As Integer)
            BarYellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarYellowColor() As System.Drawing.Color
        Get
            Return _BarYellowColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _BarYellowColor = value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Returns the last value assigned, starting from the resource text loaded when the object was
    ''' constructed.
    ''' </summary>
    Public Property ZalbevioTagline() As String
        Get
            Return _ZalbevioTagline
        End Get
        Set(ByVal value As String)
            _ZalbevioTagline = value
        End Set
    End Property

    Public Property DataSet() As String
        Get
            Return _DataSet
        End Get
        Set(ByVal value As String)
            _DataSet = value
        End Set
    End Property

    Public Property IsTest() As Boolean
        Get
            Return _IsTest
        End Get
        Set(ByVal value As Boolean)
            _IsTest = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the display title for a single report type by passing its number and title resources
    ''' to the two-argument ReportName overload. None is the exception: it has no number resource,
    ''' so its title is used on its own.
    ''' </summary>
    Public Function ReportName(ByVal ReportType As ReportType) As String
        ' If a resource lookup or the overload throws, the error goes to HandleError and the
        ' caller receives String.Empty rather than an exception.
        Try

            Dim strReportName As String = String.Empty

            'Switch for various report types
            Select Case ReportType
                Case Analysis.ReportType.[None]
                    strReportName = My.Resources.ReportTitleNone
                Case Analysis.ReportType.[StudentStats]
                    strReportName = ReportName(My.Resources.ReportNumberStudentStats, My.Resources.ReportTitleStudentStats)
                Case Analysis.ReportType.[ClassFrequency]
                    strReportName = ReportName(My.Resources.ReportNumberClassFreqDistr, My.Resources.ReportTitleClassFreqDistr)
                Case Analysis.ReportType.[TestStatistics]
                    strReportName = ReportName(My.Resources.ReportNumberTestStats, My.Resources.ReportTitleTestStats)
                Case Analysis.ReportType.[StudentResponse]
                    strReportName = ReportName(My.Resources.ReportNumberStudentResponse, My.Resources.ReportTitleStudentResponse)
                Case Analysis.ReportType.[CondensedTest]
                    strReportName = ReportName(My.Resources.ReportNumberCondensedTest, My.Resources.ReportTitleCondensedTest)
                Case Analysis.ReportType.[LearningObjectives]
                    strReportName = ReportName(My.Resources.ReportNumberClassLearningObj, My.Resources.ReportTitleClassLearningObj)
                Case Analysis.ReportType.[StudentAchievement]
                    strReportName = ReportName(My.Resources.ReportNumberStudentAchievement, My.Resources.ReportTitleStudentAchievement)
                Case Analysis.ReportType.[DetailedItemAnalysisGrade]
                    strReportName = ReportName(My.Resources.ReportNumberDetailedItemAnalysisGrade, My.Resources.ReportTitleDetailedItemAnalysis)
                Case Analysis.ReportType.[ItemAnalysisGraph]
                    strReportName = ReportName(My.Resources.ReportNumberItemAnalysisGraph, My.Resources.ReportTitleItemAnalysisGraph)
                Case Analysis.ReportType.[CondensedItemAnalysis]
                    strReportName = ReportName(My.Resources.ReportNumberCondensedItemAnalysis, My.Resources.ReportTitleCondensedItemAnalysis)
                Case Analysis.ReportType.[BasicItemAnalysis]
                    strReportName = ReportName(My.Resources.ReportNumberBasicItemAnalysis, My.Resources.ReportTitleBasicItemAnalysis)
                Case Analysis.ReportType.[ItemStatistics]
                    strReportName = ReportName(My.Resources.ReportNumberItemStatistics, My.Resources.ReportTitleItemStatistics)
                Case Analysis.ReportType.[TestItemStatistics]
                    strReportName = ReportName(My.Resources.ReportNumberTestItemStats, My.Resources.ReportTitleTestItemStats)
                Case Analysis.ReportType.[QuestionMean]
                    strReportName = ReportName(My.Resources.ReportNumberQuestionMean, My.Resources.ReportTitleQuestionMean)
                Case Analysis.ReportType.[AnalysisGroup]
                    strReportName = ReportName(My.Resources.ReportNumberAnalysisGroup, My.Resources.ReportTitleAnalysisGroup)
                Case Analysis.ReportType.[BasicItemAnalysisStatistics]
                    strReportName = ReportName(My.Resources.ReportNumberBasicItemAnalysisStatistics, My.Resources.ReportTitleBasicItemAnalysisStatistics)
                Case Analysis.ReportType.[CondensedItemAnalysisStatistics]
                    strReportName = ReportName(My.Resources.ReportNumberCondensedItemAnalysisStatistics, My.Resources.ReportTitleCondensedItemAnalysisStatistics)
                ' Select Case matches exact values only, so All, or any combination of several
                ' flags, lands here and gets the generic multi-report title instead of one
                ' report's name.
                Case Else
                    strReportName = My.Resources.ReportTitleMulti
            End Select
            Return strReportName

        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            'return empty string
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Hands the All mask back as a plain integer, so COM callers without the enum can pass it
    ''' straight to Export, which then narrows it to the test or survey set.
    ''' </summary>
    Public Function GetAllReports() As Integer
        Try
            'return all reports
            Return ReportType.All
        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            'return 0 for failure
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Uses the instance's current IsTest property. A result of 0 means the helper threw and the
    ''' error was passed to HandleError.
    ''' </summary>
    Public Function GetAvailableReports() As Integer
        Try
            'return available reports based on whether scantron is test
            Return ReturnAvailableReports(IsTest)
        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            'return 0 for failure
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Ignores the IsTest property and asks for the mask matching the supplied flag, so a caller
    ''' can query the other kind of form without changing the instance.
    ''' </summary>
    Public Function GetAvailableReports(ByVal _isTest As Boolean) As Integer
        Try
            'return available reports based on whether scantron is test
            Return ReturnAvailableReports(_isTest)
        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            'return 0 for failure
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Scans the members in the order Enum.GetValues returns them, which is sorted by underlying
    ''' value. It returns the first member whose name contains the decimal text of the number; for
    ''' 5, the first name containing the character 5 wins. When nothing matches, or the scan throws,
    ''' control falls through to the final Return and the result is None.
    ''' </summary>
    Public Function GetReportTypeByNumber(ByVal iReportNumber As Integer) As ReportType

        Try
            'define report type
            Dim eReportType As ReportType

            'loop through enum values
            For Each eReportType In [Enum].GetValues(GetType(ReportType))

                'if number is contained in type name
                If eReportType.ToString.Contains(iReportNumber.ToString) Then
                    ' Returning from inside the loop stops at the first match, so a later member
                    ' whose name also contains those digits is never considered.
                    Return eReportType
                End If
            Next

        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
        End Try

        'return None
        Return ReportType.None

    End Function

    ''' <summary>
    ''' Stores the error object that every later HandleError call in this class receives. Only the
    ''' reference held at call time is kept, so reassigning the caller's variable afterwards has no
    ''' effect here.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        Try
            'set error object
            oError = oErr
            Return True
        Catch ex As Exception
            ' Rethrows unchanged, so a failure here reaches the caller directly instead of going
            ' through an error object that could not be stored.
            Throw
        End Try
    End Function

#Region "Public Main Function"

    ''' <summary>
    ''' Drives the whole export, and a request containing every bit of All is first replaced by
    ''' All_Test or All_Survey according to IsTest. sAnswerKeyFile may be omitted: File.Exists
    ''' returns False for Nothing, which leaves the key unset. For a test, a missing key throws, and
    ''' like any other exception here it ends in HandleError with a False result. The connection is
    ''' closed in Finally whether the export succeeds or fails.
    ''' </summary>
    Public Function Export(ByVal eReportTypes As ReportType, ByVal sFileName As String, ByVal sConnection As String, Optional ByVal sAnswerKeyFile As String = Nothing) As Boolean

        ' Declared outside Try so Finally can reach it. It stays Nothing if the constructor
        ' throws, and the check in Finally allows for that.
        Dim cn As OleDbConnection = Nothing

        Try

            'set cn variable
            cn = New OleDbConnection(sConnection)
            ' The connection must be open before the subtest query, question data and benchmarks
            ' are read. It stays open until Finally, because several exporters below query it
            ' directly.
            cn.Open()

            'get number of subtests
            _NumSubtests = CInt(GetObjectFromQuery(cn, "select max(subtest) from subtests"))

            'open connection and retrieve quest data
            Dim lData As List(Of QuestionData) = GetQuestionData(cn)

            'get answer key
            Dim ak As Zalbevio.Remark.AnswerKey.Key = Nothing

            'if file exists
            If System.IO.File.Exists(sAnswerKeyFile) Then

                'set answer key prop for question data
                ak = SetAnswerKeyProperties(lData, sAnswerKeyFile)

            End If

            'if test and no key
            If IsTest AndAlso ak Is Nothing Then

                'throw exception
                Throw New Exception(My.Resources.ExcMissingAK)

            End If

            'get benchmarks
            Dim lBenchmarks As List(Of Tuple(Of Boolean, Double)) = BuildBenchmark(cn)

            'initialize syncfusion engine
            Using xlEngine As New ExcelEngine

                'set xl application and workbook
                Dim xlApp As IApplication = xlEngine.Excel
                ' Setting the default version before the workbook is created makes the new
                ' workbook take that version.
                xlApp.DefaultVersion = ExcelVersion.Excel2010
                ' Created with one sheet that serves only as a placeholder. Report sheets are
                ' appended after it, and it is removed at index 0 once all exporters have run,
                ' before saving.
                Dim xlWorkbook As IWorkbook = xlApp.Workbooks.Create(1)

                'if all
                If (eReportTypes And (ReportType.All)) = ReportType.All Then

                    'set report types based on type of scantron
                    eReportTypes = If(IsTest, ReportType.All_Test, ReportType.All_Survey)

                End If

                ''# top level flags

                'student stats
                Dim xlWorksheet As IWorksheet
                ' Each block appends a sheet at the end, so Worksheets.Count - 1 is the sheet just
                ' created, and it is removed again when its exporter returns False. Sheets appear
                ' in the order of these blocks, whatever the underlying values of the flags.
                If eReportTypes.HasFlag(ReportType.StudentStats) Then

                    'add worksheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Student statistics is one of two exporters that receive the benchmarks; it
                    ' also gets the question data and the connection.
                    If Not ExportStudentStatistics(xlWorksheet, lData, cn, lBenchmarks) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'class frequency dist
                If eReportTypes.HasFlag(ReportType.ClassFrequency) Then

                    'add worksheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Only this exporter receives the answer key, which is Nothing when no key
                    ' file was found, as Export permits when IsTest is False.
                    If Not ExportFrequencyDistribution(xlWorksheet, ak, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'test stats
                If eReportTypes.HasFlag(ReportType.TestStatistics) Then

                    'add worksheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Test statistics, learning objectives and item statistics read only from the
                    ' connection, taking neither the question data nor the key.
                    If Not ExportTestStatistics(xlWorksheet, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'student response
                If eReportTypes.HasFlag(ReportType.StudentResponse) Then

                    'add worksheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportStudentResponse(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'condensed test
                If eReportTypes.HasFlag(ReportType.CondensedTest) Then

                    'add worksheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportCondensedTest(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'learning objectives
                If eReportTypes.HasFlag(ReportType.LearningObjectives) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportLearningObjective(xlWorksheet, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'student achievement
                If eReportTypes.HasFlag(ReportType.StudentAchievement) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Student achievement uses the benchmarks and the connection but not the
                    ' question data.
                    If Not ExportStudentAchievement(xlWorksheet, cn, lBenchmarks) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'detailed item analysis
                If eReportTypes.HasFlag(ReportType.DetailedItemAnalysisGrade) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' The detailed item analysis, item analysis graph, basic item analysis and
                    ' test item statistics work from the loaded question data alone and are not
                    ' given the connection.
                    If Not ExportDetailedItemAnalysis(xlWorksheet, lData) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'item analysis graph
                If eReportTypes.HasFlag(ReportType.ItemAnalysisGraph) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportItemAnalysisGraph(xlWorksheet, lData) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'condensed item analysis
                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysis) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Condensed item analysis and its statistics variant take both the question
                    ' data and the connection, as do the basic statistics, question mean and
                    ' analysis group reports below.
                    If Not ExportCondensedItemAnalysis(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'condensed item analysis statistics
                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysisStatistics) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportCondensedItemAnalysisStatistics(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'item analysis
                If eReportTypes.HasFlag(ReportType.BasicItemAnalysis) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportBasicItemAnalysis(xlWorksheet, lData) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'basic item analysis statistics
                If eReportTypes.HasFlag(ReportType.BasicItemAnalysisStatistics) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportBasicItemAnalysisWithStatistics(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'item statistics
                If eReportTypes.HasFlag(ReportType.ItemStatistics) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportItemStatistics(xlWorksheet, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'test item statistics
                If eReportTypes.HasFlag(ReportType.TestItemStatistics) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportTestItemStatistics(xlWorksheet, lData) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'question mean
                If eReportTypes.HasFlag(ReportType.QuestionMean) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    If Not ExportQuestionMean(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'analysis group
                If eReportTypes.HasFlag(ReportType.AnalysisGroup) Then

                    'add work sheet
                    xlWorksheet = xlWorkbook.Worksheets.Create()

                    ' Analysis group is the last sheet added. If the placeholder removal or the
                    ' save that follows throws, control still reaches the Catch and Export returns
                    ' False.
                    If Not ExportAnalysisGroup(xlWorksheet, lData, cn) Then xlWorkbook.Worksheets.Remove(xlWorkbook.Worksheets.Count - 1)

                End If

                'remove first worksheet
                xlWorkbook.Worksheets.Remove(0)

                'save as xlsx file
                xlWorkbook.SaveAs(sFileName, ExcelSaveType.SaveAsXLS)

                'close workbook and file
                xlWorkbook.Close()

            End Using

            'return true for success
            Return True

        Catch ex As Exception
            'call error handler
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            'return 
            Return False
        Finally
            ' Runs on success and failure alike. By this point the Using block has already
            ' disposed the engine, and cn is only closed if its construction succeeded.
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Function

#End Region

End Class
