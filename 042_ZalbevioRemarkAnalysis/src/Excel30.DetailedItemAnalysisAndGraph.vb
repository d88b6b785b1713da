Imports System.Math
Imports Syncfusion.XlsIO
Imports System.Drawing
Imports RQS101U
Imports RQSRdd100

Partial Public Class Excel30


#Region "Constants"
#End Region

    ''' <summary>
    ''' Fills cells in the given Excel worksheet with item analysis data in a given row. Returns True on success.
    ''' </summary>
    ''' <param name="iCurrentRow">the row in which to start filling cells in (on return, the resulting row
    ''' number)</param>
    ''' <param name="oSheet">the Excel Worksheet object</param>
    ''' <remarks></remarks>
    Private Function PrintDetailedItemAnalysis(ByRef iCurrentRow As Integer, ByRef oSheet As IWorksheet,
                                        ByVal iTotalResponses As Integer,
                                        ByVal oQuestion As clsRQSRDDQuestion,
                                        ByVal oQuestionStats As clsRQSQuestionStats) As Boolean


        Dim bRetVal As Boolean
        Dim iFirstRow As Integer
        Dim iChartStartRow, iChartEndRow As Integer

        Try

            iFirstRow = iCurrentRow 'the row which begins this question

            'header row, containing question name and mean
            '**********************************************************
            'print question name
            oSheet(iCurrentRow, 1, iCurrentRow, 4).Merge()
            ' When the question text is empty or whitespace, the name is shown instead.
            FillCellWithText(oSheet, iCurrentRow, 1, If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

            If (Not IsTest()) Then
                'Tests do not have means
                FillCellWithText(oSheet, iCurrentRow, 5, My.Resources.Resources.Mean + ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                FillCellWithValue(oSheet, iCurrentRow, 6, oQuestionStats.QuestionMean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            End If

            iCurrentRow = iCurrentRow + 1

            'print header row for responses
            '*******************************************************************================
            'draw bottom border for previous row as well
            oSheet(iCurrentRow, 1, iCurrentRow, 6).BorderAround(ExcelLineStyle.Medium)
            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.Response, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' Column meaning depends on the mode. For tests it is Response, Frequency, Percent,
            ' Point biserial. For surveys it is Response, Value, Frequency, Percent. The chart
            ' values, the summary rows and the total row all follow this layout.
            FillCellWithText(oSheet, iCurrentRow, 2, If(IsTest(), My.Resources.Resources.Frequency, My.Resources.Resources.Value), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, 3, If(IsTest(), My.Resources.Resources.Percent, My.Resources.Resources.Frequency), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, 4, If(IsTest(), My.Resources.Resources.PointBiserial, My.Resources.Resources.Percent), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(iCurrentRow, 5, iCurrentRow, 6).Merge()
            FillCellWithText(oSheet, iCurrentRow, 5, My.Resources.Resources.Graph, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            ' Column 6 is left out because it is part of the merged Graph header in 5 to 6.
            oSheet(iCurrentRow, 1, iCurrentRow, 5).HorizontalAlignment = ExcelHAlign.HAlignCenter ' center column headers
            oSheet(iCurrentRow, 1, iCurrentRow, 6).CellStyle.Color = HeaderBackgroundColor
            iCurrentRow = iCurrentRow + 1

            iChartStartRow = iCurrentRow
            ' The answer area, and so the chart, spans at least 11 rows even for short answer
            ' lists. Starting at row 5, 3 answers give Max(15, 7) = 15 and 15 answers give Max(15,
            ' 19) = 19.
            iChartEndRow = Max(iCurrentRow + 10, iCurrentRow + oQuestionStats.Answers.Count - 1)

            'Add Answers
            '************************************************************
            For Each ikey In oQuestionStats.Answers.Keys()
                Dim oAnswer = oQuestionStats.Answers.Item(ikey)

                FillCellWithText(oSheet, iCurrentRow, 1, oAnswer.AnswerValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                If IsTest() Then
                    'This is dirty... ideally we'd just handle this by adding a cell style for bold
                    ' text, however Syncfusion.XlsIO seems to be corrupting our sSheets when this style
                    'is added and I don't have time to figure out why right now.
                    ' i did discover that it works in Excel 2007 but not excel 2002 however.
                    oSheet(iCurrentRow, 1).CellStyle.Font.Bold = IsAnswerCorrect(oQuestion, oAnswer.AnswerValue)

                    FillCellWithValue(oSheet, iCurrentRow, 2, oAnswer.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                    FillCellWithValue(oSheet, iCurrentRow, 3, oAnswer.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iCurrentRow, 4, oAnswer.PointBiserial, ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                Else
                    FillCellWithValue(oSheet, iCurrentRow, 2, oAnswer.AnswerCode, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, iCurrentRow, 3, oAnswer.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                    FillCellWithValue(oSheet, iCurrentRow, 4, oAnswer.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                End If

                'add a background if it is an even row
                Dim iRowIsEven = (iCurrentRow - iChartStartRow) Mod 2
                ' Shading applies to answers at odd offsets from the first answer row, so the
                ' first answer row is never shaded. Only columns 1 to 5 get the colour.
                If iRowIsEven = 1 Then
                    oSheet(iCurrentRow, 1, iCurrentRow, 5).CellStyle.Color = AnswerListColor
                End If
                iCurrentRow = iCurrentRow + 1
            Next

            ' The border runs to iChartEndRow, so it encloses the whole reserved chart area and
            ' not just the answer rows.
            oSheet(iChartStartRow, 1, iChartEndRow, 6).BorderAround(ExcelLineStyle.Medium)

            'create and format the chart
            'formatting (NOTE must be done prior to setting series, otherwise chart invalidates and we lose colors):
            ' 1) Turn off legend
            ' 2) Change to tick label spacing to 1, otherwise some labels don't display for larger number of answers
            ' 3) setup the ranges of information to draw from for the X and Y axis
            ' 4) Set graph vertical bounds from 0 to 100 for percent
            ' 5) Set series to vary colors (for conditional formatting highlighting)
            Dim oChartShape = oSheet.Charts.Add()
            oChartShape.HasLegend = False
            oChartShape.PrimaryCategoryAxis.TickLabelSpacing = 1
            ' The category source is column 1, where the answer text is written.
            oChartShape.DataRange = oSheet(iChartStartRow, 1, iChartStartRow + oQuestionStats.Answers.Count - 1, 1)
            oChartShape.PrimaryValueAxis.MaximumValue = 100
            ' Indexing series 0 relies on the DataRange assignment having created at least one
            ' series. The detailed chart never adds one itself.
            Dim oSeries = oChartShape.Series(0)
            oSeries.SerieFormat.CommonSerieOptions.IsVaryColor = True

            'Add data values(for percent and pbs) to chart shape
            If IsTest() Then
                ' Percent is column 3 for tests and column 4 for surveys, so the chart always
                ' plots percent, matching the 0 to 100 value axis. This is set after the
                ' formatting above, as the note requires.
                oSeries.Values = oSheet(iChartStartRow, 3, iChartStartRow + oQuestionStats.Answers.Count - 1, 3)
            Else
                oSeries.Values = oSheet(iChartStartRow, 4, iChartStartRow + oQuestionStats.Answers.Count - 1, 4)
            End If

            oChartShape.TopRow = iChartStartRow
            ' The chart covers columns 5 to 7 from the first answer row to one row past the
            ' reserved area. It sits beside the answers, over the merged Graph header columns.
            oChartShape.BottomRow = iChartEndRow + 1
            oChartShape.LeftColumn = 5
            oChartShape.RightColumn = 7

            ' The next section starts below the reserved chart area, not below the last answer.
            ' With fewer than 11 answers, the rows in between stay blank.
            iCurrentRow = iChartEndRow + 1

            If (IsTest()) Then
                'print the row for total no responses and missing data colum
                If (CBool(iTotalResponses > 0)) Then
                    'print blanks
                    If (oQuestionStats.Blank.Total > 0) Then
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.NoResponse, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.Blank.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Blank.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentRow = iCurrentRow + 1
                    End If

                    'print multiples + Missing
                    If (CBool(oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total > 0)) Then
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.NumMissing, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Missing.Percent + oQuestionStats.Multiple.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentRow = iCurrentRow + 1
                    End If

                End If
            Else
                'print the row for total valid responses
                If iTotalResponses > 0 AndAlso (oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.NumNA + oQuestionStats.Multiple.Total) > 0 Then
                    oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
                    FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.TotalValid, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    ' Valid count is total minus blank, missing and multiple. For example, 200
                    ' responses with 10 blank, 5 missing and 3 multiple give 182 valid, which is
                    ' 91%.
                    FillCellWithValue(oSheet, iCurrentRow, 3, iTotalResponses - (oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                    ' CDbl forces floating-point division. iTotalResponses is nonzero here because
                    ' of the enclosing condition.
                    FillCellWithValue(oSheet, iCurrentRow, 4, CDbl(iTotalResponses - (oQuestionStats.Blank.Total + oQuestionStats.Missing.Total + oQuestionStats.Multiple.Total)) / iTotalResponses * 100, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    iCurrentRow = iCurrentRow + 1
                    'print blanks
                    If (oQuestionStats.Blank.Total > 0) Then
                        oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.NoResponse, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Blank.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Blank.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentRow = iCurrentRow + 1
                    End If

                    'print multiples (a.k.a. invalid responses)
                    If oQuestionStats.Multiple.Total > 0 Then
                        oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.MultipleTotal, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Multiple.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Multiple.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentRow = iCurrentRow + 1
                    End If

                    'print Missing
                    If ((oQuestionStats.Missing.Total + oQuestionStats.NumNA > 0)) Then
                        oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
                        FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.NumMissing, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                        FillCellWithValue(oSheet, iCurrentRow, 3, oQuestionStats.Missing.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
                        FillCellWithValue(oSheet, iCurrentRow, 4, oQuestionStats.Missing.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentRow = iCurrentRow + 1
                    End If
                End If

            End If

            ' In survey mode the total label spans columns 1 to 2 like the other summary rows,
            ' with values in 3 and 4. In test mode the values go in 2 and 3, under Frequency and
            ' Percent.
            If (Not IsTest()) Then
                'Tests do not have means
                oSheet(iCurrentRow, 1, iCurrentRow, 2).Merge()
            End If

            'print total row
            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            FillCellWithValue(oSheet, iCurrentRow, If(IsTest(), 2, 3), iTotalResponses, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
            ' The total percent is always written as the constant 100 rather than summed from the
            ' rows above.
            FillCellWithValue(oSheet, iCurrentRow, If(IsTest(), 3, 4), 100, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            ' The thick outline runs from the question name row down to the total row, wrapping
            ' the whole question.
            oSheet(iFirstRow, 1, iCurrentRow, 6).BorderAround(ExcelLineStyle.Thick)

            ' This leaves one blank row before the next question. On return iCurrentRow is the row
            ' where the caller should continue.
            iCurrentRow = iCurrentRow + 2

            'return success
            bRetVal = True

        Catch ex As Exception
            ' On failure, any cells, merges and charts already written stay in the sheet. Only the
            ' return value reports the error.
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)

            bRetVal = False
        End Try

        Return bRetVal
    End Function

    Private Function ExportItemAnalysisGraph(ByRef oSheet As IWorksheet) As Boolean

        Dim bRetVal As Boolean
        Dim iCurrentRowInSheet As Integer
        Dim iSecondCol As Integer
        Dim iTotalRowsPrinted As Integer, iRows As Integer
        Dim bIsTest As Boolean
        Dim strMapRow As String
        Dim iMaxRowsPrintedSinceStartOfGroup As Integer
        Dim iTotalColsPrinted As Integer

        Try
            iCurrentRowInSheet = 1
            ' Each block uses columns iFirstCol to iFirstCol + 3. The left block therefore covers
            ' 1 to 4, column 5 is a gap, and the right block covers 6 to 9.
            iSecondCol = 6
            bIsTest = IsTest()

            'setup the controls & print the column labels
            oSheet.Name = My.Resources.Resources.ReportTitleItemAnalysisGraph 'set the title
            strMapRow = My.Resources.Resources.ReportTitleItemAnalysisGraph
            PrintTitle(strMapRow, iCurrentRowInSheet, oSheet, 9)

            For Each ikey In oStats.First.Keys
                ' The version is set on oRDD.Questions before any of this version's questions are
                ' looked up below.
                oRDD.Questions.VersionID = ikey

                PrintVersion(oSheet, ikey, iCurrentRowInSheet)

                'these variables help to track multiline columns when printing maps, since the global variable iTotalRowsPrinted is incremented as new rows are printed
                iRows = 0
                iTotalColsPrinted = 0
                iMaxRowsPrintedSinceStartOfGroup = iCurrentRowInSheet

                'process each question.
                '================================== NOTE: oRDD.Questions.Key and Question are the same
                For Each iQuestionKey In oStats.First.Item(ikey).Questions.Keys()

                    ' The question is taken from oRDD by the same key used for the stats.
                    Dim oQuestion As clsRQSRDDQuestion = oRDD.Questions.Item(iQuestionKey)

                    ' Tests print only questions with IncludeGrade, and surveys only those with
                    ' IncludeTally. Each flag is checked only in its own mode.
                    If Not bIsTest OrElse CBool(oQuestion.IncludeGrade) Then ' Always print any graded questions
                        If bIsTest OrElse oQuestion.IncludeTally Then

                            Dim oQuestionStats = oStats.First.Item(ikey).Questions.Item(iQuestionKey)

                            'print the data.
                            iCurrentRowInSheet = iMaxRowsPrintedSinceStartOfGroup
                            ' Questions alternate between the left block (even count) and the
                            ' right block (odd count), so both blocks of a pair start on the same
                            ' band row. The left block's end row is kept in iRows for comparison.
                            If (iTotalColsPrinted Mod 2 = 0) Then
                                Call PrintItemAnalysisGraph(iCurrentRowInSheet, 1, oSheet, oQuestion, oQuestionStats) 'print in first column of page
                                iRows = iCurrentRowInSheet
                            Else
                                Call PrintItemAnalysisGraph(iCurrentRowInSheet, iSecondCol, oSheet, oQuestion, oQuestionStats) 'print in sixth column of page
                                ' The next band starts two rows below the taller block of the
                                ' pair. If the left block ends on row 14 and the right on row 12,
                                ' the next pair starts on row 16.
                                iMaxRowsPrintedSinceStartOfGroup = Max(iCurrentRowInSheet, iRows) + 2 ' the start of the next row.
                            End If
                            iTotalColsPrinted = iTotalColsPrinted + 1
                            iTotalRowsPrinted = iTotalRowsPrinted + 1
                        End If
                    End If
                Next

                'after printing all of the items, move to the last row which was printed
                'the number of rows printed in this loop is the larger of the printed columns.
                iCurrentRowInSheet = Max(iCurrentRowInSheet, iRows) + 2

            Next

            'Autofit column widths.
            oSheet.AutofitColumn(1)
            ' Autofit is applied only to the first column of each block, which holds the question
            ' name and the mean or correct-answer label.
            oSheet.AutofitColumn(iSecondCol)

            'return success
            bRetVal = True

        Catch ex As Exception
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)

            bRetVal = False
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Draws one four-column block: name row, header row, answer rows, then a mean or
    ''' correct-answer row. On return iCurrentRow is that last row, not the next free row, so
    ''' callers must add their own gap.
    ''' </summary>
    Private Function PrintItemAnalysisGraph(ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As clsRQSRDDQuestion, ByVal oQuestionStats As clsRQSQuestionStats) As Boolean
        Dim bRetVal As Boolean
        Dim iFirstRow As Integer
        Dim iFirstCol As Integer
        Dim iLastCol As Integer
        Dim iCurrentQuestionRow As Integer

        Try
            iFirstRow = iCurrentRow
            iFirstCol = iCurrentCol
            ' This block's last column, giving four columns iFirstCol to iFirstCol + 3.
            iLastCol = iFirstCol + 3 ' Should end up with four columns with which to work...

            'print question (and version) description title
            oSheet(iFirstRow, iFirstCol, iFirstRow, iLastCol).Merge()

            'print header row
            oSheet(iFirstRow, iFirstCol, iFirstRow, iLastCol).BorderAround(ExcelLineStyle.Thin)
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            iCurrentRow = iCurrentRow + 1

            'print headers
            iCurrentCol = iCurrentCol + 2
            ' Headers sit in the third and fourth columns of the block. The first two are left for
            ' the chart.
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Resources.Response, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            iCurrentCol = iCurrentCol + 1
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Resources.Percent, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            iCurrentRow = iCurrentRow + 1

            iCurrentQuestionRow = iCurrentRow ' Save this row so we can start adding things to the chart

            'print answer rows
            For Each ikey In oQuestionStats.Answers.Keys()

                Dim oAnswer = oQuestionStats.Answers.Item(ikey)

                ' Each answer row restarts at the block's third column.
                iCurrentCol = iFirstCol + 2

                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oAnswer.AnswerValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                iCurrentCol = iCurrentCol + 1
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oAnswer.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

                ' Need to add the rectangle to each row after we've printed the first row
                If (iCurrentRow - iFirstRow) Mod 2 = 0 Then
                    ' The first answer row is iFirstRow + 2, so the first, third, fifth answers
                    ' are shaded. This is the opposite parity from the detailed table.
                    oSheet(iCurrentRow, iCurrentCol - 1, iCurrentRow, iCurrentCol).CellStyle.Color = AnswerListColor
                End If

                ' Increment row
                iCurrentRow = iCurrentRow + 1

            Next

            ' Move back to first column
            iCurrentCol = iFirstCol

            'print mean / correct answer
            If IsTest() Then
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Resources.CorrectAnswer + ":", ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                iCurrentCol = iCurrentCol + 1
                ' The correct answer goes in the block's second column, beside its label.
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, GetCorrectAnswer(oQuestion), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            Else
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Resources.Mean + ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                iCurrentCol = iCurrentCol + 1
                FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oQuestionStats.QuestionMean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            End If

            'Add the chart
            Dim oChartShape = oSheet.Charts.Add()
            ' The axis is fixed to 0 to 100 because the values are percentages.
            oChartShape.PrimaryValueAxis.MinimumValue = 0
            oChartShape.PrimaryValueAxis.MaximumValue = 100

            ' No DataRange is set on this chart, so the series has to be added explicitly.
            Dim oSeries = oChartShape.Series.Add()

            ' Values come from the block's fourth column, which holds the percent for each answer
            ' row.
            oSeries.Values = oSheet(iCurrentQuestionRow, iFirstCol + 3, iCurrentQuestionRow + oQuestionStats.Answers.Count - 1, iFirstCol + 3)
            oSeries.SerieFormat.CommonSerieOptions.IsVaryColor = True

            ' Both axes are hidden; the answer labels sit in the cells beside the chart.
            oChartShape.PrimaryValueAxis.Visible = False
            oChartShape.PrimaryCategoryAxis.Visible = False
            oChartShape.HasLegend = False
            ' The chart spans from the header row to the mean or correct-answer row, across the
            ' block's first three columns.
            oChartShape.TopRow = iFirstRow + 1
            oChartShape.BottomRow = iCurrentRow
            oChartShape.LeftColumn = iFirstCol
            oChartShape.RightColumn = iFirstCol + 2

            'draw a border around set
            oSheet(iFirstRow, iFirstCol, iCurrentRow, iLastCol).BorderAround(ExcelLineStyle.Medium)

            'return success
            bRetVal = True
        Catch ex As Exception
            HandleError(oError, GetLineNumber(ex.ToString), ex.ToString, Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & Reflection.MethodInfo.GetCurrentMethod().Name, 9000)

            bRetVal = False
        End Try

        Return bRetVal
    End Function

End Class
