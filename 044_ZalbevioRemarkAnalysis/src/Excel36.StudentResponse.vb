Imports Syncfusion.XlsIO


Partial Public Class Excel36
#Region " locals "
#End Region

#Region "Export Student Response Charting"
    Private Function ExportStudentResponse(ByRef oSheet As IWorksheet) As Boolean
        Try
            If Not IsTest() Then
                ' The throw lands in the Catch below, so a non-test definition is reported
                ' through basError and the method returns False rather than raising.
                Throw New Exception(String.Format(My.Resources.ExceptionCannotGenerateTestReport, My.Resources.ReportTitleStudentResponse))
            End If


            'if the question ID field was found, add another column to
            'the charts for the IDs
            Dim NumIDQuestions As Integer = Math.Max(oRDD.Questions.NumIDField(), 1)
            ' At least one ID column is always reserved, even when no ID field exists. With 2
            ' ID fields, Total is column 3, Percent 4 and Grade 5, and question columns start
            ' at 6.
            Dim TotalCol As Integer = 1 + NumIDQuestions
            Dim PercentCol As Integer = TotalCol + 1
            Dim GradeCol As Integer = PercentCol + 1

            'tracking variables for rows and columns within the sheet
            Dim r As Integer = 1
            Dim c As Integer = 1

            'export the report title and table headers
            PrintTitle(My.Resources.ReportTitleStudentResponse, r, oSheet, oRDD.Questions.NumGradedOrSubjective() + NumIDQuestions + 3, 1)
            oSheet.Name = My.Resources.ReportTitleStudentResponse

            'create a chart for each test version by 
            'sorting all its respondents by score
            For Each version In oStats.First.Keys

                'skip to next version if none of its tests were taken
                If oStats.First.Respondents.HasAnyByVersion(version) Then

                    ' Selects this version on the definition before its heading, ID fields and
                    ' answer key are read below.
                    oRDD.Questions.VersionID = version

                    'print the header information for this version
                    PrintVersion(oSheet, version, r, 1)

                    'get a handle to the test statistics
                    Dim oTest As RQSStats107.clsRQSTestStats = oStats.First()(version).Test

                    'get a handle to the row which contains the detailed
                    'respondent responses to ease our calculation of
                    'score, percent, and grade
                    Dim oDetailRow As Integer = r

                    'output the student ID label and heading
                    Dim idfield As String = oRDD.Questions.NextIDField()
                    ' Writes one heading per reserved ID column. When no matching ID field
                    ' exists, the Students label is used instead.
                    For col As Integer = 1 To 1 + NumIDQuestions - 1
                        FillCellWithText(oSheet, r, col, If(oRDD.Questions.Exists(idfield), oRDD.Questions(idfield).Name, My.Resources.Students), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignBottom)
                        idfield = oRDD.Questions.NextIDField(idfield)
                    Next

                    'output the total, percent, and grade headings
                    FillCellWithText(oSheet, r, TotalCol, My.Resources.Total, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                    ' In Excel, rotation values from 91 to 180 turn text downward. A value of
                    ' 150 tilts the heading 60 degrees clockwise.
                    oSheet(r, TotalCol).CellStyle.Rotation = 150

                    c += 1
                    FillCellWithText(oSheet, r, PercentCol, My.Resources.Percent, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                    oSheet(r, PercentCol).CellStyle.Rotation = 150

                    c += 1
                    FillCellWithText(oSheet, r, GradeCol, My.Resources.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                    oSheet(r, GradeCol).CellStyle.Rotation = 150

                    'output the answer key total possible points
                    r += 1
                    FillCellWithText(oSheet, r, 1, My.Resources.AnswerKey, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, r, TotalCol, oTest.TotalPossiblePoints, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)

                    'color the header background
                    oSheet(r, 1, r, GradeCol).CellStyle.Color = HeaderBackgroundColor

                    'handy variables
                    Dim scoreindex As Integer
                    Dim curr As Integer
                    Dim corr As Integer

                    'output all the scores
                    For Each respondent In oStats.First.Respondents.KeysByVersion(version)

                        r += 1
                        Dim oInfo As RQSStats107.clsRQSRespondentStats = oStats.First.Respondents.Respondent(respondent)

                        ' Respondent IDs are written from column 1 in the order of
                        ' RespondentIDs.Keys.
                        c = 0
                        For Each respondentID In oInfo.RespondentIDs.Keys
                            FillCellWithText(oSheet, r, 1 + c, oInfo.RespondentIDs.Item(respondentID), ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                            c += 1
                        Next

                        FillCellWithValue(oSheet, r, TotalCol, oInfo.TotalScore, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithValue(oSheet, r, PercentCol, oInfo.PercentScore, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                        FillCellWithText(oSheet, r, GradeCol, oInfo.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)
                        oSheet(r, TotalCol, r, GradeCol).CellStyle.Color = HeaderBackgroundColor

                    Next

                    'output the question columns with color coded values
                    'based on response correctness
                    c = GradeCol

                    ' Moves below the last respondent so the Mean row lands there even when
                    ' the version has no graded or subjective question. A question column ends
                    ' on this same row.
                    r += 1
                    For Each question In oStats.First()(version).Questions.Keys

                        ' Only graded or subjective questions get a column. Their count
                        ' matches the width passed to PrintTitle.
                        Dim oQuestion As Zalbevio.Remark.Analysis.Definition.Interop.Question = oRDD.Questions.Item(question)
                        ' This is the question's position in the whole definition, not within
                        ' the version. GetResponse is indexed that way.
                        scoreindex = oRDD.Questions.IndexOf(question)

                        If oQuestion.IsGradedOrSubjective Then

                            'create a handle to the question stats
                            Dim oQuestionStats As RQSStats107.clsRQSQuestionStats = oStats.First()(version).Questions.Question(question)

                            ' Every question column restarts at the heading row. Its rows line
                            ' up with the score rows because respondents are walked in the
                            ' same KeysByVersion order.
                            r = oDetailRow
                            c += 1

                            'output the question label
                            FillCellWithText(oSheet, r, c, oQuestion.Name, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignBottom)
                            oSheet(r, c).CellStyle.Rotation = 150
                            oSheet(r, c).CellStyle.Font.Underline = ExcelUnderline.Single

                            'output the question correct answer
                            r += 1
                            FillCellWithValue(oSheet, r, c, GetCorrectAnswer(oQuestion), ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                            oSheet(r, c).CellStyle.Color = HeaderBackgroundColor

                            'output column of data for the answer to this question
                            'by each respondent
                            For Each respondent In oStats.First.Respondents.KeysByVersion(version)
                                r += 1

                                ' The index is the respondent's position among all
                                ' respondents, compared without regard to case. It is not the
                                ' position within this version.
                                curr = oStats.First.Respondents.IndexOf(respondent, VBA.VbCompareMethod.vbTextCompare)

                                ' corr is read after the call as the correctness code for this
                                ' response.
                                Dim tmp As String = oResponses.GetResponse(curr, scoreindex, corr)

                                If oQuestion.SubjectiveField Then
                                    ' Subjective answers are written as numbers so the column
                                    ' stays numeric. Val gives 0 for text that does not start
                                    ' with a number.
                                    FillCellWithValue(oSheet, r, c, Val(tmp), ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                                Else
                                    FillCellWithText(oSheet, r, c, tmp, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop)

                                    'Based on the result, flag appropriately
                                    Select Case corr
                                        Case 1 : oSheet(r, c).CellStyle.Color = GreenColor
                                        Case 2 : oSheet(r, c).CellStyle.Color = RedColor
                                        Case 3 : oSheet(r, c).CellStyle.Color = BrownColor
                                        Case 4 : oSheet(r, c).CellStyle.Color = YellowColor
                                    End Select
                                End If
                            Next

                            'output the percent correct for this question
                            r += 1
                            ' Subjective questions show the mean score, because percent
                            ' correct does not apply to them.
                            FillCellWithValue(oSheet, r, c, If(oQuestion.SubjectiveField, oQuestionStats.QuestionMean, oQuestionStats.QuestionPercentCorrect), ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignCenter, Nothing)
                            oSheet(r, c).CellStyle.Color = HeaderBackgroundColor

                        End If

                    Next


                    'output the test mean score, and percent correct
                    FillCellWithText(oSheet, r, 1, My.Resources.Mean, ExcelHAlign.HAlignGeneral, ExcelVAlign.VAlignTop)
                    FillCellWithValue(oSheet, r, TotalCol, oTest.Mean, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, r, PercentCol, oTest.Percent, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    FillCellWithValue(oSheet, r, GradeCol, oTest.Grade, ExcelHAlign.HAlignCenter, ExcelVAlign.VAlignTop, ExcelHAlign.HAlignRight, Nothing)
                    oSheet(r, 1, r, GradeCol).CellStyle.Color = HeaderBackgroundColor

                    'outline the table in a big border
                    oSheet(oDetailRow, 1, r, c).BorderAround(ExcelLineStyle.Medium)
                    oSheet(oDetailRow, 1, r, c).BorderInside(ExcelLineStyle.Thin)

                    'jump down 2 rows to the next version
                    r += 2

                End If
            Next

            'autoformat the sheet
            oSheet.UsedRange.AutofitColumns()
            oSheet.UsedRange.AutofitRows()

            'freeze the header rows and ID columns
            oSheet(If(oRDD.Versions.HasMultiple, 5, 8), GradeCol + 1).FreezePanes()

            Return True
        Catch ex As Exception
            ' Any failure, including the non-test check above, is logged with code 9000. The
            ' caller only sees False.
            basError.HandleError(oError, basError.GetLineNumber(ex.ToString), ex.ToString, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & System.Reflection.MethodBase.GetCurrentMethod.Name, 9000)
            Return False
        End Try
    End Function
#End Region
End Class
