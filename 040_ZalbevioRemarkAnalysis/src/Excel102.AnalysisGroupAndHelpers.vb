Imports System.Data.OleDb
Imports Zalbevio.Remark.AnswerKey
Imports System.Text.RegularExpressions
Imports Syncfusion.XlsIO
Imports System.Drawing
Imports System.Reflection
Imports Zalbevio.Remark.AnswerKey.Answers
Imports Zalbevio.Remark.AnswerKey.Question

Partial Public Class Excel102

    ' File-wide error variable.

    ''' <summary>
    ''' This writes one titled table per subtest, numbered 1 to _NumSubtests. When _NumSubtests is
    ''' zero only the sheet title is written. Any failure is logged and returns False.
    ''' </summary>
    Private Function ExportAnalysisGroup(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As OleDbConnection) As Boolean

        Try

            Dim iCurrentRow As Integer = 1
            Dim sTitle As String

            'Add Title, "Analysis Group"
            sTitle = My.Resources.ReportTitleAnalysisGroup
            ' PrintTitle moves iCurrentRow forward by 5. From row 1 the title takes rows 2-3, the
            ' tagline row 4, and the first table starts at row 6.
            PrintTitle(sTitle, iCurrentRow, oSheet, 5)

            'Name first tab
            oSheet.Name = My.Resources.ReportTitleAnalysisGroup

            'For each Subtest
            For iSubtestNumber As Integer = 1 To _NumSubtests

                'Save this row location to apply the border to later
                Dim iStartTable As Integer = iCurrentRow

                Dim odtQuestions As New DataTable
                Dim oCommand As New OleDbDataAdapter("SELECT [Question Name], [Question Text], [Question Low], " _
                                                   & "[Question High], [Question Mean] FROM QuestionStats inner join QuestionSubtests on QuestionStats.[Question ID] = " _
                                                   & "QuestionSubtests.[Question ID] where QuestionStats.[Data Set] = ? and  subtest = " & iSubtestNumber, oConnection)
                ' OleDb binds ? by position, so the parameter name is not used. A Nothing DataSet
                ' is sent as an empty string.
                oCommand.SelectCommand.Parameters.AddWithValue("@DataSet", If(DataSet, String.Empty))
                oCommand.Fill(odtQuestions)

                'Add Table Title (subtest the questions belong to)
                oSheet(iCurrentRow, 1).Text = GetObjectFromQuery(oConnection, "select [subtest name] from subtests where subtest =  " & iSubtestNumber)
                iCurrentRow += 1

                'Add Table Headers
                oSheet(iCurrentRow, 1).Text = My.Resources.Question                           ' Question
                oSheet(iCurrentRow, 1).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(iCurrentRow, 2).Text = My.Resources.Mean                            ' mean
                oSheet(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
                oSheet(iCurrentRow, 3, iCurrentRow, 5).Merge()
                oSheet(iCurrentRow, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium) 'outline the headers
                oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = Me.HeaderBackgroundColor

                For Each currentRow As DataRow In odtQuestions.Rows

                    Dim sKeyColumnValue As String = currentRow(0).ToString

                    ' Questions are matched by name, from the first selected column, not by ID.
                    Dim oQuestion As QuestionData = oQuestions.FirstOrDefault(Function(x) x.QuestionName = sKeyColumnValue)

                    iCurrentRow += 1

                    'Add Table Data
                    oSheet(iCurrentRow, 1).Text = If(CStr(currentRow(1)) = String.Empty, currentRow(0), currentRow(1))      'Question Text, but if empty set to question name
                    oSheet(iCurrentRow, 1).VerticalAlignment = ExcelVAlign.VAlignCenter                  'Align cell to center
                    ' A stored -999 mean is written as 0. The row value itself is changed, so the
                    ' percentage below also uses 0.
                    If (CDbl(currentRow(4)) = -999) Then
                        currentRow(4) = 0
                    End If
                    oSheet(iCurrentRow, 2).Number = currentRow(4)                               'mean
                    oSheet(iCurrentRow, 2).NumberFormat = My.Resources.NumberFormatDecimal     'mean to 2 decimal places
                    oSheet(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter      'align mean value to center
                    oSheet(iCurrentRow, 2).VerticalAlignment = ExcelVAlign.VAlignCenter

                    'Create databar
                    oSheet(iCurrentRow, 3, iCurrentRow, 5).BorderAround(ExcelLineStyle.Thin)

                    ' When min equals max the range is zero, so the division is skipped and the
                    ' bar shows empty.
                    If (oQuestion.MinValue = oQuestion.MaxValue) Then
                        oSheet(iCurrentRow, 4).Number = 0
                    Else
                        ' This scales the mean onto the 0-100 range the data bar expects. For
                        ' example, mean 3.5 with min 1 and max 5 gives (3.5 - 1) / 4 * 100 = 62.5.
                        Dim dPercentage As Double = (CDbl(currentRow(4)) - oQuestion.MinValue) / (oQuestion.MaxValue - oQuestion.MinValue) * 100
                        ' This clamps to 0..100 because the bar's end points are fixed at 0 and
                        ' 100.
                        Select Case dPercentage
                            Case Is < 0
                                dPercentage = 0
                            Case Is > 100
                                dPercentage = 100
                            Case Else
                                'pass dPercentage unchanged
                        End Select
                        oSheet(iCurrentRow, 4).Number = dPercentage
                    End If

                    oSheet(iCurrentRow, 3).Number = oQuestion.MinValue
                    oSheet(iCurrentRow, 3).HorizontalAlignment = ExcelHAlign.HAlignRight
                    oSheet(iCurrentRow, 3).VerticalAlignment = ExcelVAlign.VAlignCenter

                    PrintDataBar(oSheet, iCurrentRow, 4)

                    oSheet(iCurrentRow, 5).Number = oQuestion.MaxValue
                    oSheet(iCurrentRow, 5).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    oSheet(iCurrentRow, 5).VerticalAlignment = ExcelVAlign.VAlignCenter

                    ' Shading follows the sheet row number, not the row's place in the table, so a
                    ' table's first data row may or may not be shaded.
                    If iCurrentRow Mod 2 = 0 Then
                        oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = Me.AnswerListColor
                    End If

                Next

                'Format Report
                oSheet.UsedRange.AutofitColumns()
                ' This runs after AutofitColumns, which would otherwise set column 4's width.
                ' Swapping the two lines loses the fixed width.
                oSheet.SetColumnWidth(4, 30) 'Fits the "Mean" on the front page in 2003.

                ' The outline runs from the subtest name row to the last data row.
                oSheet(iStartTable, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium) 'outline the entire table


                'Add 2 blank rows
                iCurrentRow += 2

            Next

            Return True
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                        Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Retrieves question information from the TestDataSet database.
    ''' </summary>
    ''' <param name="oConnection">The database to connect to.</param>
    ''' <returns>A list of questions and all of their information.</returns>
    Private Function GetQuestionData(ByVal oConnection As OleDbConnection) As List(Of QuestionData)
        Try
            Dim odtQuestionData As DataTable
            Dim odaQuestionData As OleDbDataAdapter

            'This sql statement must come in the proper order
            odaQuestionData = New OleDbDataAdapter("SELECT [Question ID], [Question Name], [Question Text], [Question Order], [Number NA], 0, [Question Point Biserial], [Question Mean], 0, [Blank Total], [Multiple Total], [Missing Total], [Number Valid] FROM  QuestionStats WHERE [Data Set] = ? ORDER BY [Question ID]", oConnection)
            odaQuestionData.SelectCommand.Parameters.AddWithValue("@DataSet", If(DataSet, String.Empty))

            Dim oQuestionDataList As New List(Of QuestionData)

            odtQuestionData = New DataTable
            odaQuestionData.Fill(odtQuestionData)

            For Each curRow As DataRow In odtQuestionData.Rows
                ' CInt and CStr throw on DBNull, and that makes the whole function return Nothing.
                oQuestionDataList.Add(New QuestionData(CInt(curRow(0)), CStr(curRow(1)), CStr(curRow(2)), CInt(curRow(3)), CInt(curRow(4)), _
                                                    CInt(curRow(12)), CInt(curRow(9)), CInt(curRow(10)), CInt(curRow(11)), CDbl(curRow(6)), CDbl(curRow(7))))
            Next

            ' This runs one answer query per question.
            For Each oCurrentQuestion As QuestionData In oQuestionDataList
                'Get answers for current question
                Dim odataAnswerValues As New OleDbDataAdapter("SELECT [Answer Value], [Answer Code], [Answer Total], [Answer Percent], " _
                                                            & "[Answer Point Biserial] FROM AnswerItemStats WHERE [Data Set] = ?" _
                                                            & " AND [Question ID] = " & oCurrentQuestion.QuestionID & " ORDER BY [Answer ID]", oConnection)
                odataAnswerValues.SelectCommand.Parameters.AddWithValue("@DataSet", If(DataSet, String.Empty))
                odtQuestionData = New DataTable
                odataAnswerValues.Fill(odtQuestionData)

                For Each CurRow As DataRow In odtQuestionData.Rows
                    ' Answers are appended in [Answer ID] order. SetAnswerKeyProperties indexes
                    ' this list with the key's 1-based not-applicable value, so the order must
                    ' stay.
                    oCurrentQuestion.Answers.Add(New AnswerData(CStr(CurRow(0)), CDec(CurRow(1)), CInt(CurRow(2)), CDbl(CurRow(3)), CDbl(CurRow(4))))
                Next
            Next

            Return oQuestionDataList
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                    Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            ' Callers get Nothing on any failure, not an empty list.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Sets a singular instance of an AnswerKey object from the .rtf file.
    ''' </summary>
    ''' <param name="oQuestions">The list of questions. It will modify the list, adding settings found in the answer key.</param>
    ''' <param name="sAnswerKeyFile">The file path to load</param>
    ''' <returns>An Answer Key object representing the file.</returns>
    Private Function SetAnswerKeyProperties(ByRef oQuestions As List(Of QuestionData), ByRef sAnswerKeyFile As String) As AnswerKey.Key
        'Should populate oQuestions with Question order/type, answer value

        Try
            ' This counts only non-tracker questions, so it becomes each question's Order.
            Dim iCurQuestionOrder As Integer = 0

            'Load the answer key file
            Dim oAnswerKey As New AnswerKey.Key(GCSerialNumberKey, GCAuthenticationCodeKey)

            oAnswerKey.Load(sAnswerKeyFile)

            'If there's more than one version in the key, I can't use it.
            If oAnswerKey.Versions.Count > 1 Then
                Throw New Exception(My.Resources.ExcMultAnsKey)
            End If

            For Each oCurrentQuestion As AnswerKey.Question In oAnswerKey.Questions

                ' Only the last tracker's name is kept. A tracker gets no Order and no question
                ' data.
                If (oCurrentQuestion.IsRespondentTracker) Then
                    _RespondentAttribute = oCurrentQuestion.Name
                    Continue For
                End If

                iCurQuestionOrder += 1

                ' These flags are only ever set to True here, never cleared.
                ' BuildThreePartOptionalQuery reads them to choose its columns.
                If oCurrentQuestion.IsExtraCredit Then
                    _ContainsExtraCredit = True
                End If

                'Find current question in QuestionID lists
                Dim iCurrentQuestionID As Integer = oAnswerKey.Questions.IndexOf(oCurrentQuestion) + 1

                Dim oExistingQuestion As QuestionData = oQuestions.Find(Function(sqNum As QuestionData) sqNum.QuestionID = iCurrentQuestionID)

                If oCurrentQuestion.IsGradedSubjective Then

                    If oExistingQuestion Is Nothing Then
                        'No data on this question, but it is in the answer key . . . it's probably an extreme case of a bad test.
                        oExistingQuestion = New QuestionData(True, CInt(CType(oCurrentQuestion.CorrectAnswers(0)(0), Answer).Choice), oCurrentQuestion.Name, iCurQuestionOrder)
                        oQuestions.Add(oExistingQuestion)
                    Else
                        oExistingQuestion.IsSubjective = True
                        oExistingQuestion.SubjectiveMaxScore = CDbl(CType(oCurrentQuestion.CorrectAnswers(0)(0), Answer).Choice)
                    End If

                    _ContainsSubjective = True

                End If

                ' Add additional info to the question data if questions exist
                If oExistingQuestion IsNot Nothing Then
                    oExistingQuestion.IsAnyPartOfAnswerCorrect = oCurrentQuestion.IsAnyCorrectAnswerAccepted

                    'Is the question numeric?
                    oExistingQuestion.IsNumeric = (oCurrentQuestion.DataType = ReportDataType.Numeric)

                    'Answer value
                    oExistingQuestion.PointsCorrect = oCurrentQuestion.Points.CorrectResponse

                    'Question Order
                    oExistingQuestion.Order = iCurQuestionOrder

                    'Max and Min Value - start from the first answer choice
                    If oCurrentQuestion.Answers.Count > 0 Then
                        ' Min and Max start at the first answer, then are widened by the loop
                        ' below. With no answers they keep their earlier values.
                        oExistingQuestion.MaxValue = Val(oCurrentQuestion.Answers.First.NumericValue)
                        oExistingQuestion.MinValue = Val(oCurrentQuestion.Answers.First.NumericValue)
                    End If

                    'If an answer is NA, mark it as such. This is for feedback.
                    'If it is a TRF then we will flag the one answer as an NA in the answer key
                    If oAnswerKey.Type = AnswerKey.Key.RQSReportType.TRF Then
                        If (oCurrentQuestion.NotApplicableResponseValue > 0) Then
                            ' NotApplicableResponseValue is 1-based, so 1 marks Answers(0). Zero
                            ' or less means no NA answer.
                            oExistingQuestion.Answers(oCurrentQuestion.NotApplicableResponseValue - 1).IsNA = True
                        End If
                    End If


                    For Each sCurrentAnswer As String In oCurrentQuestion.Answers.ToList(AnswerType.NumericValueOfAllPossibleAnswers)
                        If oExistingQuestion.MinValue > Val(sCurrentAnswer) Then
                            oExistingQuestion.MinValue = Val(sCurrentAnswer)
                        End If
                        If oExistingQuestion.MaxValue < Val(sCurrentAnswer) Then
                            oExistingQuestion.MaxValue = Val(sCurrentAnswer)
                        End If
                    Next

                    ' Go through ALL correct answers and record them into our text field list. Makes future reference MUCH easier.
                    For Each oCurrentAnswerList As KeyValuePair(Of Integer, List(Of CorrectAnswer)) In oCurrentQuestion.CorrectAnswers
                        For Each oCurrentAnswer As CorrectAnswer In oCurrentAnswerList.Value
                            oExistingQuestion.CorrectAnswerList.Add(oCurrentAnswer.Choice)
                        Next
                    Next

                End If

            Next

            'If we add questions retroactively, we are going to want to keep them about the same spot in the list
            oQuestions.Sort(Function(x As QuestionData, y As QuestionData) x.Order.CompareTo(y.Order))

            Return oAnswerKey

        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                        Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Fetches percentage information for subtests from the TestStats Table of the database.
    ''' </summary>
    ''' <param name="oConnection">The database to connect to.</param>
    ''' <returns>Percentage information in the form of a list of tuples.
    ''' <para>The list represents each subtest. The boolean represents if it is a predefined benchmark (or an actual score).</para>
    ''' <para>The double represents the value, or benchmark, or score. It depends on the boolean as to how to interpret the value.</para></returns>
    Private Function BuildBenchmark(ByRef oConnection As OleDbConnection) As List(Of Tuple(Of Boolean, Double))
        Try
            Dim aTuple As New List(Of Tuple(Of Boolean, Double))()

            ' When this is not a test the list comes back empty, not Nothing.
            If IsTest Then

                ' Get all subtests with their corresponding benchmark value
                Dim _dtBenchmark As New DataTable
                ' Ordered by subtest, so subtest X is entry X - 1 as the callers read it.
                Dim _doaBenchmark As New OleDbDataAdapter("Select s.[Subtest Benchmark], t.[Mean], t.[Total Possible Points] from Subtests as s inner join TestStats as t on s.[subtest] = " _
                                                        & "t.[subtest] where t.[Data Set] = ? order by s.[subtest]", oConnection)
                _doaBenchmark.SelectCommand.Parameters.AddWithValue("@DataSet", If(DataSet, String.Empty))
                _doaBenchmark.Fill(_dtBenchmark)

                For Each cRow As DataRow In _dtBenchmark.Rows
                    ' If negative 999, then we go w/score
                    'Precedence 1: Custom benchmark
                    'Precedence 2: Default benchmark
                    'Precedence 3: Score
                    If CInt(cRow(0)) = -999 Then
                        aTuple.Add(New Tuple(Of Boolean, Double)(False, If(CDbl(cRow(2)) = 0, 0, (CDbl(cRow(1)) / CDbl(cRow(2)) * 100))))
                    ElseIf CInt(cRow(0)) = -998 Then
                        'Default benchmark -998
                        aTuple.Add(New Tuple(Of Boolean, Double)(True, If(CDbl(cRow(2)) = 0, 0, (CDbl(cRow(1)) / CDbl(cRow(2)) * 100))))
                    Else
                        'Run through custom benchmark
                        aTuple.Add(New Tuple(Of Boolean, Double)(True, CDbl(cRow(0))))
                    End If
                Next

            End If

            Return aTuple

        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                        Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return Nothing
        End Try
    End Function

    Private Function ReportName(ReportNumber As String, ReportTitle As String) As String

        Try
            ' An empty string is returned unless both parts are non-blank.
            If Not String.IsNullOrWhiteSpace(ReportNumber) AndAlso Not String.IsNullOrWhiteSpace(ReportTitle) Then
                Return String.Format("{0} - {1}", ReportNumber, ReportTitle)
            End If

            Return String.Empty
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                        Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Determines report types by the dropdown menu values
    ''' </summary>
    ''' <returns>An enumerated list of what is supported.</returns>
    Private Function ReturnAvailableReports(ByVal _IsTest As Boolean) As ReportType

        Try
            If _IsTest Then
                Return ReportType.AllTest
            Else
                Return ReportType.AllSurvey
            End If
        Catch ex As Exception
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, _
                        Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return ReportType.None
        End Try

    End Function

    ''' <summary>
    ''' Derives Column letter from index
    ''' </summary>
    ''' <param name="ColumnIndex">The index of the column</param>
    ''' <returns>The corresponding letter as a string</returns>
    Private Function GetExcelColumnChar(ByVal ColumnIndex As Integer) As String

        Try
            If (ColumnIndex = 0) Then
                Return String.Empty
            Else
                ' This is bijective base 26: 1 gives A, 26 gives Z, 27 gives AA and 28 gives AB.
                ' Zero ends the recursion.
                Return GetExcelColumnChar((ColumnIndex - 1) \ 26) & Chr(65 + (ColumnIndex - 1) Mod 26)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Prints standard headers onto a report.
    ''' </summary>
    ''' <param name="Title">The Title of the report.</param>
    ''' <param name="iCurrentRow">The row when calling. This function will alter the row.</param>
    ''' <param name="oSheet">The Workbook grid which it is being printed to.</param>
    ''' <param name="iWidth">The width of the title grid box.</param>
    Private Sub PrintTitle(ByRef Title As String, ByRef iCurrentRow As Integer, ByRef oSheet As IWorksheet, iWidth As Integer)
        Try
            ' Net effect is +5 rows: one before the title, two for the title and tagline, and two
            ' blank rows after.
            iCurrentRow += 1

            Dim iTitleStartRow As Integer = iCurrentRow 'Saving start of the title to make it easy to draw the title bar.

            'Add the Title
            oSheet(iCurrentRow, 1, iCurrentRow + 1, iWidth).Merge() 'Title will be two rows
            oSheet(iCurrentRow, 1).Text = Title


            ' At this point iCurrentRow still equals iTitleStartRow, so only the first row of the
            ' merged title is styled.
            oSheet(iTitleStartRow, 1, iCurrentRow, iWidth).CellStyle.Color = Me.TitleBackgroundColor

            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Color = ExcelKnownColors.White
            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Size = 20

            iCurrentRow += 2

            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).Merge()
            oSheet(iCurrentRow, 1).Text = ZalbevioTagline

            oSheet(iTitleStartRow, 1, iCurrentRow, iWidth).IndentLevel = 10
            oSheet(iTitleStartRow, 1, iCurrentRow, iWidth).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet(iTitleStartRow, 1, iCurrentRow, iWidth).VerticalAlignment = ExcelVAlign.VAlignCenter
            oSheet(iTitleStartRow, 1, iCurrentRow, iWidth).BorderAround(ExcelLineStyle.Medium)

            iCurrentRow += 2

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates a databar to represent a percentage.
    ''' </summary>
    ''' <param name="oSheet">The sheet to create for.</param>
    ''' <param name="iCurrentRow">The current sheet row.</param>
    ''' <param name="iCurrentCol">The current sheet column.</param>
    ''' <returns>The data bar object in the sheet.</returns>
    Private Function PrintDataBar(ByVal oSheet As IWorksheet, ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer) As IDataBar
        Try
            Dim oSheetCondition As IConditionalFormat = oSheet(iCurrentRow, iCurrentCol).ConditionalFormats.AddCondition
            oSheetCondition.FormatType = ExcelCFType.DataBar

            Dim oDataBar As IDataBar = oSheetCondition.DataBar
            ' Set the Value of Min Point and Max Point
            oDataBar.MinPoint.Type = ConditionValueType.Number
            oDataBar.MinPoint.Value = "0"
            oDataBar.MaxPoint.Type = ConditionValueType.Number
            oDataBar.MaxPoint.Value = "100"

            oDataBar.PercentMin = 0
            oDataBar.PercentMax = 100
            oDataBar.ShowValue = False

            ' Set the Color
            oDataBar.HasGradientFill = False
            oDataBar.BarColor = Me.TitleBackgroundColor
            Return oDataBar
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets a row from a database data table.
    ''' </summary>
    ''' <param name="oConnection">The database to look at.</param>
    ''' <param name="sQuery">The query to fetch data. It should be a select statement that returns a single row.</param>
    ''' <returns>The row.</returns>
    Private Function getRowFromQuery(ByRef oConnection As OleDbConnection, ByRef sQuery As String) As DataRow
        Dim _dtpt As DataTable
        Dim _doa As OleDbDataAdapter

        Try

            _dtpt = New DataTable
            _doa = New OleDbDataAdapter(sQuery, oConnection)

            _doa.Fill(_dtpt)

            ' This throws when the query returns no rows.
            Return _dtpt.Rows(0)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Gets (presumingly) a single value from a database by using a select statement. If the data cannot be fetched, will return 0.
    ''' </summary>
    ''' <param name="oConnection">The database to look at.</param>
    ''' <param name="sQuery">The query to execute.</param>
    ''' <returns>The data returned. Will return '0' if the data is not set.</returns>
    Private Function getSanitaryData(ByRef oConnection As OleDbConnection, ByRef sQuery As String) As Object

        Try

            Dim _dtpt = New DataTable
            Dim _doa = New OleDbDataAdapter(sQuery, oConnection)

            _doa.Fill(_dtpt)

            Return _dtpt.Rows(0)(0)

        Catch ex As Exception

            ' Any failure, including no rows, returns the Integer 0.
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Creates a select statement that is divided into three portions.
    ''' The portions are divided into Extra Credit, Objective, and Subjective - in this order only.
    ''' </summary>
    ''' <param name="sFirst">The first part of the statement. Required.</param>
    ''' <param name="sSecond">The second part of the statement. Optional.</param>
    ''' <returns>The select statement in text.</returns>
    Private Function BuildThreePartOptionalQuery(ByVal sFirst As String, Optional sSecond As String = "") As String
        Dim sSQL As String

        Try

            'Columns are as follows: Extra Credit, Objective, Subjective

            sSQL = "SELECT "

            ' The query always has three columns (Extra Credit, Objective, Subjective). A missing
            ' part becomes a literal 0 so callers can read by position.
            sSQL &= If(_ContainsExtraCredit, "[" & sFirst & " Extra Credit " & sSecond & "],", "0,")
            'Objective will always be in report
            sSQL &= "[" & sFirst & " Objective " & sSecond & "]"
            sSQL &= If(_ContainsSubjective, ",[" & sFirst & " Subjective " & sSecond & "]", ",0")

            ' DataSet is placed inside a double-quoted literal, so any double quote in it is
            ' doubled.
            sSQL &= " FROM TestStats where [Data Set] = """ & If(DataSet, String.Empty).Replace("""", """""") & """ "

            Return sSQL

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Gets (presuming) a single value from a database.
    ''' </summary>
    ''' <param name="oConnection">The database to look at.</param>
    ''' <param name="sQuery">The query to execute. To be sanitary, make sure it returns something.</param>
    ''' <returns>The value. If the value is -999, it will send back '0'.</returns>
    Private Function GetObjectFromQuery(ByRef oConnection As OleDbConnection, ByRef sQuery As String) As Object
        Dim oValue As Object

        Try
            ' Non-numeric values pass through unchanged. Only a numeric -999 becomes 0.
            oValue = getRowFromQuery(oConnection, sQuery)(0)

            '-999 to 0
            If IsNumeric(oValue) AndAlso CDbl(oValue) = -999 Then
                Return 0
            End If

            Return oValue

        Catch ex As Exception
            Throw
        End Try

    End Function

End Class
