' Writes item-analysis reports for a list of questions onto Syncfusion XlsIO worksheets, as part
' of the Excel102 partial class. Three exporters each fill one sheet: a basic grid with one row
' per non-subjective question, a two-column condensed layout, and a one-column condensed layout
' that adds median and standard deviation fetched through OLE DB queries. The condensed exporters
' call PrintCondensedItemAnalysis once per question and pass the row cursor ByRef, so each block
' moves the shared cursor down for the next one. PrintItemAnalysisGraph draws a separate block
' with a chart. A mean or statistic of -999 is written as the invalid-data character instead of a
' number, and each routine reports any exception to basError.HandleError and returns False.
Imports Syncfusion.XlsIO

Partial Public Class Excel102

#Region "PrintItemAnalysisGraph"
    ''' <summary>
    ''' Draws a four-column block: a merged title row with the question name, a Response/Percent
    ''' header in the last two columns, one row per answer, then a CorrectAnswer (test) or Mean row,
    ''' with a chart placed over the first columns beside the list. iCurrentRow is ByRef and is left
    ''' on the CorrectAnswer/Mean row, not past it, so a caller must step past the block itself.
    ''' Returns True on success, False after the error is reported.
    ''' </summary>
    Private Function PrintItemAnalysisGraph(ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByRef oQuestion As QuestionData) As Boolean
        'Answer list stuff
        Dim iOpeningRow As Integer
        Dim iOpeningColumn As Integer
        Dim sEndColumn As String
        Dim iEndColumn As Integer
        Dim iAnswerListStartingRow As Integer
        Try
            'Save the starting position to apply borders later.
            iOpeningRow = iCurrentRow
            iOpeningColumn = iCurrentCol
            'Find the ending column and merge/apply banner to it
            iEndColumn = iCurrentCol + 3
            sEndColumn = GetExcelColumnChar(iCurrentCol + 3)

            ' The title row is merged across all four columns and gets a thin border here; the
            ' medium border around the whole block is drawn last.
            oSheet.Range(iOpeningRow, iOpeningColumn, iOpeningRow, iEndColumn).Merge()

            oSheet.Range(iOpeningRow, iOpeningColumn, iOpeningRow, iEndColumn).BorderAround(ExcelLineStyle.Thin)

            'Add Question Name and number
            oSheet(iCurrentRow, iCurrentCol).Text = oQuestion.QuestionName
            iCurrentRow = iCurrentRow + 1
            ' Header labels sit in the third and fourth columns, leaving the first two free for
            ' the chart.
            iCurrentCol = iCurrentCol + 2

            oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.Response
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
            iCurrentCol = iCurrentCol + 1
            oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.Percent
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

            iCurrentRow = iCurrentRow + 1
            iAnswerListStartingRow = iCurrentRow

            For Each oAnswer As AnswerData In oQuestion.Answers
                ' The column is reset on each pass because the writes below move it one to the
                ' right.
                iCurrentCol = iOpeningColumn + 2
                oSheet(iCurrentRow, iCurrentCol).Text = oAnswer.Response
                iCurrentCol = iCurrentCol + 1
                oSheet(iCurrentRow, iCurrentCol).Number = oAnswer.Percentile
                oSheet(iCurrentRow, iCurrentCol).NumberFormat = My.Resources.Resources.NumberFormatDecimal

                'Shade every other row
                If (iCurrentRow - iOpeningRow) Mod 2 = 0 Then
                    ' The first answer row is two rows below the title, so its offset is 2 and it
                    ' is shaded; the first, third, fifth answers get AnswerListColor on their
                    ' Response and Percent cells.
                    oSheet.Range(iCurrentRow, iCurrentCol - 1, iCurrentRow, iCurrentCol).CellStyle.Color = AnswerListColor
                End If

                ' After the loop the row is the one just below the last answer, where the
                ' CorrectAnswer or Mean line is written.
                iCurrentRow = iCurrentRow + 1
            Next

            'CorrectAnswer or Mean
            iCurrentCol = iOpeningColumn
            ' Test reports show the correct answer as text; other reports show the question mean.
            If Me.IsTest Then
                oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.CorrectAnswer + ":"
                iCurrentCol = iCurrentCol + 1
                oSheet(iCurrentRow, iCurrentCol).Text = oQuestion.CorrectAnswer
            Else
                oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.Mean + ":"
                iCurrentCol = iCurrentCol + 1
                'check for  a valid value
                If Not oQuestion.Mean = -999 Then
                    ' Any mean other than the -999 marker is written as a number with the decimal
                    ' format and left-aligned.
                    oSheet(iCurrentRow, iCurrentCol).Number = oQuestion.Mean
                    oSheet(iCurrentRow, iCurrentCol).NumberFormat = My.Resources.Resources.NumberFormatDecimal
                    oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignLeft
                Else
                    'if invalid  input the -999 character
                    oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.Resources.DataInvalidChar
                End If
            End If

            'Add the chart
            Dim oChart As IChartShape = oSheet.Charts.Add()

            ' A fixed 0 to 100 value axis gives every question's chart the same scale.
            oChart.PrimaryValueAxis.MinimumValue = 0
            oChart.PrimaryValueAxis.MaximumValue = 100

            Dim oChartSerie As IChartSerie = oChart.Series.Add()
            ' The series reads the Percent column (opening column + 3) for one row per answer; for
            ' example, opening column 1, answers starting on row 3 and four answers give cells D3
            ' through D6.
            oChartSerie.Values = oSheet.Range(iAnswerListStartingRow, iOpeningColumn + 3, iAnswerListStartingRow + oQuestion.Answers.Count - 1, iOpeningColumn + 3)
            ' Varying colors by point gives each answer its own color, since axes and legend are
            ' hidden below.
            oChartSerie.SerieFormat.CommonSerieOptions.IsVaryColor = True
            oChart.PrimaryValueAxis.Visible = False
            oChart.PrimaryCategoryAxis.Visible = False
            oChart.HasLegend = False

            ' The chart is anchored from the header row down to the CorrectAnswer/Mean row and
            ' across the opening column to two columns right of it.
            oChart.TopRow = iOpeningRow + 1
            oChart.BottomRow = iCurrentRow
            oChart.LeftColumn = iOpeningColumn
            oChart.RightColumn = iOpeningColumn + 2

            'Moved this so that it is drawn last and doesn't get overwritten
            'by default borders that extend out of the chart.
            oSheet.Range(iOpeningRow, iOpeningColumn, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Medium)

            Return True
        Catch ex As Exception
            ' Reports the line number taken from a stack frame, the exception message, the
            ' assembly-qualified method name and code 9000, then signals failure to the caller.
            basError.HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region
#Region "PrintCondensedItemAnalysis"
    ''' <summary>
    ''' Writes one question block: a merged title row with the question text, a shaded header row,
    ''' then one row per answer with frequency, percent and a data bar. The block is five columns
    ''' wide, or nine when statistics are requested and a connection is supplied. iCurrentRow is
    ''' ByRef and ends one row below the last answer, so callers can add their own spacing.
    ''' </summary>
    Private Function PrintCondensedItemAnalysis(ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByRef oQuestion As QuestionData,
                                                Optional ByVal bIncludeStatistics As Boolean = False, Optional ByVal oConnection As System.Data.OleDb.OleDbConnection = Nothing) As Boolean
        'Column Placeholders so we can set border
        Dim iOpeningColumn As Integer
        'Row placeholders so we can set borders
        Dim iOpeningRow As Integer
        'Finding column names and stuff
        Dim iEndColumn As Integer
        'Table Identifiers
        Dim iQuestionTableID As Integer
        Dim iColumnIdentifierResponse As Integer
        Dim iColumnIdentifierFrequency As Integer
        Dim iColumnIdentifierPercent As Integer
        Dim iColumnIdentifierMean As Integer
        Dim iColumnIdentifierData As Integer
        Dim iColumnIdentifierMedian As Integer
        Dim iColumnIdentifierMedianData As Integer
        Dim iColumnIdentifierStandardDev As Integer
        Dim iColumnIdentifierStandardDevData As Integer
        'Query/Database stuff
        Dim sQuery As String
        'Data Temp Holder
        Dim oDataToInput As Double

        Try
            'Save the starting position to apply borders later.
            iOpeningColumn = iCurrentCol
            iOpeningRow = iCurrentRow

            ' Used as the subtest filter in both statistics queries, so only subtest 1 rows are
            ' read.
            iQuestionTableID = 1
            'Column Numbers for Table
            iColumnIdentifierResponse = iOpeningColumn
            iColumnIdentifierFrequency = iOpeningColumn + 1
            iColumnIdentifierPercent = iOpeningColumn + 2
            iColumnIdentifierMean = iOpeningColumn + 3
            iColumnIdentifierData = iOpeningColumn + 4
            iColumnIdentifierMedian = iOpeningColumn + 5
            iColumnIdentifierMedianData = iOpeningColumn + 6
            iColumnIdentifierStandardDev = iOpeningColumn + 7
            iColumnIdentifierStandardDevData = iOpeningColumn + 8

            'Find the ending column and merge/apply banner to it
            If bIncludeStatistics AndAlso oConnection IsNot Nothing Then
                ' Statistics need both the flag and a connection; without either the block stops
                ' at the Data column (opening + 4).
                iEndColumn = iOpeningColumn + 8
            Else
                iEndColumn = iOpeningColumn + 4
            End If


            'Add Question Name and number
            oSheet.Range(iCurrentRow, iColumnIdentifierResponse, iCurrentRow, iEndColumn).Merge()
            oSheet(iCurrentRow, iColumnIdentifierResponse).Text = oQuestion.QuestionText
            oSheet.Range(iCurrentRow, iColumnIdentifierResponse).CellStyle.WrapText = True 'Breaks the table otherwise
            oSheet.Range(iCurrentRow, iColumnIdentifierResponse).CellStyle.VerticalAlignment = ExcelVAlign.VAlignTop
            iCurrentRow = iCurrentRow + 1

            oSheet(iCurrentRow, iColumnIdentifierResponse).Text = My.Resources.Resources.Response
            oSheet(iCurrentRow, iColumnIdentifierResponse).HorizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(iCurrentRow, iColumnIdentifierFrequency).Text = My.Resources.Resources.Frequency
            oSheet(iCurrentRow, iColumnIdentifierFrequency).HorizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(iCurrentRow, iColumnIdentifierPercent).Text = My.Resources.Resources.Percent
            oSheet(iCurrentRow, iColumnIdentifierPercent).HorizontalAlignment = ExcelHAlign.HAlignCenter

            ' Mean and the statistics are written only for non-test reports; in test mode those
            ' header cells stay empty, though shading and border still reach iEndColumn.
            If Not Me.IsTest Then
                oSheet(iCurrentRow, iColumnIdentifierMean).Text = My.Resources.Resources.Mean + ":"
                oSheet(iCurrentRow, iColumnIdentifierMean).HorizontalAlignment = ExcelHAlign.HAlignRight

                'Mean is Invalid
                If oQuestion.Mean = -999 Then
                    oSheet(iCurrentRow, iColumnIdentifierData).Text = My.Resources.Resources.DataInvalidChar
                Else
                    oSheet(iCurrentRow, iColumnIdentifierData).Number = oQuestion.Mean
                    oSheet(iCurrentRow, iColumnIdentifierData).NumberFormat = My.Resources.Resources.NumberFormatDecimal
                    oSheet(iCurrentRow, iColumnIdentifierData).HorizontalAlignment = ExcelHAlign.HAlignLeft
                End If
                If bIncludeStatistics AndAlso oConnection IsNot Nothing Then
                    'Print Median and Std Dev
                    oSheet(iCurrentRow, iColumnIdentifierMedian).Text = My.Resources.Resources.Median + ":"
                    oSheet(iCurrentRow, iColumnIdentifierMedian).HorizontalAlignment = ExcelHAlign.HAlignRight

                    ' Double quotes inside DataSet are doubled so the value stays one quoted
                    ' literal in the query; the result is held as a Double and -999 is treated as
                    ' no valid median.
                    sQuery = "SELECT [Question Median] FROM QuestionsQuery where [data set] = """ & Replace(Me.DataSet, """", """""") & """ and subtest = " & iQuestionTableID & " and [Question ID] = " & oQuestion.QuestionID
                    oDataToInput = GetObjectFromQuery(oConnection, sQuery)
                    If oDataToInput = -999 Then
                        oSheet(iCurrentRow, iColumnIdentifierMedianData).Text = My.Resources.Resources.DataInvalidChar
                    Else
                        oSheet(iCurrentRow, iColumnIdentifierMedianData).Number = oDataToInput
                        ' Median and standard deviation use a one-decimal format, while the mean
                        ' uses the decimal format.
                        oSheet(iCurrentRow, iColumnIdentifierMedianData).NumberFormat = My.Resources.Resources.NumberFormatOneDecimalPlace
                        oSheet(iCurrentRow, iColumnIdentifierMedianData).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    End If

                    'Standard Deviation
                    oSheet(iCurrentRow, iColumnIdentifierStandardDev).Text = My.Resources.Resources.StandardDev + ":"
                    oSheet(iCurrentRow, iColumnIdentifierStandardDev).HorizontalAlignment = ExcelHAlign.HAlignRight

                    ' Same lookup and -999 handling as the median, reading the standard deviation
                    ' column instead.
                    sQuery = "SELECT [Question Standard Deviation] FROM QuestionsQuery where [data set] = """ & Replace(Me.DataSet, """", """""") & """ and subtest = " & iQuestionTableID & " and [Question ID] = " & oQuestion.QuestionID
                    oDataToInput = GetObjectFromQuery(oConnection, sQuery)
                    If oDataToInput = -999 Then
                        oSheet(iCurrentRow, iColumnIdentifierStandardDevData).Text = My.Resources.Resources.DataInvalidChar
                    Else
                        oSheet(iCurrentRow, iColumnIdentifierStandardDevData).Number = oDataToInput
                        oSheet(iCurrentRow, iColumnIdentifierStandardDevData).NumberFormat = My.Resources.Resources.NumberFormatOneDecimalPlace
                        oSheet(iCurrentRow, iColumnIdentifierStandardDevData).HorizontalAlignment = ExcelHAlign.HAlignLeft
                    End If
                End If
            End If

            'Shade the header
            oSheet.Range(iCurrentRow, iOpeningColumn, iCurrentRow, iEndColumn).CellStyle.Color = HeaderBackgroundColor

            ' This medium border frames only the header row; the thick border around the whole
            ' block is drawn after the answers.
            oSheet.Range(iCurrentRow, iOpeningColumn, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Medium)

            'Print a list of answers to the questions
            For Each oAnswer As AnswerData In oQuestion.Answers
                ' The row advances before each write, so the first answer sits directly under the
                ' header and the row ends on the last answer.
                iCurrentRow = iCurrentRow + 1
                oSheet(iCurrentRow, iColumnIdentifierResponse).Text = oAnswer.Response
                oSheet(iCurrentRow, iColumnIdentifierResponse).VerticalAlignment = ExcelVAlign.VAlignCenter
                'Bold the correct answer
                If Me.IsTest AndAlso oQuestion.CheckIfCorrectAnswer(oAnswer.Response) = True Then
                    ' Bolding applies only to test reports, for answers CheckIfCorrectAnswer
                    ' accepts.
                    oSheet.Range(iCurrentRow, iColumnIdentifierResponse).CellStyle.Font.Bold = True
                End If
                'Answer Frequency
                oSheet(iCurrentRow, iColumnIdentifierFrequency).Number = oAnswer.Frequency
                oSheet(iCurrentRow, iColumnIdentifierFrequency).VerticalAlignment = ExcelVAlign.VAlignCenter
                'Percentage
                oSheet(iCurrentRow, iColumnIdentifierPercent).Number = oAnswer.Percentile
                oSheet(iCurrentRow, iColumnIdentifierPercent).NumberFormat = My.Resources.Resources.NumberFormatDecimal
                oSheet(iCurrentRow, iColumnIdentifierPercent).VerticalAlignment = ExcelVAlign.VAlignCenter
                'Data Bars
                oSheet(iCurrentRow, iColumnIdentifierMean, iCurrentRow, iEndColumn).Merge()
                oSheet(iCurrentRow, iColumnIdentifierMean).Formula = GetExcelColumnChar(iColumnIdentifierPercent) & iCurrentRow

                Dim oDataBar As IDataBar = PrintDataBar(oSheet, iCurrentRow, iColumnIdentifierMean)
                If Me.IsTest Then
                    If oQuestion.CheckIfCorrectAnswer(oAnswer.Response) Then
                        ' In test mode the bar is green for a correct answer, yellow for a wrong
                        ' answer chosen more often than NumberCorrect, and red otherwise; with
                        ' NumberCorrect 10, a wrong answer with frequency 12 is yellow, while 10
                        ' or 8 is red.
                        oDataBar.BarColor = Me.BarGreenColor
                    ElseIf oAnswer.Frequency > oQuestion.NumberCorrect Then
                        oDataBar.BarColor = Me.BarYellowColor
                    Else
                        oDataBar.BarColor = Me.BarRedColor
                    End If
                Else
                    ' Non-test reports use one bar color for every answer.
                    oDataBar.BarColor = Me.TitleBackgroundColor
                End If
            Next

            'Moved this so that it is drawn last and doesn't get overwritten
            'by default borders that extend out of the chart.
            oSheet.Range(iOpeningRow, iOpeningColumn, iCurrentRow, iEndColumn).BorderAround(ExcelLineStyle.Thick)

            ' Moves the cursor one row below the block so the caller's next write does not land on
            ' the last answer.
            iCurrentRow = iCurrentRow + 1

            Return True
        Catch ex As Exception
            basError.HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region
#Region "ExportCondensedItemAnalysisStatistics"
    ''' <summary>
    ''' Fills one sheet with a condensed block per non-subjective question, stacked in column 1 with
    ''' median and standard deviation included. After each block the cursor is one row past it, and
    ''' adding 2 leaves two empty rows before the next block.
    ''' </summary>
    Private Function ExportCondensedItemAnalysisStatistics(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As System.Data.OleDb.OleDbConnection) As Boolean
        Try
            Dim iCurrentRow As Integer = 1
            oSheet.Name = My.Resources.Resources.ReportTitleCondensedItemAnalysisStatistics
            Dim sTitle As String = My.Resources.Resources.ReportTitleCondensedItemAnalysisStatistics

            PrintTitle(sTitle, iCurrentRow, oSheet, 11)

            For Each oQuestion As QuestionData In oQuestions
                If Not oQuestion.IsSubjective Then
                    ' The Boolean result is not checked, so a failed block does not stop the
                    ' remaining questions.
                    PrintCondensedItemAnalysis(iCurrentRow, 1, oSheet, oQuestion, True, oConnection)
                    iCurrentRow = iCurrentRow + 2
                End If
            Next oQuestion

            ' Column 1 holds the responses and column 8 the Std Dev label in the nine-column
            ' layout.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(8)

            Return True
        Catch ex As Exception
            basError.HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region
