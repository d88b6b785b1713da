' Builds three Excel report sheets with Syncfusion XlsIO: per-question test item statistics for
' each form version, question min/max/mean for surveys, and question means for each analysis
' group. Each export writes a title block with PrintTitle, then header rows, then one row per
' question, and advances a shared row counter by reference. Question definitions come from
' oRDD.Questions and the numbers from oStats, looked up under the same question keys. Each rating
' or percent column gets a 0 to 100 data bar from PrintDataBar. Any exception, including a wrong
' report type, is passed to HandleError and the export returns False.
Imports Zalbevio.Remark.Analysis.Definition.Interop
Imports Syncfusion.XlsIO
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports System.Reflection
Imports Microsoft.VisualBasic


Partial Public Class Excel36

#Region "Create the Excel File"

    ''' <summary>
    ''' Throws on purpose when the loaded form is not a test; its own Catch turns that into a
    ''' HandleError call and a False result, so callers only see the Boolean. The sheet is laid out
    ''' as one block per version key found in the first entry of oStats.
    ''' </summary>
    Private Function ExportTestItemStatistics(ByRef oSheet As IWorksheet) As Boolean
        '-------------------------------------------------------------------------------------------------
        ' Purpose: Export the test item statistics report.
        '
        ' Parameters:
        '   oSheet - the work sheet to export to.
        '
        ' Returns: True on success else false on failure
        '
        ' Notes:
        '       - The report will only be generated for a test not a survey.
        '-------------------------------------------------------------------------------------------------

        Try
            Dim iRow As Integer
            Dim iCurrentRowStart As Integer
            Dim vVersionKey As String
            Dim oVersion As Object


            ' A test item statistics report only applies to tests, not surveys.
            If Not IsTest() Then
                ' The message text is built from a resource format string with the report title
                ' filled in.
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleTestItemStats))
            End If

            ' Start printing
            iRow = 1
            ' PrintTitle moves iRow past the title and tagline rows, so the version row or table
            ' header starts below them.
            PrintTitle(My.Resources.ReportTitleTestItemStats, iRow, oSheet, 9)
            oSheet.Name = My.Resources.ReportTitleTestItemStats

            ' The first entry of oStats is indexed by version key, and each version gets its own
            ' block.
            For Each oVersion In oStats.First.Keys
                vVersionKey = oVersion
                ' Set before any oRDD.Questions lookup in this pass, so the question definitions
                ' below are read for the version being printed.
                oRDD.Questions.VersionID = vVersionKey

                ' Print the version key/identifier to a new row.
                PrintVersion(oSheet, oVersion, iRow)

                ' Print the header.
                iCurrentRowStart = iRow
                ' fill in header
                oSheet.Range(iRow, 1, iRow, 9).CellStyle.Color = Me.HeaderBackgroundColor
                ' The first header row groups the columns under three merged captions: question
                ' (1-2), summary stats (3-6) and reliability (7-9).
                oSheet.Range(iRow, 1, iRow, 9).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iRow, 1, iRow, 2).Merge()
                FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter)
                oSheet.Range(iRow, 3, iRow, 6).Merge()
                FillCellWithText(oSheet, iRow, 3, My.Resources.SummaryStats, ExcelHAlign.HAlignCenter)
                oSheet.Range(iRow, 7, iRow, 9).Merge()
                FillCellWithText(oSheet, iRow, 7, My.Resources.TestReliability, ExcelHAlign.HAlignCenter)

                iRow = iRow + 1
                oSheet.Range(iRow, 1, iRow, 9).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iRow, 1, iRow, 9).CellStyle.Color = Me.HeaderBackgroundColor
                ' Columns 8 and 9 share the percent-correct caption: column 8 holds the number and
                ' column 9 the bar.
                oSheet.Range(iRow, 8, iRow, 9).Merge()
                FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 2, My.Resources.Points, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 3, My.Resources.Graded, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 4, My.Resources.Correct, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 5, My.Resources.Incorrect, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 6, If(Me.IsTest, My.Resources.Missing, My.Resources.Excluded), ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 7, My.Resources.PointBiserial, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 8, My.Resources.PercentCorrect, ExcelHAlign.HAlignCenter)

                ' Rows follow the key order of this version's question statistics, and each
                ' definition is looked up by the same key.
                For Each oQuestion In oStats.First()(oVersion).Questions.Keys
                    Dim oQuestionDef As Question = oRDD.Questions(oQuestion)

                    ' Questions not marked for grading are skipped without taking a row.
                    If oQuestionDef.IncludeGrade Then
                        Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First()(oVersion).Questions(oQuestion)
                        ' Each row is written after iRow is advanced, so the last value of iRow is
                        ' the last printed row and the borders below can use it.
                        iRow = iRow + 1
                        ' Question Name
                        FillCellWithText(oSheet, iRow, 1, oQuestionDef.Name, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)

                        ' Points
                        FillCellWithValue(oSheet, iRow, 2, oQuestionDef.Points.Correct, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                        ' Num Tests
                        FillCellWithValue(oSheet, iRow, 3, oStats.First()(oVersion).Test.NumTests, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)

                        ' Num Correct
                        FillCellWithValue(oSheet, iRow, 4, oQuestionStats.NumCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)

                        'Num Incorrect
                        FillCellWithValue(oSheet, iRow, 5, oQuestionStats.NumIncorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)

                        ' Num Missing
                        FillCellWithValue(oSheet, iRow, 6, oQuestionStats.NumMissing, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)

                        ' PointBiserial
                        FillCellWithValue(oSheet, iRow, 7, oQuestionStats.QuestionPointBiserial, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignCenter, Nothing)

                        ' Percent Correct
                        FillCellWithValue(oSheet, iRow, 8, oQuestionStats.QuestionPercentCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignCenter, Nothing)

                        ' Bar Graph
                        FillCellWithValue(oSheet, iRow, 9, oQuestionStats.QuestionPercentCorrect, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                        ' Column 9 repeats the percent correct so the data bar has a value to
                        ' scale. The number itself is hidden by the bar's ShowValue setting.
                        PrintDataBar(oSheet, iRow, 9)

                        ' Shading follows the sheet row number, not the question's position. Which
                        ' questions are shaded therefore depends on how many rows come before the
                        ' table.
                        If (iRow Mod 2 = 0) Then ' change background color of each alternating row
                            oSheet.Range(iRow, 1, iRow, 9).CellStyle.Color = Me.AnswerListColor
                        End If
                    End If
                Next

                ' Draws boxes around the three column groups, from the first header row down to
                ' the last question row.
                oSheet.Range(iCurrentRowStart, 1, iRow, 2).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iCurrentRowStart, 3, iRow, 6).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iCurrentRowStart, 7, iRow, 9).BorderAround(ExcelLineStyle.Medium)
                ' Starts one row lower so the point-biserial column gets its own box under the
                ' merged reliability caption.
                oSheet.Range(iCurrentRowStart + 1, 7, iRow, 7).BorderAround(ExcelLineStyle.Medium)

                ' Leaves one blank row between version blocks.
                iRow = iRow + 2 ' Add a row between versions.
            Next

            ' Formatting
            oSheet.UsedRange.AutofitColumns()
            ' Set after the autofit so these fixed widths override it. The bar column gets a width
            ' of 30.
            oSheet.SetColumnWidth(8, 7)
            oSheet.SetColumnWidth(9, 30)

            Return True
        Catch ex As Exception
            ' Logs the full exception text, a line number taken from it, the assembly-qualified
            ' method name and code 9000.
            HandleError(oError,
                        GetLineNumber(ex.ToString),
                        ex.ToString,
                        Assembly.GetExecutingAssembly.GetName.Name & "." & MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Survey-only counterpart of the test report. It uses the statistics of the first entry and
    ''' that entry's first version, and adds a marker bar that places each question's mean between
    ''' its lowest and highest answer codes.
    ''' </summary>
    Private Function ExportQuestionMean(ByRef oSheet As IWorksheet) As Boolean
        '--------------------------------------------------------------------------------------------
        ' Purpose: Exports the questions mean values
        '
        ' Parameters:
        '       oSheet - the sheet to fill with data
        '--------------------------------------------------------------------------------------------
        Try
            Dim iRow As Integer
            Dim iCurrentRowStart As Integer
            Dim dPercentIndent As Double

            ' Means Report does not apply to Tests.
            If Me.IsTest() Then
                ' Throwing here sends control to this method's Catch, which logs the error and
                ' returns False.
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.ReportTitleQuestionMean))
            End If

            iRow = 1
            PrintTitle(My.Resources.ReportTitleQuestionMean, iRow, oSheet, 7)
            oSheet.Name = My.Resources.ReportTitleQuestionMean

            ' Print table headings
            iCurrentRowStart = iRow
            ' Only one header row is used. Columns 5 to 7 are merged below it to sit over the
            ' low-code, bar and high-code cells.
            FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter)
            FillCellWithText(oSheet, iRow, 2, My.Resources.Min, ExcelHAlign.HAlignCenter)
            FillCellWithText(oSheet, iRow, 3, My.Resources.Max, ExcelHAlign.HAlignCenter)
            FillCellWithText(oSheet, iRow, 4, My.Resources.Mean, ExcelHAlign.HAlignCenter)
            oSheet.Range(iRow, 5, iRow, 7).Merge()
            oSheet.Range(iRow, 1, iRow, 7).BorderAround(ExcelLineStyle.Medium)
            oSheet.Range(iRow, 1, iRow, 7).CellStyle.Color = Me.HeaderBackgroundColor

            For Each oQuestion In oStats.First().First.Questions.Keys()

                Dim oQDef As Question
                oQDef = oRDD.Questions(oQuestion)

                ' Only questions with IncludeTally set get a row.
                If oQDef.IncludeTally Then
                    Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First().First().Questions(oQuestion)

                    iRow = iRow + 1

                    ' Question Name Column
                    If String.IsNullOrWhiteSpace(oQDef.Text) Then
                        ' Falls back to the question name when the question text is empty or only
                        ' white space.
                        FillCellWithText(oSheet, iRow, 1, oQDef.Name, , ExcelVAlign.VAlignCenter)
                    Else
                        FillCellWithText(oSheet, iRow, 1, oQDef.Text, , ExcelVAlign.VAlignCenter)
                    End If

                    ' Minimum Value
                    FillCellWithValue(oSheet, iRow, 2, oQuestionStats.QuestionLow, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    ' Maximum Value
                    FillCellWithValue(oSheet, iRow, 3, oQuestionStats.QuestionHigh, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    ' Mean Value
                    FillCellWithValue(oSheet, iRow, 4, oQuestionStats.QuestionMean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    ' Start of questions rating graph:
                    oSheet.Range(iRow, 5, iRow, 7).BorderAround(ExcelLineStyle.Thin)
                    ' When both answer codes are the same, the range has no width, so the bar
                    ' value is set to 0 instead of dividing by zero.
                    If oQDef.Answers.LowCode() = oQDef.Answers.HighCode() Then
                        FillCellWithValue(oSheet, iRow, 6, 0, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    Else

                        ' This determines the indent of the * in the Mean Bar.
                        dPercentIndent = ((oQuestionStats.QuestionMean - oQDef.Answers.LowCode()) / (oQDef.Answers.HighCode() - oQDef.Answers.LowCode())) * 100

                        ' Clamps the position to the data bar's 0 to 100 scale. For example, low
                        ' 1, high 5 and mean 4 give (4 - 1) / (5 - 1) * 100 = 75, while a mean of
                        ' 6 would give 125 and is cut to 100.
                        Select Case dPercentIndent
                            Case Is < 0
                                dPercentIndent = 0
                            Case Is > 100
                                dPercentIndent = 100
                        End Select

                        FillCellWithValue(oSheet, iRow, 6, dPercentIndent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    End If

                    ' The low and high codes sit on either side of the bar, right- and
                    ' left-aligned, so the bar reads as a scale from one to the other.
                    FillCellWithValue(oSheet, iRow, 5, oQDef.Answers.LowCode(), ExcelHAlign.HAlignRight, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    PrintDataBar(oSheet, iRow, 6)

                    FillCellWithValue(oSheet, iRow, 7, oQDef.Answers.HighCode(), ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                    If (iRow Mod 2 = 0) Then ' change the color of every other line
                        ' Shades only columns 1 to 5, so the bar cell in column 6 and the high
                        ' code in column 7 keep their own fill.
                        oSheet.Range(iRow, 1, iRow, 5).CellStyle.Color = Me.AnswerListColor
                    End If
                End If

            Next

            ' Formatting
            oSheet.UsedRange.AutofitColumns()
            oSheet.SetColumnWidth(6, 30)
            ' The outer border runs from the header row to the last question row.
            oSheet.Range(iCurrentRowStart, 1, iRow, 7).BorderAround(ExcelLineStyle.Medium)

            Return True
        Catch ex As Exception
            HandleError(oError,
                        GetLineNumber(ex.ToString),
                        ex.ToString,
                        Assembly.GetExecutingAssembly.GetName.Name & "." & MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one table per analysis group in oRDD.Groups, using the first version's statistics
    ''' that oStats holds under the same group key. A group key with no matching oStats entry raises
    ''' an exception, and the whole export returns False.
    ''' </summary>
    Private Function ExportAnalysisGroup(ByRef oSheet As IWorksheet) As Boolean
        '--------------------------------------------------------------------------------------------
        ' Purpose: Exports analysis group data
        '
        ' Parameters:
        '       oSheet - the sheets to fill with data
        '--------------------------------------------------------------------------------------------
        Try
            Dim iRow As Integer
            Dim iCurrentRowStart As Integer
            Dim dPercentIndent As Double

            iRow = 1
            PrintTitle(My.Resources.ReportTitleAnalysisGroup, iRow, oSheet, 5)
            oSheet.Name = My.Resources.ReportTitleAnalysisGroup

            For Each sGroup As String In oRDD.Groups.Keys

                ' The block's border starts at the group name row, so the name is boxed with its
                ' table.
                iCurrentRowStart = iRow

                ' Print the group name and column headings
                FillCellWithText(oSheet, iRow, 1, oRDD.Groups(sGroup).Name)
                iRow = iRow + 1
                FillCellWithText(oSheet, iRow, 1, My.Resources.Question, ExcelHAlign.HAlignCenter)
                FillCellWithText(oSheet, iRow, 2, My.Resources.Mean, ExcelHAlign.HAlignCenter)
                oSheet.Range(iRow, 3, iRow, 5).Merge()
                oSheet.Range(iRow, 1, iRow, 5).BorderAround(ExcelLineStyle.Medium)
                oSheet.Range(iRow, 1, iRow, 5).CellStyle.Color = Me.HeaderBackgroundColor

                ' Each group's question list comes from that group's own statistics, so groups can
                ' list different questions.
                For Each oQuestion In oStats.Item(sGroup).First.Questions.Keys()

                    Dim oQDef As Question
                    oQDef = oRDD.Questions(oQuestion)

                    If oQDef.IncludeTally Then
                        Dim oQuestionStats As RQSStats107.clsRQSQuestionStats
                        oQuestionStats = oStats(sGroup).First().Questions(oQuestion)
                        iRow = iRow + 1

                        ' Question Name Column
                        If String.IsNullOrWhiteSpace(oQDef.Text) Then
                            FillCellWithText(oSheet, iRow, 1, oQDef.Name, , ExcelVAlign.VAlignCenter)
                        Else
                            FillCellWithText(oSheet, iRow, 1, oQDef.Text, , ExcelVAlign.VAlignCenter)
                        End If

                        ' Mean Value
                        FillCellWithValue(oSheet, iRow, 2, oQuestionStats.QuestionMean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                        ' Start of questions rating graph:
                        oSheet.Range(iRow, 3, iRow, 5).BorderAround(ExcelLineStyle.Thin)

                        ' Same mean-position rule as the question mean report: a range of zero
                        ' width gives 0, otherwise the value is scaled and clamped to 0 to 100.
                        If oQDef.Answers.LowCode() = oQDef.Answers.HighCode() Then
                            ' Set length of bar if N/A
                            dPercentIndent = 0
                        Else

                            ' This determines the indent of the * in the Mean Bar.
                            dPercentIndent = ((oQuestionStats.QuestionMean - oQDef.Answers.LowCode()) / (oQDef.Answers.HighCode() - oQDef.Answers.LowCode())) * 100

                            Select Case dPercentIndent
                                Case Is < 0
                                    dPercentIndent = 0
                                Case Is > 100
                                    dPercentIndent = 100
                            End Select

                        End If

                        ' Column 4 holds the bar value, with the low code in column 3 and the high
                        ' code in column 5 on either side.
                        FillCellWithValue(oSheet, iRow, 4, dPercentIndent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithValue(oSheet, iRow, 3, oQDef.Answers.LowCode(), ExcelHAlign.HAlignRight, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                        PrintDataBar(oSheet, iRow, 4)

                        FillCellWithValue(oSheet, iRow, 5, oQDef.Answers.HighCode(), ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                        If (iRow Mod 2 = 0) Then ' change the color of every other line
                            oSheet.Range(iRow, 1, iRow, 5).CellStyle.Color = Me.AnswerListColor
                        End If
                    End If

                Next

                ' Formatting
                oSheet.UsedRange.AutofitColumns()
                ' Runs once per group, so the widths are set again after every table. The final
                ' widths come from the last group's pass.
                oSheet.SetColumnWidth(4, 30)
                oSheet.Range(iCurrentRowStart, 1, iRow, 5).BorderAround(ExcelLineStyle.Medium)

                ' Set the iRow for the next Analysis Group
                iRow = iRow + 2
            Next
            ' With no groups, only the title is written and the method still returns True.
            Return True
        Catch ex As Exception
            HandleError(oError,
                        GetLineNumber(ex.ToString),
                        ex.ToString,
                        Assembly.GetExecutingAssembly.GetName.Name & "." & MethodInfo.GetCurrentMethod().Name, 9000)
            Return False
        End Try

    End Function

#End Region

#Region "Useful Functions"

    ''' <summary>
    ''' Joins a report number and title with a spaced dash, for example "4" and "Means" give "4 -
    ''' Means".
    ''' </summary>
    Private Function ReportName(ReportNumber As String, ReportTitle As String) As String
        ReportName = String.Format("{0} - {1}", ReportNumber, ReportTitle)
    End Function

    ''' <summary>
    ''' Writes a version banner only when the first entry of oStats holds more than one version. The
    ''' row counter moves down only when a banner is written, so with a single version the table
    ''' header takes that row.
    ''' </summary>
    Private Sub PrintVersion(ByRef oSheet As IWorksheet, vVersionKey As Object, ByRef iCurrentRow As Integer, Optional iCurrentCol As Integer = 1)
        '--------------------------------------------------------------------------------------------
        ' Purpose: Exports a version key and identifier to the spreadsheet if more than one version key.
        '--------------------------------------------------------------------------------------------
        'PURPOSE: Prints version name of forms
        '
        'PARAMETERS: iCurrentRow - Used to keep track of what row to print the title.
        '            Optional iCurrentCol - For printing to the right of table without departing
        '            from standard "1" column in main module.
        '--------------------------------------------------------------------------------------------

        If (oStats.First.Count > 1) Then ' text if doing more than one form version

            ' The banner spans up to the last column already in use. In the test report that is
            ' column 9, because the title block is already that wide.
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).Merge()
            ' Makes the banner row 1.5 times its current height.
            oSheet.SetRowHeight(iCurrentRow, oSheet.GetRowHeight(iCurrentRow) * 1.5)
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Color = Me.HeaderBackgroundColor
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Font.Size = 14
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).CellStyle.Font.Bold = True
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).IndentLevel = 5
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).HorizontalAlignment = ExcelHAlign.HAlignLeft
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).VerticalAlignment = ExcelVAlign.VAlignCenter
            oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, oSheet.UsedRange.LastColumn).BorderAround(ExcelLineStyle.Medium)
            ' The label comes from the version's Identifier in oRDD.Versions, not from the raw
            ' key.
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Version & ": " & oRDD.Versions(vVersionKey).Identifier)
            iCurrentRow = iCurrentRow + 1
        End If

    End Sub

    ''' <summary>
    ''' Draws a merged title band and a tagline row, then leaves one blank row. Called with
    ''' iCurrentRow = 1 and iWidth = 9, the title fills rows 2-3 across columns 1-9, the tagline
    ''' fills row 4, and iCurrentRow returns as 6.
    ''' </summary>
    Private Sub PrintTitle(ByRef Title As String,
                        ByRef iCurrentRow As Integer,
                        ByRef oSheet As IWorksheet,
                        iWidth As Integer,
                        Optional iCurrentCol As Integer = 1)

        ' Skips one row before the title, so row 1 stays empty on a new sheet.
        iCurrentRow = iCurrentRow + 1
        Dim iRowStart = iCurrentRow
        Dim iColEnd = iCurrentCol + iWidth - 1

        ' The title cell is merged over two rows. The colour and font set on the top row apply to
        ' the merged cell.
        oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow + 1, iColEnd).Merge()
        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, Title)

        oSheet.Range(iRowStart, iCurrentCol, iCurrentRow, iColEnd).CellStyle.Color = Me.TitleBackgroundColor
        oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, iColEnd).CellStyle.Font.Color = ExcelKnownColors.White
        oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, iColEnd).CellStyle.Font.Size = 20
        iCurrentRow = iCurrentRow + 2

        oSheet.Range(iCurrentRow, iCurrentCol, iCurrentRow, iColEnd).Merge()
        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.ZalbevioTagline)
        ' Indent, alignment and the outer border cover both the title and the tagline, from
        ' iRowStart to the tagline row.
        oSheet.Range(iRowStart, iCurrentCol, iCurrentRow, iColEnd).IndentLevel = 5
        oSheet.Range(iRowStart, iCurrentCol, iCurrentRow, iColEnd).HorizontalAlignment = ExcelHAlign.HAlignLeft
        oSheet.Range(iRowStart, iCurrentCol, iCurrentRow, iColEnd).VerticalAlignment = ExcelVAlign.VAlignCenter
        oSheet.Range(iRowStart, iCurrentCol, iCurrentRow, iColEnd).BorderAround(ExcelLineStyle.Medium)
        ' Moves past the tagline and leaves a blank row before the caller's content.
        iCurrentRow = iCurrentRow + 2

    End Sub

    ''' <summary>
    ''' Adds a solid data bar to one cell with fixed numeric ends of 0 and 100, so bars in different
    ''' rows can be compared directly. The value is hidden, so only the bar shows. The callers
    ''' ignore the returned bar.
    ''' </summary>
    Private Function PrintDataBar(oSheet As IWorksheet, iCurrentRow As Integer, iCurrentCol As Integer) As IDataBar

        'Create Data Bar condition in cell
        Dim conditional As IConditionalFormat = oSheet.Range(iCurrentRow, iCurrentCol).ConditionalFormats.AddCondition()
        conditional.FormatType = ExcelCFType.DataBar
        Dim dataBar As IDataBar = conditional.DataBar
        dataBar.MinPoint.Type = ConditionValueType.Number
        dataBar.MinPoint.Value = 0
        dataBar.MaxPoint.Type = ConditionValueType.Number
        dataBar.MaxPoint.Value = 100
        dataBar.PercentMin = 0
        dataBar.PercentMax = 100
        dataBar.ShowValue = False
        dataBar.HasGradientFill = False
        dataBar.BarColor = Me.TitleBackgroundColor

        Return dataBar
    End Function

    Private Sub FillCellWithText(ByRef oSheet As IWorksheet,
                                ByVal iRow As Integer,
                                ByVal iCol As Integer,
                                ByVal sValue As String,
                                Optional ByVal eHAlign As ExcelHAlign = ExcelHAlign.HAlignGeneral,
                                Optional ByVal eVAlign As ExcelVAlign = ExcelVAlign.VAlignTop)

        ' Alignment is set before the text, and the defaults are general horizontal and top
        ' vertical alignment.
        oSheet.Range(iRow, iCol).HorizontalAlignment = eHAlign
        oSheet.Range(iRow, iCol).VerticalAlignment = eVAlign
        oSheet.Range(iRow, iCol).Text = sValue
    End Sub

#End Region

End Class
