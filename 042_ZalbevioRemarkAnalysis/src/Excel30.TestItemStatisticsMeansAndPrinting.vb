' Builds report worksheets with Syncfusion XlsIO from two shared objects: oStats supplies the
' computed numbers and oRDD supplies the question, answer, group and version definitions, matched
' by the same string keys. Each export starts at row 1 and calls PrintTitle, which moves the row
' cursor past the title block. It then walks the keys in order and writes one row per included
' question, carrying iCurrentRow ByRef through PrintTitle and PrintVersion. Every export catches
' its own exceptions, reports them through basError with code 9000, and returns False instead of
' throwing.
Option Explicit On
Option Strict On

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Syncfusion.XlsIO


Partial Public Class Excel30

    'Master error reference variable

    'Declare Remark Objects

    ' formats

    ''' <summary>
    ''' Exports the Test Item Statistics tab
    ''' </summary>
    ''' <param name="oSheet">Excel Worksheet the statistics will be printed to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportTestItemStatistics(ByRef oSheet As IWorksheet) As Boolean

        ' Becomes True only when the last statement in the Try is reached, so any failure partway
        ' leaves the function returning False.
        Dim bReturnValue As Boolean
        Dim RowStart As Integer
        Dim iCurrentRow As Integer
        Dim sTitle As String

        Try

            ' This tab is only for tests. For surveys the thrown message goes to the Catch below,
            ' which reports it and makes the function return False.
            If (Not IsTest()) Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleTestItemStats))
            End If

            'Start at row 1 (leave some space for the title later)
            iCurrentRow = 1

            'Print the title
            sTitle = My.Resources.ReportTitleTestItemStats
            ' PrintTitle moves iCurrentRow from 1 to 6, so the first version banner or header goes
            ' on row 6. Width 9 matches the nine table columns, and PrintVersion relies on it when
            ' it reads UsedRange.LastColumn.
            PrintTitle(sTitle, iCurrentRow, oSheet, 9)

            'Rename tab
            DirectCast(oSheet, ITabSheet).Name = My.Resources.ReportTitleTestItemStats

            'Loop through stats object looking for data to print
            For Each tmpObject In oStats.First.Keys

                ' Sets the version on oRDD.Questions before the inner loop runs its
                ' oRDD.Questions.Item lookups for this version's keys.
                oRDD.Questions.VersionID = CStr(tmpObject)

                'print group name
                PrintVersion(oSheet, tmpObject, iCurrentRow)

                'Store for boarders
                RowStart = iCurrentRow

                'TITLE
                'Format the header for this section
                oSheet(iCurrentRow, 1, iCurrentRow, 9).CellStyle.Color = HeaderBackgroundColor
                ' The first header row groups columns 1-2, 3-6 and 7-9 into three sections. The
                ' headers on the next row and the outline borders drawn after the loop use the
                ' same column boundaries.
                oSheet(iCurrentRow, 1, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)

                'Put in the headers for this section
                oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
                FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                oSheet(iCurrentRow, 3, iCurrentRow, 6).Merge()
                FillCellWithText(oSheet, iCurrentRow, 3, My.Resources.SummaryStats, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                oSheet(iCurrentRow, 7, iCurrentRow, 9).Merge()
                FillCellWithText(oSheet, iCurrentRow, 7, My.Resources.TestReliability, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                iCurrentRow += 1

                'PUT IN SUMMARY STATS HEADER
                'Format the header for this section
                oSheet(iCurrentRow, 1, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)
                ' The second header row names each column. Columns 8 and 9 are merged under one
                ' percent-correct heading because data rows fill both columns with the same value.
                oSheet(iCurrentRow, 1, iCurrentRow, 9).CellStyle.Color = HeaderBackgroundColor

                'Put in the headers for this section
                oSheet(iCurrentRow, 8, iCurrentRow, 9).Merge()
                FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 2, My.Resources.Points, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 3, My.Resources.Graded, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 4, My.Resources.Correct, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 5, My.Resources.Incorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                ' The guard above has already established that this is a test, so this selection
                ' resolves to the missing-answer label.
                FillCellWithText(oSheet, iCurrentRow, 6, If(IsTest(), My.Resources.Missing, My.Resources.Excluded), ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 7, My.Resources.PointBiserial, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 8, My.Resources.PercentCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)

                'PUT IN QUESTIONS
                'loop over questions (in order) for the current group lookup results from the group object
                For Each tmpQuestion In oStats.First.Item(CStr(tmpObject)).Questions.Keys
                    ' The question definition comes from oRDD and its statistics come from oStats
                    ' under the same key. A key in oStats with no entry in oRDD.Questions would
                    ' throw here and abort the whole tab.
                    Dim oQuestion As RQSRdd100.clsRQSRDDQuestion
                    oQuestion = oRDD.Questions.Item(CStr(tmpQuestion))

                    ' Questions not marked for grading get no row. iCurrentRow advances only for
                    ' included questions, so the rows stay contiguous.
                    If (oQuestion.IncludeGrade) Then
                        Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                        oQuestionStats = oStats.First.Item(CStr(tmpObject)).Questions.Item(CStr(tmpQuestion))

                        iCurrentRow += 1
                        'Put in info for question
                        FillCellWithText(oSheet, iCurrentRow, 1, oQuestion.Name, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestion.Points.Correct, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                        ' Graded shows the version-level NumTests count, so every question row in
                        ' one version section shows the same number.
                        FillCellWithValue(oSheet, iCurrentRow, 3, oStats.First.Item(CStr(tmpObject)).Test.NumTests, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.NumCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 5, oQuestionStats.NumIncorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 6, oQuestionStats.NumMissing, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 7, oQuestionStats.QuestionPointBiserial, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignCenter, Nothing)
                        ' Column 8 shows percent correct as a number. Column 9 gets the same value
                        ' and then a data bar that hides the number, so the two cells read as
                        ' figure and bar.
                        FillCellWithValue(oSheet, iCurrentRow, 8, oQuestionStats.QuestionPercentCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignCenter, Nothing)
                        FillCellWithValue(oSheet, iCurrentRow, 9, oQuestionStats.QuestionPercentCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                        PrintDataBar(oSheet, iCurrentRow, 9)

                        ' Shading depends on the absolute sheet row and not on the question index.
                        ' The first data row's colour therefore depends on where the section
                        ' starts.
                        If (iCurrentRow Mod 2 = 0) Then
                            oSheet(iCurrentRow, 1, iCurrentRow, 9).CellStyle.Color = AnswerListColor
                        End If

                    End If
                Next

                ' The outlines run from the first header row to the last data row, one per column
                ' section. If a version has no included questions, they enclose only the two
                ' header rows.
                oSheet(RowStart, 1, iCurrentRow, 2).BorderAround(ExcelLineStyle.Medium)
                oSheet(RowStart, 3, iCurrentRow, 6).BorderAround(ExcelLineStyle.Medium)
                oSheet(RowStart, 7, iCurrentRow, 9).BorderAround(ExcelLineStyle.Medium)
                ' An extra outline around column 7 from the second header row down separates the
                ' point-biserial column from the percent-correct pair.
                oSheet(RowStart + 1, 7, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)

                'formatting for the next version section
                iCurrentRow += 2
            Next

            ' Column widths are fixed after autofit because autofit would otherwise resize them.
            ' The wide column 9 gives the data bars room.
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(8, 7)
            oSheet.SetColumnWidth(9, 30)
            bReturnValue = True

        Catch ex As Exception
            '9000 is a special error that will handle this error as a message to the user and not a bug
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ' The error has already been reported in the Catch, so returning False lets the caller
            ' know this tab was not completed.
            bReturnValue = False
        End Try

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Exports the Question Mean tab
    ''' </summary>
    ''' <param name="oSheet">Excel Worksheet the statistics will be printed to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportQuestionMean(ByRef oSheet As IWorksheet) As Boolean

        Dim bReturnValue As Boolean
        Dim iCurrentRow As Integer
        Dim sTitle As String
        ' Holds the question mean rescaled to 0-100 across the answer code range. The data bar in
        ' column 6 draws this value.
        Dim QuestionPercentCorrect As Double
        Dim iTableStart As Integer

        Try

            ' This tab is only for surveys, the reverse of the test-only guard in
            ' ExportTestItemStatistics. A test run ends up in the Catch and returns False.
            If (IsTest()) Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleQuestionMean))
            End If

            'Start at row 1 (leave some space for the title later)
            iCurrentRow = 1

            'Print the title
            sTitle = My.Resources.ReportTitleQuestionMean
            PrintTitle(sTitle, iCurrentRow, oSheet, 7)

            'Rename tab
            DirectCast(oSheet, ITabSheet).Name = My.Resources.ReportTitleQuestionMean

            ' Marks the header row, which is row 6 after PrintTitle. The outer border drawn at the
            ' end starts here.
            iTableStart = iCurrentRow

            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, 2, My.Resources.Min, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, 3, My.Resources.Max, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, 4, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            ' Columns 5-7 form one scale area under a merged, blank header. Data rows put the low
            ' code, the bar and the high code in these three cells.
            oSheet(iCurrentRow, 5, iCurrentRow, 7).Merge()

            oSheet(iCurrentRow, 1, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)
            oSheet(iCurrentRow, 1, iCurrentRow, 7).CellStyle.Color = HeaderBackgroundColor

            'PUT IN QUESTIONS
            'loop over questions (in order) for the current group lookup results from the group object
            For Each tmpQuestion In oStats.First.First.Questions.Keys
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion
                oQuestion = oRDD.Questions.Item(CStr(tmpQuestion))

                ' Uses IncludeTally, not IncludeGrade, to choose the questions listed here.
                If (oQuestion.IncludeTally) Then
                    Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                    oQuestionStats = oStats.First.First.Questions.Item(CStr(tmpQuestion))

                    iCurrentRow += 1
                    'Put in info for question
                    FillCellWithText(oSheet, iCurrentRow, 1, If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter)
                    FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.QuestionLow, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.QuestionHigh, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.QuestionMean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                    oSheet(iCurrentRow, 5, iCurrentRow, 7).BorderAround(ExcelLineStyle.Thin)

                    ' When the low and high codes are equal the range is zero. The code writes 0
                    ' instead of dividing by zero.
                    If oQuestion.Answers.LowCode = oQuestion.Answers.HighCode Then
                        FillCellWithValue(oSheet, iCurrentRow, 6, 0, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    Else
                        ' The position of the mean between the low and high codes, as a percent.
                        ' Example: low 1, high 5, mean 4 gives (4-1)/(5-1)*100 = 75. A mean of 0.5
                        ' gives -12.5, which the Select below clamps to 0.
                        QuestionPercentCorrect = (oQuestionStats.QuestionMean - oQuestion.Answers.LowCode) / (oQuestion.Answers.HighCode - oQuestion.Answers.LowCode) * 100
                        Select Case QuestionPercentCorrect
                            Case Is < 0
                                QuestionPercentCorrect = 0
                            Case Is > 100
                                QuestionPercentCorrect = 100
                        End Select
                        FillCellWithValue(oSheet, iCurrentRow, 6, QuestionPercentCorrect, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If

                    ' The low and high codes sit on either side of the bar, right-aligned and
                    ' left-aligned, so the bar reads as a scale between them.
                    FillCellWithValue(oSheet, iCurrentRow, 5, oQuestion.Answers.LowCode, ExcelHAlign.HAlignRight, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                    PrintDataBar(oSheet, iCurrentRow, 6)
                    FillCellWithValue(oSheet, iCurrentRow, 7, oQuestion.Answers.HighCode, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    If (iCurrentRow Mod 2 = 0) Then
                        ' Shading covers columns 1-5 only, so the bar cell and the high-code cell
                        ' stay unshaded.
                        oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = AnswerListColor
                    End If

                End If
            Next


            oSheet.UsedRange.AutofitColumns()
            ' Column 6 is widened after autofit so that autofit does not shrink the bar column.
            oSheet.SetColumnWidth(6, 30)

            ' Drawn after the loop so the outline spans from the header row to the last question
            ' row written.
            oSheet(iTableStart, 1, iCurrentRow, 7).BorderAround(ExcelLineStyle.Medium)
            bReturnValue = True

        Catch ex As Exception
            '9000 is a special error that will handle this error as a message to the user and not a bug
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            ' Returns False after the error has been reported, so the caller treats this tab as
            ' not produced.
            bReturnValue = False
        End Try

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Export the Analysis Group tab
    ''' </summary>
    ''' <param name="oSheet">Excel Worksheet the statistics will be printed to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportAnalysisGroup(ByRef oSheet As IWorksheet) As Boolean

        Dim bReturnValue As Boolean
        Dim iCurrentRow As Integer
        Dim sTitle As String
        ' Reused across groups and questions, and reassigned on every row before it is written.
        Dim QuestionPercentCorrect As Double
        Dim iTableStart As Integer

        ' There is no test or survey guard here, so this tab is produced for both kinds of data.
        Try

            'Start at row 1 (leave some space for the title later)
            iCurrentRow = 1

            'Print the title
            sTitle = My.Resources.ReportTitleAnalysisGroup
            ' The title spans five columns to match each group table: question, mean and the
            ' three-cell scale.
            PrintTitle(sTitle, iCurrentRow, oSheet, 5)

            'Rename tab
            DirectCast(oSheet, ITabSheet).Name = My.Resources.ReportTitleAnalysisGroup

            'Loop through stats object looking for data to print
            For Each tmpUnisonID In oRDD.Groups.Keys

                'print group name
                iTableStart = iCurrentRow
                ' The group name row opens each table and also marks the top of the border drawn
                ' after the questions.
                FillCellWithText(oSheet, iCurrentRow, 1, oRDD.Groups.Item(CStr(tmpUnisonID)).Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                iCurrentRow += 1

                FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                FillCellWithText(oSheet, iCurrentRow, 2, My.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                oSheet(iCurrentRow, 3, iCurrentRow, 5).Merge()

                oSheet(iCurrentRow, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium)
                oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = HeaderBackgroundColor

                'PUT IN QUESTIONS
                'loop over questions (in order) for the current group lookup results from the group object
                For Each tmpQuestion In oStats.Item(CStr(tmpUnisonID)).First.Questions.Keys
                    Dim oQuestion As RQSRdd100.clsRQSRDDQuestion
                    oQuestion = oRDD.Questions.Item(CStr(tmpQuestion))

                    If (oQuestion.IncludeTally) Then
                        Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                        oQuestionStats = oStats.Item(CStr(tmpUnisonID)).First.Questions.Item(CStr(tmpQuestion))

                        iCurrentRow += 1
                        'Put in info for question
                        FillCellWithText(oSheet, iCurrentRow, 1, If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter)
                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.QuestionMean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                        oSheet(iCurrentRow, 3, iCurrentRow, 5).BorderAround(ExcelLineStyle.Thin)

                        ' Equal low and high codes leave no range to scale over, so the bar value
                        ' is 0.
                        If oQuestion.Answers.LowCode = oQuestion.Answers.HighCode Then
                            QuestionPercentCorrect = 0
                        Else
                            ' Same rescaling as in ExportQuestionMean. Example: low 0, high 10,
                            ' mean 12 gives 120, which is clamped to 100.
                            QuestionPercentCorrect = (oQuestionStats.QuestionMean - oQuestion.Answers.LowCode) / (oQuestion.Answers.HighCode - oQuestion.Answers.LowCode) * 100
                            Select Case QuestionPercentCorrect
                                Case Is < 0
                                    QuestionPercentCorrect = 0
                                Case Is > 100
                                    QuestionPercentCorrect = 100
                            End Select
                        End If
                        FillCellWithValue(oSheet, iCurrentRow, 4, QuestionPercentCorrect, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestion.Answers.LowCode, ExcelHAlign.HAlignRight, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                        PrintDataBar(oSheet, iCurrentRow, 4)
                        FillCellWithValue(oSheet, iCurrentRow, 5, oQuestion.Answers.HighCode, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)


                        ' The parity of the absolute row decides shading, so alternating rows
                        ' continue across group tables rather than restarting for each group.
                        If (iCurrentRow Mod 2 = 0) Then
                            oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = AnswerListColor
                        End If

                    End If
                Next

                ' Runs once per group. Each pass autofits the used range again and then resets
                ' column 4 to 30, so the bar column keeps its width after the last group.
                oSheet.UsedRange.AutofitColumns()
                oSheet.SetColumnWidth(4, 30)
                oSheet(iTableStart, 1, iCurrentRow, 5).BorderAround(ExcelLineStyle.Medium)
                ' Moving two rows down leaves one blank row before the next group's name row.
                iCurrentRow += 2
            Next

            bReturnValue = True

        Catch ex As Exception
            '9000 is a special error that will handle this error as a message to the user and not a bug
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            bReturnValue = False
        End Try

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Joins a number and a title with a spaced dash, for example "3" and "Means" gives "3 -
    ''' Means".
    ''' </summary>
    Private Function ReportName(ReportNumber As String, ReportTitle As String) As String
        Return $"{ReportNumber} - {ReportTitle}"
    End Function

    ''' <summary>
    ''' puts the version ID on the tab
    ''' </summary>
    ''' <param name="oSheet"></param>
    ''' <param name="vVersionKey"></param>
    ''' <param name="iCurrentRow"></param>
    Private Sub PrintVersion(ByRef oSheet As IWorksheet, vVersionKey As Object, ByRef iCurrentRow As Integer)

        'Print version ID (only if more than one version)
        If (oStats.First.Count > 1) Then
            ' Prints the banner only when the first entry of oStats holds more than one version
            ' key. The banner spans to the sheet's last used column, which the earlier PrintTitle
            ' call has already pushed out to the table width.
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).Merge()
            ' The banner row is made 1.5 times its current height to fit the larger 14-point bold
            ' text.
            oSheet.SetRowHeight(iCurrentRow, oSheet.GetRowHeight(iCurrentRow) * 1.5)
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Color = HeaderBackgroundColor
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Font.Size = 14
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Font.Bold = True
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).IndentLevel = 5
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).VerticalAlignment = ExcelVAlign.VAlignCenter
            oSheet(iCurrentRow, 1, iCurrentRow, oSheet.UsedRange.LastColumn).BorderAround(ExcelLineStyle.Medium)
            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Version & ": " & oRDD.Versions.Item(CStr(vVersionKey)).ID, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' The cursor moves down only when a banner is printed. With a single version the
            ' section header takes the row the banner would have used.
            iCurrentRow = iCurrentRow + 1
        End If
    End Sub

    ''' <summary>
    ''' Setup a standard title to put on each sheet
    ''' </summary>
    ''' <param name="Title">Title to set on the page</param>
    ''' <param name="iCurrentRow">current location in oSheet</param>
    ''' <param name="oSheet">location to write to</param>
    ''' <remarks></remarks>
    Private Sub PrintTitle(ByRef Title As String, ByRef iCurrentRow As Integer, ByRef oSheet As IWorksheet, ByVal iWidth As Integer)
        ' Example starting from row 1: the title is merged over rows 2-3, the tagline goes on row
        ' 4, and the cursor ends at 6, leaving row 5 blank.
        Try
            iCurrentRow = iCurrentRow + 1
            ' Despite the name, this holds the first title row, and the colour, alignment and
            ' border ranges below start from it.
            Dim StartTitleCol As Integer = iCurrentRow

            oSheet(iCurrentRow, 1, iCurrentRow + 1, iWidth).Merge()
            FillCellWithText(oSheet, iCurrentRow, 1, Title, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' iCurrentRow still equals StartTitleCol here, so this range is the single title row.
            oSheet(StartTitleCol, 1, iCurrentRow, iWidth).CellStyle.Color = TitleBackgroundColor

            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Color = ExcelKnownColors.White
            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Size = 20
            iCurrentRow += 2

            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).Merge()
            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.ZalbevioTagline, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

            ' The indent, alignment and outline run from the title row through the tagline row, so
            ' they cover the title and tagline as one block.
            oSheet(StartTitleCol, 1, iCurrentRow, iWidth).IndentLevel = 5
            oSheet(StartTitleCol, 1, iCurrentRow, iWidth).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet(StartTitleCol, 1, iCurrentRow, iWidth).VerticalAlignment = ExcelVAlign.VAlignCenter
            oSheet(StartTitleCol, 1, iCurrentRow, iWidth).BorderAround(ExcelLineStyle.Medium)

            iCurrentRow += 2
        Catch ex As Exception
            ' Rethrows unchanged, so the calling export's Catch reports the error and returns
            ' False.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds a data-bar conditional format to a single cell. The bar is scaled between the fixed
    ''' numbers 0 and 100, so a cell's bar length depends only on its own value and not on
    ''' neighbouring cells.
    ''' </summary>
    Private Function PrintDataBar(oSheet As IWorksheet, iCurrentRow As Integer, iCurrentCol As Integer) As IDataBar
        Dim condFormat As IConditionalFormat = oSheet(iCurrentRow, iCurrentCol).ConditionalFormats.AddCondition()
        condFormat.FormatType = ExcelCFType.DataBar
        Dim dataBar As IDataBar = condFormat.DataBar
        dataBar.MinPoint.Type = ConditionValueType.[Number]
        dataBar.MinPoint.Value = CStr(0)
        dataBar.MaxPoint.Type = ConditionValueType.[Number]
        dataBar.MaxPoint.Value = CStr(100)
        dataBar.PercentMin = 0
        dataBar.PercentMax = 100
        ' Hides the cell's number so only the bar shows. Where the value should also be read, the
        ' callers print it in an adjacent cell.
        dataBar.ShowValue = False
        dataBar.HasGradientFill = False
        dataBar.BarColor = TitleBackgroundColor

        ' Returned for possible further styling, but every call in these exports ignores the
        ' result.
        Return dataBar
    End Function

End Class