#Region "ExportCondensedItemAnalysis"
    ''' <summary>
    ''' Fills one sheet with condensed blocks arranged in two columns, without statistics: blocks
    ''' alternate between column 1 and column 7, so the five-column blocks occupy 1 to 5 and 7 to 11
    ''' with column 6 between them. iPrintCount parity picks the side and iRowLeft is the row where
    ''' the current pair starts.
    ''' </summary>
    Private Function ExportCondensedItemAnalysis(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As System.Data.OleDb.OleDbConnection) As Boolean
        Try
            Dim iFirstColIndex As Integer = 1
            Dim iSecondColIndex As Integer = 7
            oSheet.Name = My.Resources.Resources.ReportTitleCondensedItemAnalysis

            Dim iCurrentRow As Integer = iFirstColIndex
            Dim iRowLeft As Integer
            Dim iRowRight As Integer

            Dim iQuestionRowIndex As Integer = 0
            Dim iPrintCount As Integer = 0

            Dim sTitle As String = My.Resources.Resources.ReportTitleCondensedItemAnalysis
            PrintTitle(sTitle, iCurrentRow, oSheet, 11)

            iRowLeft = iCurrentRow

            While iQuestionRowIndex < oQuestions.Count
                'Skip subjective
                While iQuestionRowIndex < oQuestions.Count AndAlso oQuestions.Item(iQuestionRowIndex).IsSubjective
                    ' Subjective questions are skipped here and do not take a slot, so the
                    ' left/right alternation counts only printed blocks.
                    iQuestionRowIndex += 1
                End While

                ' Both blocks of a pair start on the same row, iRowLeft.
                iCurrentRow = iRowLeft
                ' The guard is needed because the skip loop can run past the end when the last
                ' questions are subjective.
                If iQuestionRowIndex < oQuestions.Count Then
                    If iPrintCount Mod 2 = 0 Then
                        PrintCondensedItemAnalysis(iCurrentRow, iFirstColIndex, oSheet, oQuestions(iQuestionRowIndex))
                        ' The left block's end row is kept so the pair's height can be compared
                        ' after the right block.
                        iRowRight = iCurrentRow
                    Else
                        PrintCondensedItemAnalysis(iCurrentRow, iSecondColIndex, oSheet, oQuestions(iQuestionRowIndex))
                        ' The next pair starts two rows below the taller block; for example, a
                        ' left block ending at 9 and a right block ending at 11 put the next pair
                        ' on row 13.
                        iRowLeft = Math.Max(iCurrentRow, iRowRight) + 2
                    End If
                End If

                iPrintCount = iPrintCount + 1
                iQuestionRowIndex = iQuestionRowIndex + 1
            End While

            ' Columns 1 and 7 are the Response columns of the two sides.
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(iSecondColIndex)

            Return True
        Catch ex As Exception
            basError.HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region
