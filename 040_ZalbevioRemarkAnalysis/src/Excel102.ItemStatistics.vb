' Builds four worksheet reports of per-question statistics on a Syncfusion XlsIO sheet: a
' response-frequency table with total, mean, median and standard deviation; a fifteen-column item
' statistics table; a test item table with point-biserial and percent-correct bars; and a question
' mean table with a normalized bar. Each method names the sheet after its report title and writes
' that title through PrintTitle. It then lays out merged header rows and fills one row per
' question from QuestionData objects, OleDb queries or both, before drawing borders and
' autofitting columns. Shared class state supplies the data set filter (DataSet), the header and
' stripe colors, and the IsTest flag. Each method catches any exception, passes it to HandleError
' with code 9000 and returns False; True means the whole sheet was written.
Imports System.Reflection
Imports System.Io
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Syncfusion.XlsIO
Imports System.data.oleDB

Partial Public Class Excel102
#Region " Class Level Constants "

#End Region
#Region "Properties"

#End Region
#Region "Methods"
    ''' <summary>
    ''' Create Basic Item Statistics Report
    ''' </summary>
    Private Function ExportBasicItemAnalysisWithStatistics(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As OleDb.OleDbConnection) As Boolean

        Try
            'Variables
            Dim nMaxAnswers As Integer
            ' Holds the AnswerString of the last question whose answer labels were printed; a new
            ' label row is emitted whenever the next objective question's AnswerString differs
            ' from it.
            Dim sLastQuestion As String = String.Empty
            Dim nCurrentRow As Integer = 1
            Dim nCurrentCol As Integer = 1
            ' Never changes, so the median and standard deviation queries always filter on subtest
            ' 1.
            Dim nSubtestNumber As Integer = 1

            'Get longest answer string
            For Each oQuestion As QuestionData In oQuestions
                ' Subjective questions count here too, so the table is as wide as the widest
                ' answer list even when that question is skipped below.
                nMaxAnswers = Math.Max(nMaxAnswers, oQuestion.Answers.Count)
            Next

            'Determine column indexes
            Dim nColTotal As Integer = nMaxAnswers + 2
            Dim nColMean As Integer = nMaxAnswers + 3
            Dim nColMedian As Integer = nMaxAnswers + 4
            Dim nColStdDeviation As Integer = nMaxAnswers + 5
            ' Answers occupy columns 2 to nMaxAnswers+1, followed by Total, Mean, Median and
            ' Standard Deviation. After the decrement, nMaxAnswers+2 is the last answer column and
            ' nLastCol equals nColStdDeviation. For example, with at most 4 answers: Total 6, Mean
            ' 7, Median 8, StdDev 9, nMaxAnswers becomes 3, nLastCol 9.
            nMaxAnswers -= 1
            Dim nLastCol As Integer = 6 + nMaxAnswers

            'Create Title
            PrintTitle(My.Resources.ReportTitleBasicItemAnalysisStatistics, nCurrentRow, oSheet, nLastCol)

            'Rename sheet
            oSheet.Name = My.Resources.ReportTitleBasicItemAnalysisStatistics

            'Title Header
            Dim nHeaderRow1 As Integer = nCurrentRow

            ' The header spans two rows. Question, Total, Mean, Median and Standard Deviation are
            ' merged vertically across both, while Response Frequency covers only the first row,
            ' leaving the second row for the answer labels.
            oSheet(nCurrentRow, 1, nCurrentRow + 1, 1).Merge()
            oSheet(nCurrentRow, 1).Text = My.Resources.Question
            oSheet(nCurrentRow, 1).horizontalAlignment = ExcelHAlign.HAlignCenter

            ' Runs from column 2 through the last answer column, because nMaxAnswers was already
            ' decremented.
            oSheet(nCurrentRow, 2, nCurrentRow, nMaxAnswers + 2).Merge()
            oSheet(nCurrentRow, 2).Text = My.Resources.ResponceFrequency
            oSheet(nCurrentRow, 2).horizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(nCurrentRow, nColTotal, nCurrentRow + 1, nColTotal).Merge()
            oSheet(nCurrentRow, nColTotal).Text = My.Resources.Total
            oSheet(nCurrentRow, nColTotal).horizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(nCurrentRow, nColMean, nCurrentRow + 1, nColMean).Merge()
            oSheet(nCurrentRow, nColMean).Text = My.Resources.Mean
            oSheet(nCurrentRow, nColMean).horizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(nCurrentRow, nColMedian, nCurrentRow + 1, nColMedian).Merge()
            oSheet(nCurrentRow, nColMedian).Text = My.Resources.Median
            oSheet(nCurrentRow, nColMedian).horizontalAlignment = ExcelHAlign.HAlignCenter

            oSheet(nCurrentRow, nColStdDeviation, nCurrentRow + 1, nColStdDeviation).Merge()
            oSheet(nCurrentRow, nColStdDeviation).Text = My.Resources.StandardDev
            oSheet(nCurrentRow, nColStdDeviation).horizontalAlignment = ExcelHAlign.HAlignCenter

            'Color header background
            oSheet(nCurrentRow, 1, nCurrentRow + 1, nLastCol).CellStyle.Color = HeaderBackgroundColor

            'Questions
            nCurrentCol = 3
            For Each oQuestion As QuestionData In oQuestions
                ' Subjective questions get no row, although they still set the table width above.
                If oQuestion.IsSubjective = False Then
                    'New Line
                    nCurrentRow += 1

                    'If 1st Response or Answer has changed then print new response headers
                    If sLastQuestion <> oQuestion.AnswerString Then
                        ' Answer labels start in column 2. When the first objective question
                        ' prints its labels, this row is nHeaderRow1 + 1, the second header row,
                        ' so those labels sit inside the colored header.
                        nCurrentCol = 1
                        For Each oAnswer As AnswerData In oQuestion.Answers
                            nCurrentCol += 1
                            oSheet(nCurrentRow, nCurrentCol).Text = oAnswer.Response
                        Next

                        'Color Answer Header Background
                        oSheet(nCurrentRow, 1, nCurrentRow, nLastCol).CellStyle.Color = HeaderBackgroundColor

                        'Question Responses
                        nCurrentRow += 1
                        ' The data row goes below the label row. Label rows keep the header color
                        ' and are not striped.
                        sLastQuestion = oQuestion.AnswerString
                    End If

                    'Question Label
                    oSheet(nCurrentRow, 1).Text = oQuestion.QuestionName

                    'Print Percentils
                    nCurrentCol = 2
                    For Each oAnswer As AnswerData In oQuestion.Answers
                        ' Percentile is divided by 100, so a value of 25 is stored as 0.25 before
                        ' the percent number format is applied.
                        oSheet(nCurrentRow, nCurrentCol).Number = (oAnswer.Percentile / 100)
                        oSheet(nCurrentRow, nCurrentCol).NumberFormat = My.Resources.NumberFormatPercent
                        nCurrentCol += 1
                    Next

                    'Total
                    oSheet(nCurrentRow, nColTotal).Number = oQuestion.TotalValid
                    oSheet(nCurrentRow, nColTotal).NumberFormat = My.Resources.NumberFormatWholeNumber

                    'Mean
                    If oQuestion.Mean = -999 Then
                        ' -999 marks a mean that could not be computed; the cell gets the
                        ' DataInvalidChar text instead, right-aligned to line up with the numbers
                        ' in the column.
                        oSheet(nCurrentRow, nColMean).Text = My.Resources.DataInvalidChar
                        oSheet(nCurrentRow, nColMean).horizontalAlignment = ExcelHAlign.HAlignRight
                    Else
                        oSheet(nCurrentRow, nColMean).Number = oQuestion.Mean
                        oSheet(nCurrentRow, nColMean).NumberFormat = My.Resources.NumberFormatOneDecimalPlace
                    End If

                    'Median
                    oSheet(nCurrentRow, nColMedian).Number = GetObjectFromQuery(oConnection, "SELECT [Question Median] FROM QuestionsQuery where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & nSubtestNumber & " and [Question ID] = " & oQuestion.QuestionID)
                    oSheet(nCurrentRow, nColMedian).NumberFormat = My.Resources.NumberFormatOneDecimalPlace

                    'Standard Deviation
                    oSheet(nCurrentRow, nColStdDeviation).Number = GetObjectFromQuery(oConnection, "SELECT [Question Standard Deviation] FROM QuestionsQuery where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & nSubtestNumber & " and [Question ID] = " & oQuestion.QuestionID)
                    oSheet(nCurrentRow, nColStdDeviation).NumberFormat = My.Resources.NumberFormatOneDecimalPlace

                    'Highlight odd lines
                    If ((nCurrentRow - nHeaderRow1) Mod 2 = 1) Then
                        ' Rows at an odd distance from nHeaderRow1 get AnswerListColor; with the
                        ' header at row 3, data rows 4, 6 and 8 would be striped.
                        oSheet(nCurrentRow, 1, nCurrentRow, nLastCol).CellStyle.Color = AnswerListColor
                    End If
                End If
            Next

            'Format Table
            oSheet(nHeaderRow1, 1, nCurrentRow, nLastCol).BorderAround(ExcelLineStyle.Medium)
            ' Borders are drawn after the loop so they reach from the first header row down to the
            ' last data or label row.
            oSheet(nHeaderRow1, 1, nCurrentRow, nLastCol).BorderInside(ExcelLineStyle.Thin)

            oSheet.UsedRange.AutofitColumns()

            Return True
        Catch ex As Exception
            ' StackFrame(True) captures file information so GetFileLineNumber can report a line;
            ' it gives the line of this call inside the Catch block, not the line that threw, and
            ' returns 0 when no debug symbols are available.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            ' False tells the caller the sheet may be only partly written.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create item statistics report
    ''' </summary>
    Private Function ExportItemStatistics(ByRef oSheet As IWorksheet, ByRef oConnection As OleDb.OleDbConnection) As Boolean
        Try
            'Declarations
            Dim nRow As Integer = 1
            ' After the column labels are written, nCol ends at 15 and is reused as the last
            ' column for header coloring and row striping.
            Dim nCol As Integer = 1

            'Title
            PrintTitle(My.Resources.ReportTitleItemStatistics, nRow, oSheet, 15)

            'Rename sheet
            oSheet.Name = My.Resources.ReportTitleItemStatistics

            'Additional headers
            Dim nHeaderRow1 As Integer = nRow

            ' The first header row groups the 15 data columns into four sections: question 1–3,
            ' summary 4–7, descriptive 8–11 and percentiles 12–15. The same boundaries are reused
            ' for the section borders at the end.
            oSheet(nRow, 1, nRow, 3).Merge()
            oSheet(nRow, 1).Text = My.Resources.Question
            oSheet(nRow, 1).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 1).CellStyle.Font.Bold = True
            oSheet(nRow, 1).CellStyle.Font.Size = 12

            oSheet(nRow, 4, nRow, 7).Merge()
            oSheet(nRow, 4).Text = My.Resources.SummaryStats
            oSheet(nRow, 4).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 4).CellStyle.Font.Bold = True
            oSheet(nRow, 4).CellStyle.Font.Size = 12

            oSheet(nRow, 8, nRow, 11).Merge()
            oSheet(nRow, 8).Text = My.Resources.DescriptiveStats
            oSheet(nRow, 8).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 8).CellStyle.Font.Bold = True
            oSheet(nRow, 8).CellStyle.Font.Size = 12

            oSheet(nRow, 12, nRow, 15).Merge()
            oSheet(nRow, 12).Text = My.Resources.Percentiles
            oSheet(nRow, 12).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 12).CellStyle.Font.Bold = True
            oSheet(nRow, 12).CellStyle.Font.Size = 12

            oSheet(nRow, 1, nRow, 15).BorderAround(ExcelLineStyle.Medium)

            'Title Header
            nRow += 1
            ' Labels are written left to right in the same order as the SELECT list below, because
            ' FillRowWithRow is handed each whole DataRow starting at column 1.
            oSheet(nRow, nCol).Text = My.Resources.Item
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.SampleSize
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Excluded
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Mean
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Variance
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.StdD
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.StdErr
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Skewness
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Kurtosis
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.TValue
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.MAD
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Percentile25
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Median
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.Percentile75
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter
            nCol += 1
            oSheet(nRow, nCol).Text = My.Resources.IQR
            oSheet(nRow, nCol).horizontalAlignment = ExcelHAlign.HAlignCenter

            'Color header background
            oSheet(nHeaderRow1, 1, nRow, nCol).CellStyle.Color = HeaderBackgroundColor

            ' Only the second header row is boxed here; the full-height section borders are drawn
            ' after the data.
            oSheet(nRow, 1, nRow, 15).BorderAround(ExcelLineStyle.Medium)

            'Fetch data from DB
            Dim oTable As New datatable
            ' Returns one row per question in the current data set, with fifteen columns in header
            ' order. The third column adds the blank, multiple, missing and NA counts into one
            ' excluded count. Embedded double quotes in DataSet are doubled to keep it inside the
            ' literal.
            Dim oDA As New OleDb.OleDbDataAdapter("SELECT [Question Name], [Number Valid], [Blank Total] + [Multiple Total] + [Missing Total] + [Number NA] As [Missing NA Total], [Question Mean], [Question Variance], [Question Standard Deviation], [Question Standard Error], [Question Skewness], [Question Kurtosis], QuestionStats.[Question T Value], [Question Mean Absolute Deviation], [Question 25 Percentile], [Question Median], [Question 75 Percentile], [Question Inter Quartile Range] FROM QuestionStats where [data set] = """ & Replace(DataSet, """", """""") & """", oConnection)

            'Load data
            oDA.Fill(oTable)

            'Loop row
            For Each oRow As DataRow In oTable.Rows
                nRow += 1

                'Highlight odd lines
                If ((nRow - nHeaderRow1) Mod 2 = 1) Then
                    ' Striping uses the offset from the first header row. With headers at rows r
                    ' and r+1, data rows r+3, r+5 and so on are colored. The color is set before
                    ' the values are filled, and afterwards columns 2 and 3 get a whole-number
                    ' format.
                    oSheet(nRow, 1, nRow, nCol).CellStyle.Color = AnswerListColor
                End If

                FillRowWithRow(nRow, 1, oSheet, oRow)

                'Change width display 
                oSheet(nRow, 2, nRow, 3).NumberFormat = "#0"
            Next

            'Enclose sections
            oSheet(nHeaderRow1, 1, nRow, 3).BorderAround(ExcelLineStyle.Medium)
            ' Each section is boxed from the first header row down to the last data row. With no
            ' data rows, nRow is still the second header row, so the boxes cover only the headers.
            oSheet(nHeaderRow1, 4, nRow, 7).BorderAround(ExcelLineStyle.Medium)
            oSheet(nHeaderRow1, 8, nRow, 11).BorderAround(ExcelLineStyle.Medium)
            oSheet(nHeaderRow1, 12, nRow, 15).BorderAround(ExcelLineStyle.Medium)

            'Autofit columns
            oSheet.UsedRange.AutofitColumns()

            Return True
        Catch ex As Exception
            ' Same error path as the other reports: log through HandleError with code 9000, then
            ' return False.
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create Test Item Statistics Report
    ''' </summary>
    Private Function ExportTestItemStatistics(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData)) As Boolean
        Try
            ' The thrown exception is caught by this method's own Catch, so a call on non-test
            ' data is logged through HandleError and returns False instead of propagating.
            If Not IsTest Then
                Throw New Exception(My.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.ReportTitleTestItemStats))
            End If

            'Declarations
            Dim nRow As Integer = 1

            'Title
            PrintTitle(My.Resources.ReportTitleTestItemStats, nRow, oSheet, 9)

            'Rename sheet
            oSheet.Name = My.Resources.ReportTitleTestItemStats

            'Additional headers
            Dim nHeaderRow1 As Integer = nRow

            ' Centering is set on both header rows at once, before any merges. The group labels in
            ' the first row span question 1–2, summary 3–6 and test reliability 7–9.
            oSheet(nRow, 1, nRow + 1, 9).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 1, nRow, 9).BorderAround(ExcelLineStyle.Medium)

            oSheet(nRow, 1, nRow, 2).Merge()
            oSheet(nRow, 1).Text = My.Resources.Question

            oSheet(nRow, 3, nRow, 6).Merge()
            oSheet(nRow, 3).Text = My.Resources.SummaryStats

            oSheet(nRow, 7, nRow, 9).Merge()
            oSheet(nRow, 7).Text = My.Resources.TestReliability

            'Title Header 
            nRow += 1
            oSheet(nRow, 1, nRow, 9).BorderAround(ExcelLineStyle.Medium)

            ' Columns 8 and 9 share the percent-correct label because column 9 shows a bar driven
            ' by column 8's value.
            oSheet(nRow, 8, nRow, 9).Merge()
            oSheet(nRow, 1).Text = My.Resources.Question
            oSheet(nRow, 2).Text = My.Resources.Points
            oSheet(nRow, 3).Text = My.Resources.Graded
            oSheet(nRow, 4).Text = My.Resources.Correct
            oSheet(nRow, 5).Text = My.Resources.Incorrect
            oSheet(nRow, 6).Text = If(IsTest, My.Resources.Missing, My.Resources.Excluded)
            oSheet(nRow, 7).Text = My.Resources.PointBiserial
            oSheet(nRow, 8).Text = My.Resources.PercentCorrect

            'Questions
            For Each oQuestion As QuestionData In oQuestions
                ' Subjective questions are skipped, so one row is written per objective question.
                If Not oQuestion.IsSubjective Then
                    'New Line
                    nRow += 1

                    'Question Label
                    oSheet(nRow, 1).Text = oQuestion.QuestionName
                    oSheet(nRow, 2).Number = oQuestion.PointsCorrect
                    oSheet(nRow, 3).Number = oQuestion.TotalResponses
                    oSheet(nRow, 4).Number = oQuestion.NumberCorrect
                    oSheet(nRow, 5).Number = oQuestion.NumberIncorrect
                    oSheet(nRow, 6).Number = oQuestion.NumberInvalid

                    ' -999 marks a point-biserial that could not be computed; the DataInvalidChar
                    ' text is written in place of the number.
                    If oQuestion.PointBiserial = -999 Then
                        oSheet(nRow, 7).Text = My.Resources.DataInvalidChar
                    Else
                        oSheet(nRow, 7).Number = oQuestion.PointBiserial
                    End If
                    oSheet(nRow, 8).Number = oQuestion.PercentCorrect
                    oSheet(nRow, 7, nRow, 8).NumberFormat = My.Resources.NumberFormatDecimal

                    ' The formula is built from the column letter for column 8 plus the row
                    ' number, so column 9 follows the percent-correct value; PrintDataBar then
                    ' decorates that cell.
                    oSheet(nRow, 9).Formula = GetExcelColumnChar(8) + CStr(nRow)
                    PrintDataBar(oSheet, nRow, 9)

                    'Highlight odd lines
                    If (nRow Mod 2 = 0) Then
                        ' Unlike the first two reports, striping here uses the absolute row
                        ' number: even rows are colored no matter where the header starts.
                        oSheet(nRow, 1, nRow, 9).CellStyle.Color = AnswerListColor
                    End If

                    'Align cells
                    oSheet(nRow, 1, nRow, 9).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(nRow, 1, nRow, 9).VerticalAlignment = ExcelVAlign.VAlignCenter
                End If
            Next

            'Enclose sections
            oSheet(nHeaderRow1, 1, nRow, 2).BorderAround(ExcelLineStyle.Medium)
            oSheet(nHeaderRow1, 3, nRow, 6).BorderAround(ExcelLineStyle.Medium)
            oSheet(nHeaderRow1, 7, nRow, 9).BorderAround(ExcelLineStyle.Medium)
            ' Separates column 7 from the merged percent-correct columns 8–9 inside the
            ' reliability section, starting below the group label row. The fixed widths for
            ' columns 8 and 9 are set after AutofitColumns so the autofit does not overwrite them.
            oSheet(nHeaderRow1 + 1, 7, nRow, 7).BorderAround(ExcelLineStyle.Medium)

            'Autofit columns
            oSheet.UsedRange.AutofitColumns()

            'Set width of percent correct column
            oSheet.SetColumnWidth(8, 7)

            'Set width of % column
            oSheet.SetColumnWidth(9, 30)

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create Question Mean Report
    ''' </summary>
    Private Function ExportQuestionMean(ByRef oSheet As IWorksheet, ByRef oQuestions As List(Of QuestionData), ByRef oConnection As OleDb.OleDbConnection) As Boolean
        Try
            'Declarations
            Dim nRow As Integer = 1

            'Fetch data from DB
            Dim oTable As New datatable
            ' Reads name, text, low, high and mean for every question in the data set. The query
            ' runs before anything is written, so a failing query leaves the sheet unchanged.
            Dim oDA As New OleDb.OleDbDataAdapter("SELECT QuestionStats.[Question Name], QuestionStats.[Question Text], QuestionStats.[Question Low], QuestionStats.[Question High], QuestionStats.[Question Mean] FROM QuestionStats where [data set] = """ & Replace(DataSet, """", """""") & """ ", oConnection)
            oDA.Fill(oTable)

            'Title
            PrintTitle(My.Resources.ReportTitleQuestionMean, nRow, oSheet, 7)

            'Rename sheet
            oSheet.Name = My.Resources.ReportTitleQuestionMean

            'Title Header
            Dim nHeaderRow As Integer = nRow
            ' Columns 1–4 hold question, minimum, maximum and mean. Columns 5–7 are merged in the
            ' header over the per-row bar area, which shows the lower bound in 5, the bar in 6 and
            ' the upper bound in 7.
            oSheet(nRow, 1).Text = My.Resources.Question
            oSheet(nRow, 1).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 2).Text = My.Resources.Min
            oSheet(nRow, 2).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 3).Text = My.Resources.Max
            oSheet(nRow, 3).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 4).Text = My.Resources.Mean
            oSheet(nRow, 4).horizontalAlignment = ExcelHAlign.HAlignCenter
            oSheet(nRow, 5, nRow, 7).Merge()

            'Enclose Header
            oSheet(nRow, 1, nRow, 7).BorderAround(ExcelLineStyle.Medium)
            oSheet(nRow, 1, nRow, 7).CellStyle.Color = HeaderBackgroundColor

            'Loop Questions
            Dim oQuestion As QuestionData
            Dim sQuestionName As String
            For Each oRow As DataRow In oTable.Rows
                'Find matching question
                sQuestionName = oRow(0).ToString()
                ' Matches the database row to a QuestionData by exact name. Every returned name
                ' must match one; otherwise oQuestion is Nothing, the MinValue access below
                ' throws, and the report ends through the Catch block.
                oQuestion = oQuestions.FirstOrDefault(Function(question As QuestionData) question.QuestionName = sQuestionName)

                nRow += 1

                'Copy column by column
                oSheet(nRow, 1).Text = If(CType(oRow(1), String) = String.Empty, oRow(0), oRow(1))
                ' Column 1 shows the question text when it is non-empty, otherwise the question
                ' name.
                oSheet(nRow, 1).VerticalAlignment = ExcelVAlign.VAlignCenter

                For nCol As Integer = 2 To 4
                    ' -999 marks a missing low, high or mean. It is overwritten with 0 in the
                    ' DataRow itself, so the percent calculation below also reads 0 for an invalid
                    ' mean.
                    If CDbl(oRow(nCol)) = -999 Then
                        oRow(nCol) = 0
                    End If
                    oSheet(nRow, nCol).Number = oRow(nCol)
                    oSheet(nRow, nCol).NumberFormat = My.Resources.NumberFormatDecimal
                    oSheet(nRow, nCol).HorizontalAlignment = ExcelHAlign.HAlignCenter
                    oSheet(nRow, nCol).VerticalAlignment = ExcelVAlign.VAlignCenter
                Next

                'Draw graph
                oSheet(nRow, 5, nRow, 7).BorderAround(ExcelLineStyle.Thin)

                ' Equal bounds would make the divisor zero, so the bar is set to 0 in that case.
                If oQuestion.MinValue = oQuestion.MaxValue Then
                    oSheet(nRow, 6).Number = 0
                Else
                    'Normalize between 0 and 100%
                    Dim nPercent As Double = (CType(oRow(4), Double) - oQuestion.MinValue) / (oQuestion.MaxValue - oQuestion.MinValue) * 100D
                    Select Case nPercent
                        Case Is < 0
                            nPercent = 0
                        Case Is > 100
                            nPercent = 100
                    End Select
                    oSheet(nRow, 6).Number = nPercent
                End If
                oSheet(nRow, 5).Number = oQuestion.MinValue
                oSheet(nRow, 5).HorizontalAlignment = ExcelHAlign.HAlignRight
                oSheet(nRow, 5).VerticalAlignment = ExcelVAlign.VAlignCenter
                ' Column 6 carries the bar, with the bounds right- and left-aligned on either side
                ' so they sit against its ends. Its width is fixed at 30 after AutofitColumns so
                ' the autofit does not size it.
                PrintDataBar(oSheet, nRow, 6)
                oSheet(nRow, 7).Number = oQuestion.MaxValue
                oSheet(nRow, 7).HorizontalAlignment = ExcelHAlign.HAlignLeft
                oSheet(nRow, 7).VerticalAlignment = ExcelVAlign.VAlignCenter

                'Highlight odd lines
                If (nRow Mod 2 = 0) Then
                    ' Even absolute rows are striped across columns 1–5 only, so the bar cell and
                    ' the upper-bound cell keep no fill.
                    oSheet(nRow, 1, nRow, 5).CellStyle.Color = AnswerListColor
                End If
            Next

            'Autofit columns
            oSheet.UsedRange.AutofitColumns()

            'Set width of column 6
            oSheet.SetColumnWidth(6, 30)

            'Enclose
            oSheet(nHeaderRow, 1, nRow, 7).BorderAround(ExcelLineStyle.Medium)

            Return True
        Catch ex As Exception
            HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region

End Class
