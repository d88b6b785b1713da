' Builds two Excel worksheet layouts with XlsIO. One is a single column of a group's test
' statistics, and the other is a per-respondent sheet with objective scores, concatenated answers
' and subjective scores. PrintTestStatReportCol fills one column at a given row and column, with
' blank spacer rows between blocks of related statistics. ExportObjetivo writes a title and two
' summary rows, then one block per version: a header row followed by one row per respondent.
' GetObjetivoQuestionPoints supplies the first summary value, and both exporters report failures
' through basError and return False.
Option Explicit On

Imports Zalbevio.Remark.Analysis.Definition.Interop
Imports System.Collections.Generic
Imports System.Drawing
Imports Syncfusion.XlsIO


Partial Public Class Excel36

#Region "Members"

#End Region ' Members

#Region "Private Methods"

    ''' <summary>
    ''' Writes the group name in bold, then a fixed sequence of statistics down the same column.
    ''' Spacer rows split them into blocks: counts and points, mean and spread, quartiles,
    ''' confidence intervals, and reliability. The row order is fixed, so inserting or removing a
    ''' value shifts every later row. iCurrentRow is passed ByVal, so the caller's row counter is
    ''' not advanced. Returns True on success, or False after HandleError has been given the
    ''' exception text.
    ''' </summary>
    Private Function PrintTestStatReportCol(ByRef oSheet As IWorksheet, ByVal oGroup As Group, ByVal oTestStats As RQSStats107.clsRQSTestStats, ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer) As Boolean
        Try

            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oGroup.Name,
                             ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
            ' make bold
            oSheet(iCurrentRow, iCurrentCol).CellStyle.Font.Bold = True

            iCurrentRow += 1
            ' skip a line
            iCurrentRow += 1

            ' Only the graded-item count gets WholeNumberFormat; every other value in the column
            ' is passed Nothing for its number format.
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.NumGradedItems,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, WholeNumberFormat)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.TotalPossiblePoints,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.HighScore,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.LowScore,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' skip a line
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Mean,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            'Calculate Percent Value
            Dim dPercent As Double
            ' Expresses the mean as a percentage of possible points. For example, a mean of 42 out
            ' of 50 gives 84. When TotalPossiblePoints is zero or negative, RQSInvalidValue is
            ' written instead, so the division is never attempted.
            dPercent = If(oTestStats.TotalPossiblePoints > 0.0,
                        (oTestStats.Mean / oTestStats.TotalPossiblePoints * 100),
                        RQSInvalidValue)

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, dPercent,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            iCurrentRow += 1

            ' The benchmark comes from the group rather than from the statistics object, but it
            ' still occupies its fixed slot after the percent row.
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oGroup.Benchmark,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Range,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.StandardDeviation,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Variance,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' skip a line
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test25Percentile,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Median,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test75Percentile,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.TestInterQuartileRange,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' skip a line
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test1ConfidenceInterval,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test5ConfidenceInterval,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test95ConfidenceInterval,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.Test99ConfidenceInterval,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' skip a line
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.KR20,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.KR21,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.CronbachAlpha,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' The last value does not advance the row, since nothing follows it in this column.
            FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oTestStats.StandardErrorOfMeasurement,
                              ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

            Return True
        Catch Exp As Exception
            ' The catch reports the exception text, the line number parsed from it, and the
            ' assembly-qualified method name under code 9000, so failures surface as a False
            ' return rather than a thrown exception.
            basError.HandleError(oError, basError.GetLineNumber(Exp.ToString()), Exp.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Walks the graded questions in NextGraded order and compares each question's correct-answer
    ''' points as strings. It returns "-" when there are no graded questions and the shared value
    ''' when all agree. It returns "*" as soon as one differs; for example, points 1, 1, 2 give "*".
    ''' </summary>
    Private Function GetObjetivoQuestionPoints() As String
        Dim sQuestionPoints As String = "-"
        Dim sQuestionPrefix As String = oRDD.Questions.NextGraded()
        Do While oRDD.Questions.Exists(sQuestionPrefix)
            ' "-" doubles as the "nothing seen yet" marker, so the first graded question always
            ' sets the value.
            If sQuestionPoints = "-" Then
                sQuestionPoints = oRDD.Questions(sQuestionPrefix).Points.Correct.ToString()
            Else
                If sQuestionPoints <> oRDD.Questions(sQuestionPrefix).Points.Correct.ToString() Then
                    Return "*"
                End If
            End If
            sQuestionPrefix = oRDD.Questions.NextGraded(sQuestionPrefix)
        Loop
        Return sQuestionPoints
    End Function
    ''' <summary>
    ''' Produces the per-respondent sheet only for tests; for anything else the thrown exception is
    ''' caught below, so the method returns False. Layout starts at row 0, column 2: title,
    ''' question-points row, possible-points row, then one block per version in oStats.First.Keys.
    ''' </summary>
    Private Function ExportObjetivo(ByRef oSheet As IWorksheet) As Boolean
        Try

            If IsTest() = False Then
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleObjetivo))
            End If


            Dim iCurrentRow As Integer = 0
            Dim iCurrentCol As Integer = 2
            Dim i As Integer = 0

            Dim iNumSubjective As Integer = oRDD.Questions.NumSubjective()
            Dim iNumIDField As Integer = oRDD.Questions.NumIDField()
            Dim sObjetivoTestCode As String = String.Empty
            If oRDD.Properties.Exists("ObjetivoTestCode") Then
                sObjetivoTestCode = oRDD.Properties.Item("ObjetivoTestCode")
            End If
            ' The column count combines the subjective questions, the ID fields, a test-code
            ' column when that question exists, and two more. It sizes the title and the label
            ' merges below.
            Dim iNumColumns As Double = iNumSubjective + iNumIDField + Math.Abs(Val(oRDD.Questions.Exists(sObjetivoTestCode))) + 2

            PrintTitle(My.Resources.ReportTitleObjetivo, iCurrentRow, oSheet, CInt(iNumColumns), iCurrentCol)

            oSheet.Name = My.Resources.ObjetivoSheetName

            ' Because iCurrentCol is 2, iLastCol equals iNumColumns. Each summary label is merged
            ' across columns 2 through iLastCol and right-aligned, and its value sits in the next
            ' column.
            Dim iLastCol As Double = iCurrentCol + iNumColumns - 2
            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, CInt(iLastCol)).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.QuestionPoints & ":",
                             ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)

            FillCellWithValue(oSheet, iCurrentRow, CInt(iLastCol + 1), GetObjetivoQuestionPoints(),
                              ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            oSheet(iCurrentRow, iCurrentCol, iCurrentRow, CInt(iLastCol)).Merge()
            FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.PossibleObjectivePoints & ":",
                             ExcelHAlign.HAlignRight, ExcelVAlign.VAlignTop)

            FillCellWithValue(oSheet, iCurrentRow, CInt(iLastCol + 1), oStats.First.Test.PossibleObjectivePoints,
                              ExcelHAlign.HAlignLeft, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
            iCurrentRow += 1

            ' Versions with no respondent keys are skipped entirely, so they get no header row and
            ' no spacing.
            For Each oRespondentsVersionInd As Object In oStats.First.Keys()
                Dim oVersionRespondentKeys As Object = oStats.First.Respondents.KeysByVersion(oRespondentsVersionInd)
                If oVersionRespondentKeys Is Nothing Then Continue For

                iCurrentCol = 2
                ' The question set's VersionID is set to this version before the header loops and
                ' key lists below read the question enumerations.
                oRDD.Questions.VersionID = oRespondentsVersionInd
                PrintVersion(oSheet, oRespondentsVersionInd, iCurrentRow, iCurrentCol)

                If iNumSubjective > 0 Then
                    ' This is the first subjective column. CInt(True)
                    ' is -1 in VB, so Math.Abs makes the test-code term 1. For example, column 2
                    ' plus 1 plus 3 ID fields plus 1 for the test code plus 1 for responses gives
                    ' column 8, which matches where the header loops place the first subjective
                    ' name.
                    Dim iFirstSubjCol As Integer = iCurrentCol + 1 + iNumIDField + Math.Abs(CInt(oRDD.Questions.Exists(sObjetivoTestCode))) + 1
                    ' iLastCol is reused here as the last subjective column. The merge only
                    ' happens when the span is wider than one cell.
                    iLastCol = iFirstSubjCol + iNumSubjective - 1

                    If iNumSubjective > 1 Then
                        oSheet(iCurrentRow, iFirstSubjCol, iCurrentRow, CInt(iLastCol)).Merge()
                    End If

                    FillCellWithText(oSheet, iCurrentRow, iFirstSubjCol, My.Resources.SubjectiveFeedback,
                                     ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                End If

                iCurrentRow += 1

                ' The "Note" heading sits over column 2, which holds each respondent's objective
                ' score. The headings that follow must stay in the same order as the values
                ' written per respondent row.
                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Note,
                                 ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)


                If oRDD.Questions.Exists(sObjetivoTestCode) Then
                    iCurrentCol = iCurrentCol + 1
                    FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.TestCode,
                                     ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                End If

                Dim sIDName As String = oRDD.Questions.NextIDField()
                Do While oRDD.Questions.Exists(sIDName)
                    iCurrentCol = iCurrentCol + 1
                    FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oRDD.Questions.Item(sIDName).Name,
                                     ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                    sIDName = oRDD.Questions.NextIDField(sIDName)
                Loop

                iCurrentCol = iCurrentCol + 1

                FillCellWithText(oSheet, iCurrentRow, iCurrentCol, My.Resources.Responses,
                                 ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)

                Dim sSubjName As String = oRDD.Questions.NextSubjective()
                Do While oRDD.Questions.Exists(sSubjName)
                    iCurrentCol = iCurrentCol + 1
                    FillCellWithText(oSheet, iCurrentRow, iCurrentCol, oRDD.Questions.Item(sSubjName).Name,
                                     ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                    sSubjName = oRDD.Questions.NextSubjective(sSubjName)
                Loop

                ' Fills and borders the header row from column 2 to the last heading written, so
                ' the styled width follows however many optional columns were added.
                oSheet(iCurrentRow, 2, iCurrentRow, iCurrentCol).CellStyle.Color = HeaderBackgroundColor
                oSheet(iCurrentRow, 2, iCurrentRow, iCurrentCol).BorderAround(ExcelLineStyle.Medium)
                oSheet(iCurrentRow, 2, iCurrentRow, iCurrentCol).BorderInside(ExcelLineStyle.Thin)

                ' Graded and subjective question keys are collected once per version and reused
                ' for every respondent row, rather than re-walking the question list each time.
                Dim aGradedKeys, aSubjKeys As List(Of String)

                aGradedKeys = New List(Of String)

                sSubjName = oRDD.Questions.NextGraded()
                Do While oRDD.Questions.Exists(sSubjName)
                    aGradedKeys.Add(sSubjName)
                    sSubjName = oRDD.Questions.NextGraded(sSubjName)
                Loop

                aSubjKeys = New List(Of String)

                sSubjName = oRDD.Questions.NextSubjective()
                Do While oRDD.Questions.Exists(sSubjName)
                    aSubjKeys.Add(sSubjName)
                    sSubjName = oRDD.Questions.NextSubjective(sSubjName)
                Loop

                For Each iRespondentIDInd As Object In oVersionRespondentKeys
                    iCurrentRow += 1
                    iCurrentCol = 1
                    ' The positional index from a case-insensitive IndexOf is what GetResponse is
                    ' called with; the stats object itself is fetched by key.
                    Dim iRespondentID As Integer = oStats.First.Respondents.IndexOf(iRespondentIDInd, VBA.VbCompareMethod.vbTextCompare)
                    Dim oRespondentStats As RQSStats107.clsRQSRespondentStats = oStats.First.Respondents.Item(iRespondentIDInd)
                    iCurrentCol = iCurrentCol + 1
                    FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, oRespondentStats.ObjectiveScore,
                                      ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

                    If oRDD.Questions.Exists(sObjetivoTestCode) Then
                        iCurrentCol = iCurrentCol + 1
                        Dim sTestCode As String = oResponses.GetResponse(iRespondentID, sObjetivoTestCode)
                        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, sTestCode,
                                         ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                    End If

                    ' The ID values come from the respondent's RespondentIDs collection rather
                    ' than the ID-field questions used for the headings, so both must line up for
                    ' the columns to match.
                    For Each sKeyID As String In oStats.First.Respondents.Item(iRespondentIDInd).RespondentIDs.Items()
                        iCurrentCol += 1
                        FillCellWithText(oSheet, iCurrentRow, iCurrentCol, sKeyID,
                                         ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    Next

                    ' report the current responses
                    Dim sResponses As String = String.Empty

                    For i = 0 To aGradedKeys.Count - 1
                        sSubjName = aGradedKeys.Item(i)
                        Dim oQuestion As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions.Item(sSubjName)
                        Dim sResponse As String = oResponses.GetResponse(iRespondentID, sSubjName)

                        ' Each graded question adds exactly one character, which keeps answer
                        ' positions aligned. Empty, blank-text and missing-text responses become a
                        ' space, and multi-character responses become "*". For example, responses
                        ' "A", "" and "BC" give "A *".
                        Select Case True
                            Case sResponse.Length = 0, sResponse = oQuestion.BlankText, sResponse = oQuestion.MissingText
                                sResponse = " "
                            Case sResponse.Length > 1
                                sResponse = "*"
                        End Select

                        sResponses = sResponses & sResponse
                    Next i

                    iCurrentCol += 1
                    FillCellWithText(oSheet, iCurrentRow, iCurrentCol, sResponses,
                                     ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)

                    For i = 0 To aSubjKeys.Count - 1
                        sSubjName = aSubjKeys.Item(i)
                        Dim oResponse As Object = oResponses.GetResponse(iRespondentID, sSubjName)
                        ' Subjective responses are read as numbers and divided by 100 for the
                        ' percent format. For example, a stored 85 becomes 0.85; text that Val
                        ' cannot read gives 0.
                        Dim iScore As Double = Val(oResponse) / 100

                        iCurrentCol += 1
                        FillCellWithValue(oSheet, iCurrentRow, iCurrentCol, iScore,
                                          ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, PercentNumberFormat)

                    Next
                Next
                ' Leaves one empty row between the last respondent of a version and the next
                ' version's heading.
                iCurrentRow += 2
            Next

            ' Autofit runs after all content is written, so column widths and row heights reflect
            ' the final text.
            oSheet.UsedRange.AutofitColumns()
            oSheet.UsedRange.AutofitRows()

            Return True
        Catch Exp As Exception
            ' As in the statistics column writer, any failure, including the non-test exception,
            ' is reported with code 9000 and turned into a False return.
            basError.HandleError(oError, basError.GetLineNumber(Exp.ToString()), Exp.ToString(), System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try
    End Function

#End Region

End Class
