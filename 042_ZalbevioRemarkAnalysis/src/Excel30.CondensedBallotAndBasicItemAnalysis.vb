' Builds survey result worksheets with Syncfusion XlsIO: a ballot results sheet, a condensed item
' analysis statistics sheet, a two-across condensed item analysis sheet and a basic item analysis
' grid. The three condensed exports loop over the version keys of oStats.First. For each version
' they set oRDD.Questions.VersionID, look up each question definition by the stats key name, and
' pass the included ones to PrintCondensedItemAnalysis. That method draws one block and moves the
' shared row counter, passed ByRef, past it. Three of the exports refuse to run when IsTest() is
' true. Every routine catches its own exceptions, reports them through basError.HandleError and
' returns False.
Option Strict On
Option Explicit On

Imports Syncfusion.XlsIO

Partial Public Class Excel30

    ''' <summary>
    ''' Draws one question block starting at iCurrentRow: a merged, wrapped title row, a gray header
    ''' row, then one row per answer with frequency, percent and a data bar. iCurrentRow is ByRef
    ''' and returns pointing one row below the last answer row. For example, a block starting at row
    ''' 5 with three answers uses rows 5 to 9 and hands back 10. Callers use this to place whatever
    ''' follows.
    ''' </summary>
    Private Function PrintCondensedItemAnalysis(ByVal vVersionKey As Object, ByRef iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByRef oSheet As IWorksheet, ByVal oQuestion As RQSRdd100.clsRQSRDDQuestion, ByVal oQuestionStats As RQS101U.clsRQSQuestionStats, Optional ByVal bIncludeStatistics As Boolean = False, Optional ByVal bIncludeMean As Boolean = True, Optional ByVal bSortChoices As Boolean = False) As Boolean

        Try

            Dim iOriginalCol As Integer = iCurrentCol ' Remember where we started
            Dim iCurrentRow2 As Integer = iCurrentRow + 2
            Dim iOriginalRow As Integer = iCurrentRow

            ' Set the columns:
            Dim iResponseCol As Integer = iCurrentCol
            Dim iFrequencyCol As Integer = iCurrentCol + 1
            Dim iPercentCol As Integer = iCurrentCol + 2
            Dim iMeanLabelCol As Integer = iCurrentCol + 3
            Dim iMeanValueCol As Integer = iCurrentCol + 4
            Dim iMedianLabelCol As Integer = iCurrentCol + 5
            Dim iMedianValueCol As Integer = iCurrentCol + 6
            Dim iStandardDeviationLabelCol As Integer = iCurrentCol + 7
            Dim iStandardDeviationValueCol As Integer = iCurrentCol + 8

            Dim iEndCol As Integer
            ' The block is 9 columns wide when statistics are printed or choices are sorted, and
            ' otherwise 5. Starting at column 1, that gives columns 1 to 9 or 1 to 5. The title
            ' merge, the header shading, the bar merge and the outer border all use this width.
            If bIncludeStatistics OrElse bSortChoices Then
                iEndCol = iCurrentCol + 8
            Else
                iEndCol = iCurrentCol + 4
            End If

            ' Merge and fill the question cell:
            oSheet(iCurrentRow, iResponseCol, iCurrentRow, iEndCol).Merge()
            ' A question with blank or whitespace-only text is titled by its Name instead.
            FillCellWithText(oSheet, iCurrentRow, iResponseCol, If(String.IsNullOrWhiteSpace(oQuestion.Text), oQuestion.Name, oQuestion.Text), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
            oSheet(iCurrentRow, iResponseCol).CellStyle.WrapText = True

            ' Increment the row:
            iCurrentRow += 1

            ' Set the column headers:
            FillCellWithText(oSheet, iCurrentRow, iResponseCol, My.Resources.Resources.Response, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, iFrequencyCol, My.Resources.Resources.Frequency, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            FillCellWithText(oSheet, iCurrentRow, iPercentCol, My.Resources.Resources.Percent, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)

            ' In test mode no mean, median or deviation cells are written, so the header row holds
            ' only the three column labels.
            If Not IsTest() Then
                ' Include the mean if requested:
                If bIncludeMean Then
                    FillCellWithText(oSheet, iCurrentRow, iMeanLabelCol, My.Resources.Resources.Mean & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    ' Without statistics the block ends at column +4, so the mean label and value
                    ' are its last two header cells.
                    FillCellWithValue(oSheet, iCurrentRow, iMeanValueCol, oQuestionStats.QuestionMean, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                End If

                ' Print statistics
                If bIncludeStatistics Then
                    FillCellWithText(oSheet, iCurrentRow, iMedianLabelCol, My.Resources.Resources.Median & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCurrentRow, iMedianValueCol, oQuestionStats.QuestionMedian, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithText(oSheet, iCurrentRow, iStandardDeviationLabelCol, My.Resources.Resources.StandardDev & ":", ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, iCurrentRow, iStandardDeviationValueCol, oQuestionStats.QuestionStandardDeviation, ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                End If
            End If


            ' Set the column headers to gray:
            oSheet(iCurrentRow, iOriginalCol, iCurrentRow, iEndCol).CellStyle.Color = HeaderBackgroundColor
            ' The shading and the medium border cover only the header row, across the full block
            ' width.
            oSheet(iCurrentRow, iOriginalCol, iCurrentRow, iEndCol).BorderAround(ExcelLineStyle.Medium)

            ' Get the list of answers:
            Dim oSortedAnswers As New List(Of RQS101U.clsRQSAnswerItemStats)
            ' Answer stats are copied into a list in the order the Answers collection enumerates
            ' its keys; each key is converted with CStr to fetch its item.
            For Each kvp As Object In oQuestionStats.Answers.Keys
                oSortedAnswers.Add(oQuestionStats.Answers.Item(CStr(kvp)))
            Next kvp

            ' Sort if requested:
            If bSortChoices Then
                ' The comparison is swapped to sort by Total in descending order, so totals 3, 10,
                ' 5 print as 10, 5, 3. List.Sort is not stable, so answers with equal totals may
                ' appear in any order.
                oSortedAnswers.Sort(Function(_Answer1 As RQS101U.clsRQSAnswerItemStats, _Answer2 As RQS101U.clsRQSAnswerItemStats) _Answer2.Total.CompareTo(_Answer1.Total))
            End If

            ' Print the answers and the frequency:
            For Each oAnswer As RQS101U.clsRQSAnswerItemStats In oSortedAnswers
                ' Each answer gets its own row, starting directly below the header row.
                iCurrentRow += 1

                ' Print answer response:
                FillCellWithText(oSheet, iCurrentRow, iResponseCol, oAnswer.AnswerValue, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter)

                ' Show corect answers in Bold
                If IsTest() AndAlso IsAnswerCorrect(oQuestion, oAnswer.AnswerValue) Then
                    ' In test mode the response text of a correct answer is bolded.
                    oSheet(iCurrentRow, iResponseCol).CellStyle.Font.Bold = True
                End If

                ' Print answer frequency:
                FillCellWithValue(oSheet, iCurrentRow, iFrequencyCol, oAnswer.Total, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, WholeNumberFormat)

                ' Print answer percent:
                FillCellWithValue(oSheet, iCurrentRow, iPercentCol, oAnswer.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)

                ' Print a bar using the percent value:
                oSheet(iCurrentRow, iMeanLabelCol, iCurrentRow, iEndCol).Merge()
                ' The percent is written a second time into the bar cell, which is merged from the
                ' mean-label column to the block end, so the data bar added next has a value to
                ' draw.
                FillCellWithValue(oSheet, iCurrentRow, iMeanLabelCol, oAnswer.Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignCenter, ExcelHAlign.HAlignRight, Nothing)
                ' PrintDataBar returns the bar so its color can be set from the answer's status
                ' below.
                Dim oBar As IDataBar = PrintDataBar(oSheet, iCurrentRow, iMeanLabelCol)

                ' Adjust the color based on correct/incorrect answer:
                If IsTest() Then
                    ' Correct answers get a green bar. A wrong answer gets yellow when its Total
                    ' is above NumCorrect and red otherwise. For example, with NumCorrect 12, a
                    ' wrong answer chosen 15 times is yellow and one chosen 4 times is red.
                    If IsAnswerCorrect(oQuestion, oAnswer.AnswerValue) Then
                        oBar.BarColor = BarGreenColor
                    ElseIf oAnswer.Total > oQuestionStats.NumCorrect Then
                        oBar.BarColor = BarYellowColor
                    Else
                        oBar.BarColor = BarRedColor
                    End If
                Else
                    ' Outside test mode every bar uses the title background color.
                    oBar.BarColor = TitleBackgroundColor
                End If
            Next oAnswer

            ' Add a border:
            oSheet(iOriginalRow, iOriginalCol, iCurrentRow, iEndCol).BorderAround(ExcelLineStyle.Thick)
            ' The thick border wraps the title through the last answer row before the counter
            ' moves past the block.
            iCurrentRow += 1

            Return True
        Catch ex As Exception
            ' Any exception is logged and False is returned; the exports in this file do not check
            ' the result and carry on with the next question.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Export Ballot Results Report
    ''' </summary>
    ''' <param name="oSheet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportBallotResults(ByRef oSheet As IWorksheet) As Boolean
        ' Stacks one block per tallied question for every version, with choices sorted by
        ' frequency and without mean or statistics.
        Try
            ' Confirm condensed test:
            If IsTest() Then
                ' This exception is caught by the handler below, so the export logs it and returns
                ' False.
                Throw New Exception(String.Format(My.Resources.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.Resources.ReportTitleCondensedTest))
            End If

            ' Constants:
            Dim iCurrentRow As Integer = 1

            ' Set the sheet name:
            oSheet.Name = My.Resources.Resources.ReportTitleBallotResults

            ' Title:
            PrintTitle(My.Resources.Resources.ReportTitleBallotResults, iCurrentRow, oSheet, 9)

            ' Only the first entry of oStats is read; each of its keys is a version.
            For Each kvpVersion As Object In oStats.First.Keys()

                Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion

                ' Set before any question of this version is looked up through oRDD.Questions.
                oRDD.Questions.VersionID = CStr(kvpVersion)

                ' Print the version name:
                PrintVersion(oSheet, kvpVersion, iCurrentRow)

                For Each kvpQuestionName In oStats.First.Item(CStr(kvpVersion)).Questions.Keys
                    oQuestion = CType(oRDD.Questions.Item(CStr(kvpQuestionName)), RQSRdd100.clsRQSRDDQuestion)
                    ' Questions come from the stats keys and are matched to their definitions by
                    ' name; only those marked IncludeTally are printed.
                    If oQuestion.IncludeTally Then

                        ' The block leaves iCurrentRow one row below its last row, so the
                        ' following += 2 leaves two empty rows between blocks.
                        oQuestionStats = oStats.First.Item(CStr(kvpVersion)).Questions.Item(CStr(kvpQuestionName))

                        ' Start with the answer
                        PrintCondensedItemAnalysis(kvpVersion, iCurrentRow, 1, oSheet, oQuestion, oQuestionStats, False, False, True)

                        ' Increment the row:
                        iCurrentRow += 2
                    End If
                Next kvpQuestionName

            Next kvpVersion

            ' Autofit columns
            oSheet.AutofitColumn(1)
            ' Only columns 1 and 8 are autofitted; the other columns keep their width.
            oSheet.AutofitColumn(8)


            Return True


        Catch ex As Exception
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Export Condensed Item Analysis Statistics
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportCondensedItemAnalysisStatistics(ByRef oSheet As IWorksheet) As Boolean
        ' Uses the same loop as the ballot export, but passes flags that print the mean, median
        ' and standard deviation and keep the choices unsorted, making each block 9 columns wide.
        Try
            ' Confirm condensed test:
            If IsTest() Then
                ' The exception is caught below and turns into a False result.
                Throw New Exception(String.Format(My.Resources.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.Resources.ReportTitleCondensedTest))
            End If

            ' Constants:
            Dim iCurrentRow As Integer = 1

            ' Set the sheet name:
            oSheet.Name = My.Resources.Resources.ReportTitleCondensedItemAnalysisStatistics

            ' Title:
            PrintTitle(My.Resources.Resources.ReportTitleCondensedItemAnalysisStatistics, iCurrentRow, oSheet, 9)

            ' Versions are taken from the first entry of oStats only.
            For Each kvpVersion As Object In oStats.First.Keys()

                Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion

                oRDD.Questions.VersionID = CStr(kvpVersion)

                ' Print the version name:
                PrintVersion(oSheet, kvpVersion, iCurrentRow)


                For Each kvpQuestionName In oStats.First.Item(CStr(kvpVersion)).Questions.Keys
                    oQuestion = CType(oRDD.Questions.Item(CStr(kvpQuestionName)), RQSRdd100.clsRQSRDDQuestion)
                    ' Questions not marked IncludeTally are skipped.
                    If oQuestion.IncludeTally Then

                        oQuestionStats = oStats.First.Item(CStr(kvpVersion)).Questions.Item(CStr(kvpQuestionName))

                        ' Start with the answer
                        PrintCondensedItemAnalysis(kvpVersion, iCurrentRow, 1, oSheet, oQuestion, oQuestionStats, True, True, False)

                        ' Increment the row:
                        iCurrentRow += 2
                    End If
                Next kvpQuestionName

            Next kvpVersion

            ' Autofit columns
            oSheet.AutofitColumn(1)
            oSheet.AutofitColumn(8)


            Return True


        Catch ex As Exception
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Exports Condensed Item Analysis
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExportCondensedItemAnalysis(ByRef oSheet As IWorksheet) As Boolean
        ' Lays out question blocks two across for tests and surveys alike: the left block sits in
        ' columns 1 to 5, the right block in columns 7 to 11, and column 6 stays empty. The title
        ' spans those 11 columns.
        Try

            ' Constants:
            Dim iCurrentRow As Integer = 1

            ' same for columns - for horizontal layout
            Const iPrimaryColumns As Integer = 1
            ' The start column of the right-hand block.
            Dim iSecondaryColumns As Integer = 7
            ' The row just below the most recent left-hand block, used to size each band of two.
            Dim iMaxRow As Integer
            Dim bIsTest As Boolean = IsTest()
            Dim iCurrentColumns As Integer

            ' Set the sheet name:
            oSheet.Name = My.Resources.Resources.ReportTitleCondensedItemAnalysis

            ' Title:
            PrintTitle(My.Resources.Resources.ReportTitleCondensedItemAnalysis, iCurrentRow, oSheet, 11)

            For Each kvpVersion As Object In oStats.First.Keys()

                Dim oQuestionStats As RQS101U.clsRQSQuestionStats
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion

                ' Counts the printed questions in this version; even counts go on the left and odd
                ' counts on the right.
                Dim lCurrentQuestionInVersionCount As Integer = 0
                Dim lStartRowForAllVersion As Integer
                oRDD.Questions.VersionID = CStr(kvpVersion)

                ' Print the version name:
                PrintVersion(oSheet, kvpVersion, iCurrentRow)

                ' The top row of the current band; both blocks of a band start here.
                lStartRowForAllVersion = iCurrentRow
                For Each kvpQuestionName In oStats.First.Item(CStr(kvpVersion)).Questions.Keys
                    oQuestion = CType(oRDD.Questions.Item(CStr(kvpQuestionName)), RQSRdd100.clsRQSRDDQuestion)
                    ' In a test, a question is printed only if it is marked IncludeGrade. In a
                    ' survey, only if it is marked IncludeTally.
                    If Not (bIsTest) OrElse (bIsTest AndAlso oQuestion.IncludeGrade) Then

                        If bIsTest OrElse (Not bIsTest AndAlso oQuestion.IncludeTally) Then

                            oQuestionStats = oStats.First.Item(CStr(kvpVersion)).Questions.Item(CStr(kvpQuestionName))

                            ' The counter is reset so that a right-hand block starts level with
                            ' its left-hand partner.
                            iCurrentRow = lStartRowForAllVersion

                            ' Start with the answer
                            If (lCurrentQuestionInVersionCount Mod 2) = 0 Then
                                PrintCondensedItemAnalysis(kvpVersion, iCurrentRow, iPrimaryColumns, oSheet, oQuestion, oQuestionStats, False, True, False)
                                ' Keeps the left block's end row so the band can be sized after
                                ' the right block is printed.
                                iMaxRow = iCurrentRow
                            Else
                                PrintCondensedItemAnalysis(kvpVersion, iCurrentRow, iSecondaryColumns, oSheet, oQuestion, oQuestionStats, False, True, False)
                                ' The next band starts two rows below the taller block of the
                                ' pair. For example, with a band at row 4, a 3-answer left block
                                ' ends at 9 and a 5-answer right block at 11, so the next band
                                ' starts at 13.
                                lStartRowForAllVersion = Math.Max(iCurrentRow, iMaxRow)
                                ' Increment the row:
                                lStartRowForAllVersion = lStartRowForAllVersion + 2
                            End If
                            ' When a version ends on an unpaired left block, the step after this
                            ' loop moves from that block's end row.
                            lCurrentQuestionInVersionCount = lCurrentQuestionInVersionCount + 1
                            iCurrentColumns = iCurrentColumns + 1

                        End If

                    End If
                Next kvpQuestionName
                ' Increment the row:
                iCurrentRow = Math.Max(iCurrentRow, iMaxRow) + 2

            Next kvpVersion

            ' Autofit columns
            oSheet.AutofitColumn(1)
            ' Column 1 and column 7 hold the response text of the left and right blocks.
            oSheet.AutofitColumn(iSecondaryColumns)


            Return True


        Catch ex As Exception
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds one table for the first version in oStats, with one row per tallied question: its
    ''' name, its mean and the percent for each answer. A row of answer labels is inserted whenever
    ''' the answer list differs from the one above. Returns False without drawing anything when no
    ''' question in oRDD.Questions has answers.
    ''' </summary>
    Private Function ExportBasicItemAnalysis(ByRef oSheet As IWorksheet) As Boolean
        Try
            ' Make sure we aren't active on a condensed test:
            If IsTest() Then
                Throw New Exception(String.Format(My.Resources.Resources.ExceptionCannotGenerateSurveyReport, My.Resources.Resources.ReportTitleCondensedTest))
            End If

            ' Holds the tab-joined answer values of the last answer-label row printed.
            Dim sPreviousKey As String = String.Empty ' Defaulted to a string that would never be a value
            Dim iCurrentRow As Integer = 1
            Dim iCurrentColumn As Integer = 1
            Dim iMaxNumberOfAnswers As Integer
            For Each kvp As Object In oRDD.Questions.Keys
                ' The widest answer list across all questions sets the table width.
                iMaxNumberOfAnswers = Math.Max(iMaxNumberOfAnswers, CType(oRDD.Questions.Item(CStr(kvp)), RQSRdd100.clsRQSRDDQuestion).Answers.Count)
            Next kvp
            If iMaxNumberOfAnswers = 0 Then Return False
            ' For example, a widest list of 6 gives 5, so iTotalNumberOfCols is 8 and the answer
            ' columns run from 3 to 8.
            iMaxNumberOfAnswers = iMaxNumberOfAnswers - 1 ' Because this is the child pool - we don't include the 'NA'

            Dim iTotalNumberOfCols As Integer = 3 + iMaxNumberOfAnswers

            ' Format the title:
            PrintTitle(My.Resources.Resources.ReportTitleBasicItemAnalysis, iCurrentRow, oSheet, iTotalNumberOfCols)

            ' Set the sheet name:
            oSheet.Name = My.Resources.Resources.ReportTitleBasicItemAnalysis

            ' The top of the header; the border and the row striping are measured from here.
            Dim iStartOfQuestionRow As Integer = iCurrentRow

            ' Format the column headers:
            oSheet(iCurrentRow, 1, iCurrentRow + 1, 1).Merge()
            ' Question and Mean each span two header rows, while Response Frequency spans columns
            ' 3 onward on the first row only. The second row is filled by the first question's
            ' answer labels.
            FillCellWithText(oSheet, iCurrentRow, 1, My.Resources.Resources.Question, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
            oSheet(iCurrentRow, 2, iCurrentRow + 1, 2).Merge()
            FillCellWithText(oSheet, iCurrentRow, 2, My.Resources.Resources.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignCenter)
            oSheet(iCurrentRow, 3, iCurrentRow, iTotalNumberOfCols).Merge()
            FillCellWithText(oSheet, iCurrentRow, 3, My.Resources.Resources.ResponseFrequency, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)

            ' Gray background for the header
            oSheet(iCurrentRow, 1, iCurrentRow + 1, iTotalNumberOfCols).CellStyle.Color = HeaderBackgroundColor

            iCurrentColumn = 3

            ' Loop through the questions in this version
            For Each kvpQuestionName As Object In oStats.First.First.Questions.Keys()

                ' Questions are taken from the first version of the first oStats entry and matched
                ' to their definitions by name.
                Dim oQuestion As RQSRdd100.clsRQSRDDQuestion = oRDD.Questions.Item(CStr(kvpQuestionName))

                ' Only include questions marked as "Include Tally"
                If oQuestion.IncludeTally Then

                    ' get stats for this question
                    Dim oQuestionStats As RQS101U.clsRQSQuestionStats = oStats.First.First.Questions.Item(CStr(kvpQuestionName))

                    ' Moves to a new row. On the first question this is the second header row,
                    ' which then receives the answer labels. The labels are reprinted only when
                    ' the tab-joined answer values differ from those of the last label row, so
                    ' consecutive questions with the same list share one label row.
                    iCurrentRow += 1

                    ' Detect when a new list of answers is beginning:
                    If sPreviousKey <> oQuestion.Answers.ValuesAsString(vbTab) Then

                        ' Print each of the answers in the AnswerList
                        iCurrentColumn = 2
                        For Each kvpAnswer As Object In oQuestion.Answers.Keys
                            iCurrentColumn = iCurrentColumn + 1
                            ' Answer labels fill columns 3 onward in the order of the definition's
                            ' answers, and the row is shaded like the header.
                            FillCellWithText(oSheet, iCurrentRow, iCurrentColumn, oQuestion.Answers.Item(CStr(kvpAnswer)).Value, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        Next kvpAnswer

                        ' Format the row
                        oSheet(iCurrentRow, 1, iCurrentRow, iTotalNumberOfCols).CellStyle.Color = HeaderBackgroundColor

                        ' Jump ahead to the next line
                        iCurrentRow += 1
                        ' Stored after printing so the next question can be compared against this
                        ' list.
                        sPreviousKey = oQuestion.Answers.ValuesAsString(vbTab)
                    End If


                    ' Print the question name
                    FillCellWithText(oSheet, iCurrentRow, 1, oQuestion.Name, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                    ' Print the mean
                    FillCellWithValue(oSheet, iCurrentRow, 2, oQuestionStats.QuestionMean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

                    ' Get the percentages for each answer
                    iCurrentColumn = 3
                    For Each kvpAnswer As Object In oQuestionStats.Answers.Keys
                        ' Percents are placed by position from column 3, so column 3 plus k shows
                        ' the k-th entry of the question's answer stats.
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentColumn, oQuestionStats.Answers.Item(CStr(kvpAnswer)).Percent, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        iCurrentColumn = iCurrentColumn + 1
                    Next kvpAnswer

                    ' Change background color if on an even row
                    If ((iCurrentRow - iStartOfQuestionRow) Mod 2) = 1 Then
                        ' Rows at an odd distance from the header start are striped; with a start
                        ' at row 3, row 4 is striped and row 5 is not. Label rows skip this step
                        ' and stay gray.
                        oSheet(iCurrentRow, 1, iCurrentRow, iTotalNumberOfCols).CellStyle.Color = AnswerListColor
                    End If

                End If  ' If oQuestion.IncludeTally...

            Next kvpQuestionName

            ' Add a border
            oSheet(iStartOfQuestionRow, 1, iCurrentRow, iTotalNumberOfCols).BorderAround(ExcelLineStyle.Medium)
            ' The medium outer border and the thin inner grid both run from the header to the last
            ' question row.
            oSheet(iStartOfQuestionRow, 1, iCurrentRow, iTotalNumberOfCols).BorderInside(ExcelLineStyle.Thin)
            ' All used columns are autofitted, not only the first.
            oSheet.UsedRange.AutofitColumns()
            Return True
        Catch ex As Exception
            ' Errors, including the test-mode exception above, are logged here and the export
            ' returns False.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function

End Class ' Excel30