#Region "ExportBasicItemAnalysis"
    ''' <summary>
    ''' Builds a grid with a Question column, a Mean column and one percentage column per answer. A
    ''' row of answer labels is written whenever a question's AnswerString differs from the
    ''' previously printed one, so questions sharing an answer set share one label row. Subjective
    ''' questions are left out.
    ''' </summary>
    Private Function ExportBasicItemAnalysis(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData)) As Boolean
        Try
            Dim iMaxAnswers As Integer
            Dim sCurrentAnswerString As String = String.Empty
            Dim iCurrentRow As Integer = 1
            Dim iCurrentColumn As Integer = 1
            Dim iMaxCols As Integer

            'Get total number or answers
            For Each oQuestion As QuestionData In oQuestions
                ' The widest answer list across all questions sets how many answer columns the
                ' grid needs.
                iMaxAnswers = Math.Max(iMaxAnswers, oQuestion.Answers.Count)
            Next

            iMaxAnswers = iMaxAnswers - 1

            ' The last answer column is 2 + the largest answer count; for example, five answers
            ' use columns 3 to 7, so iMaxCols is 7.
            iMaxCols = 3 + iMaxAnswers

            'Add the Title Bar
            Dim sTitle As String = My.Resources.Resources.ReportTitleBasicItemAnalysis
            PrintTitle(sTitle, iCurrentRow, oSheet, iMaxCols)

            oSheet.Name = My.Resources.Resources.ReportTitleBasicItemAnalysis

            Dim iFirstRow As Integer = iCurrentRow
            ' The header uses two rows: Question and Mean are merged down both, the frequency
            ' caption spans the answer columns on the first, and both rows are shaded.
            oSheet.Range(iCurrentRow, 1, iCurrentRow + 1, 1).Merge()
            oSheet(iCurrentRow, 1).Text = My.Resources.Resources.Question
            oSheet(iCurrentRow, 1).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 2, iCurrentRow + 1, 2).Merge()
            oSheet(iCurrentRow, 2).Text = My.Resources.Resources.Mean
            oSheet(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 3, iCurrentRow, iMaxCols).Merge()
            oSheet(iCurrentRow, 3).Text = My.Resources.Resources.ResponceFrequency
            oSheet(iCurrentRow, 3).HorizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet.Range(iCurrentRow, 1, iCurrentRow + 1, iMaxCols).CellStyle.Color = HeaderBackgroundColor

            iCurrentColumn = 3
            For Each oQuestion As QuestionData In oQuestions
                If Not oQuestion.IsSubjective Then
                    iCurrentRow = iCurrentRow + 1
                    ' A label row is written on the next row before the question row; for the
                    ' first printed question that next row is the already-shaded second header
                    ' row.
                    If oQuestion.AnswerString <> sCurrentAnswerString Then
                        iCurrentColumn = 2
                        For Each oAnswer As AnswerData In oQuestion.Answers
                            iCurrentColumn = iCurrentColumn + 1
                            oSheet(iCurrentRow, iCurrentColumn).Text = oAnswer.Response
                        Next oAnswer
                        oSheet.Range(iCurrentRow, 1, iCurrentRow, iMaxCols).CellStyle.Color = HeaderBackgroundColor
                        iCurrentRow = iCurrentRow + 1
                        sCurrentAnswerString = oQuestion.AnswerString
                    End If
                    oSheet(iCurrentRow, 1).Text = oQuestion.QuestionName
                    ' A -999 mean shows the invalid-data character, right-aligned to line up with
                    ' the numeric means.
                    If oQuestion.Mean = -999 Then
                        oSheet(iCurrentRow, 2).Text = My.Resources.Resources.DataInvalidChar

                        oSheet(iCurrentRow, 2).HorizontalAlignment = ExcelHAlign.HAlignRight
                    Else
                        oSheet(iCurrentRow, 2).Number = oQuestion.Mean
                        oSheet(iCurrentRow, 2).NumberFormat = My.Resources.Resources.NumberFormatDecimal
                    End If
                    iCurrentColumn = 3
                    For Each oAnswer As AnswerData In oQuestion.Answers
                        ' Percentiles fill columns from 3 in answer order, matching the label row
                        ' written for this answer set.
                        oSheet(iCurrentRow, iCurrentColumn).Number = oAnswer.Percentile
                        oSheet(iCurrentRow, iCurrentColumn).NumberFormat = My.Resources.Resources.NumberFormatDecimal
                        iCurrentColumn = iCurrentColumn + 1
                    Next
                    ' Shading counts label rows too, so the stripe pattern shifts after each new
                    ' label row; for example, with iFirstRow 3 and labels on 4, a question on row
                    ' 5 (offset 2) is plain and one on row 6 is shaded.
                    If (iCurrentRow - iFirstRow) Mod 2 = 1 Then
                        oSheet.Range(iCurrentRow, 1, iCurrentRow, iMaxCols).CellStyle.Color = AnswerListColor
                    End If
                End If
            Next
            ' The medium outer border and thin inner grid cover everything from the header down to
            ' the last question row.
            oSheet.Range(iFirstRow, 1, iCurrentRow, iMaxCols).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iFirstRow, 1, iCurrentRow, iMaxCols).BorderInside(ExcelLineStyle.Thin)

            oSheet.UsedRange.AutofitColumns()
            Return True
        Catch ex As Exception
            basError.HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

#End Region

End Class
