' Builds an Excel workbook of analysis reports from a database and an answer key, and saves it to
' a file. Export opens an OLE DB connection, fills a data sheet through BuildDataSheet, then adds
' one sheet for each requested ReportType flag through the matching Export* method. It hides the
' data sheet, locks formulas on the other sheets and saves the workbook. Colors are exposed both
' as Color and as OLE integers, and six of them are written into the workbook palette. Errors go
' to basError.HandleError with the object given to SetError, so SetError should be called before
' Export for the caller to receive them.
Imports System.Data.OleDb
Imports System.Drawing
Imports Syncfusion.XlsIO

<ComClass(Excel11.ClassId, Excel11.InterfaceId, Excel11.EventsId)> _
Partial Public Class Excel11

    ''' <summary>
    ''' These identifiers feed the ComClass attribute above and fix the COM identity of the class,
    ''' its interface and its events interface, so changing any of them changes what COM clients
    ''' bind to.
    ''' </summary>
    Public Shadows Const ClassId = "20DB317D-FF78-4036-B02A-9807597CED37"
    Public Shadows Const InterfaceId = "681E866F-6ED3-4EE2-A63A-F9084E33A603"
    Public Shadows Const EventsId = "919283DD-E25D-4956-804E-DB3D2AD200C2"

    ''' <summary>
    ''' These are backing fields for the Color properties below. Each color can be set either
    ''' directly or through its OLE integer twin, and both views read and write the same field.
    ''' </summary>
    Private _HeaderBackgroundColor As Color
    Private _AnswerListColor As Color
    Private _TitleBackgroundColor As Color
    Private _GreenColor As Color
    Private _RedColor As Color
    Private _YellowColor As Color
    Private _BarGreenColor As Color
    Private _BarRedColor As Color
    Private _BarYellowColor As Color
    ''' <summary>
    ''' Export overwrites this from the answer key type, so a value set through IsTest before Export
    ''' does not survive the call.
    ''' </summary>
    Private _IsTest As Boolean

    Public Property PartitionFactor As Integer
        Get
            Return _PartitionFactor
        End Get

        Set(value As Integer)
            ' The value is clamped to 0 through 50, so setting 75 stores 50 and setting -3 stores
            ' 0.
            _PartitionFactor = Math.Max(0, Math.Min(50, value))
        End Set
    End Property

    ''' <summary>
    ''' This is an OLE integer view of HeaderBackgroundColor, converted through ColorTranslator in
    ''' both directions, so a COM client can set the color without System.Drawing.Color. The other
    ''' *OleColor properties follow the same pattern.
    ''' </summary>
    Public Property HeaderBackgroundOleColor As Integer
        Get
            Return ColorTranslator.ToOle(HeaderBackgroundColor)
        End Get
        Set(value As Integer)
            HeaderBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property HeaderBackgroundColor As Color
        Get
            Return _HeaderBackgroundColor
        End Get
        Set(value As Color)
            _HeaderBackgroundColor = value
        End Set
    End Property

    Public Property AnswerListOleColor As Integer
        Get
            Return ColorTranslator.ToOle(AnswerListColor)
        End Get
        Set(value As Integer)
            AnswerListColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property AnswerListColor As Color
        Get
            Return _AnswerListColor
        End Get
        Set(value As Color)
            _AnswerListColor = value
        End Set
    End Property

    Public Property TitleBackgroundOleColor As Integer
        Get
            Return ColorTranslator.ToOle(TitleBackgroundColor)
        End Get
        Set(value As Integer)
            TitleBackgroundColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property TitleBackgroundColor As Color
        Get
            Return _TitleBackgroundColor
        End Get
        Set(value As Color)
            _TitleBackgroundColor = value
        End Set
    End Property

    Public Property GreenOleColor As Integer
        Get
            Return ColorTranslator.ToOle(GreenColor)
        End Get
        Set(value As Integer)
            GreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property GreenColor As Color
        Get
            Return _GreenColor
        End Get
        Set(value As Color)
            _GreenColor = value
        End Set
    End Property

    Public Property RedOleColor As Integer
        Get
            Return ColorTranslator.ToOle(RedColor)
        End Get
        Set(value As Integer)
            RedColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property RedColor As Color
        Get
            Return _RedColor
        End Get
        Set(value As Color)
            _RedColor = value
        End Set
    End Property

    Public Property YellowOleColor As Integer
        Get
            Return ColorTranslator.ToOle(YellowColor)
        End Get
        Set(value As Integer)
            YellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property YellowColor As Color
        Get
            Return _YellowColor
        End Get
        Set(value As Color)
            _YellowColor = value
        End Set
    End Property

    Public Property BarGreenOleColor As Integer
        Get
            Return ColorTranslator.ToOle(BarGreenColor)
        End Get
        Set(value As Integer)
            BarGreenColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarGreenColor As Color
        Get
            Return _BarGreenColor
        End Get
        Set(value As Color)
            _BarGreenColor = value
        End Set
    End Property

    Public Property BarRedOleColor As Integer
        Get
            Return ColorTranslator.ToOle(BarRedColor)
        End Get
        Set(value As Integer)
            BarRedColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarRedColor As Color
        Get
            Return _BarRedColor
        End Get
        Set(value As Color)
            _BarRedColor = value
        End Set
    End Property

    Public Property BarYellowOleColor As Integer
        Get
            Return ColorTranslator.ToOle(BarYellowColor)
        End Get
        Set(value As Integer)
            BarYellowColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Public Property BarYellowColor As Color
        Get
            Return _BarYellowColor
        End Get
        Set(value As Color)
            _BarYellowColor = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain pass-through to its backing field, with no validation or defaulting.
    ''' </summary>
    Public Property ZalbevioTagline As String
        Get
            Return _ZalbevioTagline
        End Get
        Set(value As String)
            _ZalbevioTagline = value
        End Set
    End Property

    ''' <summary>
    ''' This holds a string and does no checking. Export takes its connection string as a parameter
    ''' rather than reading this property.
    ''' </summary>
    Public Property DataSet As String
        Get
            Return _DataSet
        End Get
        Set(value As String)
            _DataSet = value
        End Set
    End Property

    ''' <summary>
    ''' This is true unless the answer key type is SextantNotGraded. It decides which fixed report
    ''' set replaces ReportType.All in Export.
    ''' </summary>
    Public Property IsTest As Boolean
        Get
            Return _IsTest
        End Get
        Set
            _IsTest = Value
        End Set
    End Property

    ''' <summary>
    ''' Enum values are scanned in the order GetEnumValues returns them, which is sorted by value,
    ''' and the first whose name contains the number's decimal text is returned. The match is on a
    ''' substring, so 1 would also match a name containing 12. None is returned when nothing matches
    ''' or when an exception is reported.
    ''' </summary>
    Public Function GetReportTypeByNumber(iReportNumber As Integer) As ReportType
        Try
            For Each rptOption As ReportType In GetType(ReportType).GetEnumValues
                If rptOption.ToString.Contains(iReportNumber.ToString) Then
                    Return rptOption
                End If
            Next
        Catch ex As Exception
            ' The error object set by SetError receives the current line number, the exception
            ' message, an Assembly.Method label and code 9000. The exception is not rethrown.
            basError.HandleError(oError, New StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, _
                Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
        End Try
        Return ReportType.None
    End Function

    ''' <summary>
    ''' The caller's error object is stored in the shared oError field, which every HandleError call
    ''' in this class receives. Call this before Export to receive error details.
    ''' </summary>
    Public Function SetError(ByRef oErr As Object) As Boolean
        Try
            oError = oErr                                         ' Set error value for return to caller 
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function Export(ByVal eReportTypes As ReportType, ByVal sFileName As String, ByVal sConnection As String, ByVal sAnswerKeyFile As String) As Boolean
        Try
            ' The answer key is built with the two key values from GCSerialNumberKey and
            ' GCAuthenticationCodeKey and then loaded from the file. Any failure here, or in the
            ' overload it delegates to, ends as False.
            Dim oAnswerKey As New AnswerKey.Key(GCSerialNumberKey(), GCAuthenticationCodeKey())
            oAnswerKey.Load(sAnswerKeyFile)
            Return Export(eReportTypes, sFileName, sConnection, oAnswerKey)
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, _
                Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This overload does the actual export and returns True on success. On failure it returns
    ''' False after HandleError, and the connection is closed in Finally on both paths.
    ''' </summary>
    Public Function Export(ByVal eReportTypes As ReportType, ByVal sFileName As String, ByVal sConnection As String, ByRef oAnswerKey As AnswerKey.Key) As Boolean
        Dim oConnData As OleDbConnection = Nothing
        Try
            oConnData = New OleDbConnection(sConnection)
            oConnData.Open()
            ' IsTest and _NumSubtests are set before any sheet is built, so the sheet builders
            ' called below run after they are set.
            IsTest = (oAnswerKey.Type <> AnswerKey.Key.RQSReportType.SextantNotGraded)
            _NumSubtests = oAnswerKey.Objectives.Count

            Using oExcelEngine As New ExcelEngine
                Dim oApplication As IApplication = oExcelEngine.Excel
                oApplication.DefaultVersion = ExcelVersion.Excel2010
                ' Create(1) starts the workbook with one sheet at index 0. The data sheet created
                ' next therefore sits at index 1, and Remove(0) later drops the initial sheet.
                Dim oBook As IWorkbook = oApplication.Workbooks.Create(1)
                oBook.CalculationOptions.CalculationMode = ExcelCalculationMode.Automatic
                ' The configured colors are written into fixed palette slots before any sheet is
                ' built.
                oBook.SetPaletteColor(18, GreenColor)
                oBook.SetPaletteColor(19, YellowColor)
                oBook.SetPaletteColor(20, RedColor)
                oBook.SetPaletteColor(28, BarGreenColor)
                oBook.SetPaletteColor(29, BarYellowColor)
                oBook.SetPaletteColor(30, BarRedColor)

                Dim oSheet As IWorksheet = oBook.Worksheets.Create

                BuildDataSheet(oSheet, oConnData, oAnswerKey)

                ' A request that contains every All bit is replaced by one of two fixed flag sets,
                ' chosen by IsTest, so graded and ungraded keys get different report lists.
                If (eReportTypes And ReportType.All) = ReportType.All Then
                    If IsTest Then
                        eReportTypes = CType(5119, ReportType)
                    Else
                        eReportTypes = CType(28544, ReportType)
                    End If
                End If

                ' Sheets appear in the order of these checks, not in flag order. Each builder
                ' writes into a sheet just appended at the end, so when it returns False,
                ' Remove(Count - 1) discards exactly that sheet.
                Dim oNewSheet As IWorksheet
                If eReportTypes.HasFlag(ReportType.StudentStats) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportStudentStatistics(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.ClassFrequency) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportFrequencyDistribution(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.TestStatistics) Then
                    oNewSheet = oBook.Worksheets.Create
                    ' This is the only builder that also receives the open connection.
                    If Not ExportTestStatistics(oNewSheet, oConnData, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.StudentResponse) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportStudentResponse(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.Condensedtest) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportCondensedTest(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.LearningObjectives) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportLearningObjective(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.StudentAchievement) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportStudentAchievement(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.DetailedItemAnalysisGrade) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportDetailedItemAnalysis(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.ItemAnalysisGraph) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportItemAnalysisGraph(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.CondensedItemAnalysis) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportCondensedItemAnalysis(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.BasicItemAnalysis) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportBasicItemAnalysis(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.ItemStatistics) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportItemStatistics(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.TestItemStatistics) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportTestItemStatistics(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.QuestionMean) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportQuestionMean(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                If eReportTypes.HasFlag(ReportType.AnalysisGroup) Then
                    oNewSheet = oBook.Worksheets.Create
                    If Not ExportAnalysisGroup(oNewSheet, oAnswerKey) Then oBook.Worksheets.Remove(oBook.Worksheets.Count - 1)
                End If
                ' Removing index 0 drops the initial sheet from Create(1). After this the data
                ' sheet is first in the workbook.
                oBook.Worksheets.Remove(0)

                ' The data sheet is hidden but kept in the workbook, and it is skipped by
                ' LockFormulas.
                oSheet.Visibility = WorksheetVisibility.Hidden
                For Each otherSheet As IWorksheet In oBook.Worksheets
                    If otherSheet IsNot oSheet Then
                        LockFormulas(otherSheet)
                    End If
                Next

                ' The workbook is saved while still inside the Using block, before the ExcelEngine
                ' is disposed.
                oBook.SaveAs(sFileName)

                oBook.Close()

            End Using
            ' This sets the return value, and control then reaches Return True after Finally
            ' closes the connection.
            Export = True

        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, _
                Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        Finally
            If oConnData IsNot Nothing Then oConnData.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A value counts as a number only if IsNumeric accepts it and it contains no parenthesis. So
    ''' "12" returns True, while "(12)" returns False whatever IsNumeric says about it.
    ''' </summary>
    Private Function IsNumberIntended(ByVal sValue As String) As Boolean
        Try
            If IsNumeric(sValue) AndAlso Not sValue.Contains("(") AndAlso Not sValue.Contains(")") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
