' Lays out a worksheet named Data in vertical blocks, using a running row cursor: per-question
' response and point tables, a test-only answer-key and weight block, the respondents' raw answers
' read through OLE DB, per-objective score formulas, per-question statistics, grade scales and
' test statistics, benchmarks, and for surveys per-respondent response values with means. Nearly
' every block is published as workbook names built from resource prefixes plus a question's
' Reference or an objective's Description, and later formulas address those names rather than cell
' addresses. The answer key is changed in place, since Description and Reference are assigned
' here, and the fields _QuestionColumns and _NumRespondents are filled here for the formulas. The
' layout depends on each question keeping the same column in the key block, the raw data and the
' statistics rows. Success returns True; an exception is reported and turns into False.
Option Strict Off
Option Explicit On

Imports Syncfusion.XlsIO
Imports System.Reflection
Imports Zalbevio.Remark.AnswerKey

Partial Public Class Excel11

    'build data sheet callback

    Private Function BuildDataSheet(ByRef oSheet As IWorksheet, ByRef oConnection As System.Data.OleDb.OleDbConnection, ByRef oAnswerKey As Zalbevio.Remark.AnswerKey.Key) As Boolean

        ' Stays False unless the Try block runs to its end; it is the value handed back at the
        ' bottom.
        Dim oRet As Boolean

        'for tests, missing questions are identified on a per question basis
        'for surveys, the answer key lists the possible answers, plus the missing, multiple and blank options

        'If build data sheet fails, the failure is final!

        Dim oObjective As Objective, oQuestion As Question, oAnswer As Answer

        Try

            'fix objective names, the original name is kept for display purposes, but whitespace is removed for Excel references
            For Each oObjective In oAnswerKey.Objectives
                ' Only spaces become underscores; Description then serves as the suffix of every
                ' per-objective name and as the name of the objective's total score column, while
                ' Name is still written where the objective is labelled for display.
                oObjective.Description = oObjective.Name.Replace(" ", "_")
            Next

            ' The survey and statistics formulas below refer to this sheet explicitly through the
            ' Data! prefix.
            oSheet.Name = "Data"

            ' Row of the question header line; it is set for real once the position of the
            ' answer-key block is known.
            Dim nXR As Integer = 1
            ' First respondent row; reused later as the first row of the grade block and of the
            ' survey value block.
            Dim nDataRow As Integer = 2
            ' Running row cursor that each block advances.
            Dim nYR As Integer = 1
            ' Column cursor, reset at the start of each block.
            Dim numCol As Integer = 1

            Dim numMaxColQ As Integer = oAnswerKey.Questions.Count + numCol

            'populate the possible responses and their points first

            oSheet.Range(nYR, 1).Text = My.Resources.DataSheetResponsesInstructions

            ' Leaves one empty row under the instructions.
            nYR = nYR + 2
            For Each oQuestion In oAnswerKey.Questions

                ' 1-based position in the question list, so the third question becomes QUESTION3;
                ' this string is the key into _QuestionColumns, the suffix of the question's
                ' names, and the name of its raw data column.
                oQuestion.Reference = "QUESTION" & (oAnswerKey.Questions.IndexOf(oQuestion) + 1)

                numCol = 1 '1 is both id tab and answer key/answers/points rows
                oSheet.Range(nYR, numCol).Text = oQuestion.Name
                ' A question with answers takes two rows: choices on row nYR and their points on
                ' row nYR + 1, from column 2 onward. With four answers the choices fill columns 2
                ' to 5 and the missing, multiple and blank markers fill columns 6, 7 and 8.
                If oQuestion.Answers.Count > 0 Then

                    'enumerate all possible responses via the defined name list of values

                    For Each oAnswer In oQuestion.Answers
                        numCol = numCol + 1
                        ' Choices that look numeric are stored as numbers, the same test applied
                        ' to raw responses below, so cell comparisons in the formulas compare like
                        ' with like.
                        If IsNumberIntended(oAnswer.Choice) Then
                            oSheet.Range(nYR, numCol).Number = Val(oAnswer.Choice)
                        Else
                            oSheet.Range(nYR, numCol).Text = oAnswer.Choice
                        End If

                        'answer points
                        'for tests, every answer starts with the incorrect response value, correct answers get their own points
                        If IsTest Then
                            ' Holds the current answer so that its IsMatch and IsMatch2 methods
                            ' can act as predicates for Exists and Find.
                            Dim ansLocal As New TestAnsLocal

                            oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.IncorrectResponse
                            ansLocal.AnsLocal = oAnswer
                            ' Only the first set of correct answers is searched; when it holds a
                            ' match, the points of the matched entry replace the
                            ' incorrect-response default written just above.
                            If oQuestion.CorrectAnswers.Count > 0 AndAlso oQuestion.CorrectAnswers(0).Exists(AddressOf ansLocal.IsMatch) Then
                                oSheet.Range(nYR + 1, numCol).Number = oQuestion.CorrectAnswers(0).Find(AddressOf ansLocal.IsMatch2).Points
                            End If
                        Else
                            ' Surveys take the answer's own numeric value; Val yields 0 for text
                            ' that does not start with a number.
                            oSheet.Range(nYR + 1, numCol).Number = Val(oAnswer.NumericValue)
                        End If


                    Next

                    ' The three marker columns follow the last choice and all score NonResponse
                    ' points; each marker cell and each of its points cells gets its own name so
                    ' raw responses can be compared with it.
                    numCol = numCol + 1
                    'each question has a missing option, multiple option and blank option
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelMissingChar
                    oSheet.Names.Add(My.Resources.ResponseMissingExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.MissingResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelMultiChar
                    oSheet.Names.Add(My.Resources.ResponseMultipleExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.MultipleResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelBlankChar
                    oSheet.Names.Add(My.Resources.ResponseBlankExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.BlankResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))

                    ' The possible-responses name spans every choice plus the three markers.
                    oSheet.Names.Add(My.Resources.PossibleResponsesExcelName & oQuestion.Reference, oSheet.Range(nYR, 2, nYR, numCol))
                    ' For surveys the last three columns are left out, so the values name covers
                    ' the real choices only; tests keep the markers' NonResponse points in it. In
                    ' the four-answer example that is columns 2 to 8 for a test and 2 to 5 for a
                    ' survey.
                    oSheet.Names.Add(My.Resources.ResponseValuesExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, 2, nYR + 1, numCol - (If(IsTest, 0, 3))))

                    ' Moves past this question's two rows.
                    nYR = nYR + 2

                ElseIf oQuestion.IsGradedObjective Then
                    'for a graded objective without a preset answer key, we also provide a missing data entry option

                    numCol = numCol + 1
                    ' With no answers the markers start at column 2, so the marker cells sit at
                    ' columns 2, 3 and 4.
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelMissingChar
                    oSheet.Names.Add(My.Resources.ResponseMissingExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.MissingResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelMultiChar
                    oSheet.Names.Add(My.Resources.ResponseMultipleExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.MultipleResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Text = My.Resources.ExcelBlankChar
                    oSheet.Names.Add(My.Resources.ResponseBlankExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))
                    oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.NonResponse
                    oSheet.Names.Add(My.Resources.BlankResponseValueExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, numCol))

                    oSheet.Names.Add(My.Resources.PossibleResponsesExcelName & oQuestion.Reference, oSheet.Range(nYR, 2, nYR, numCol))
                    oSheet.Names.Add(My.Resources.ResponseValuesExcelName & oQuestion.Reference, oSheet.Range(nYR + 1, 2, nYR + 1, numCol - (If(IsTest, 0, 3))))

                    nYR = nYR + 2
                Else
                    ' A question with neither answers nor graded-objective status takes no rows in
                    ' this block.
                    numCol = numCol + 1
                End If

            Next
            ' Two rows below the last response block.
            nYR = nYR + 2

            oSheet.Range(nYR, 1).Text = My.Resources.DataSheetWeightsInstructions

            nYR = nYR + 2
            numCol = 1
            ' The raw data's question headers are written on this row, above the key block rather
            ' than directly over the data rows.
            nXR = nYR   'row above the answer key block, holds the question headers
            nYR = nYR + 1
            ' Fixed rows of the key block: key on nAK_YR, correct weight one below, missing weight
            ' two below, incorrect weight three below, type four below, then one membership row
            ' per objective.
            Dim nAK_YR As Integer = nYR
            Dim nAK_CORRECT_YR As Integer = nYR + 1
            Dim nAK_INCORRECT_YR As Integer = nYR + 3

            ' The key and weight block exists only for tests; surveys score through the response
            ' value table alone.
            If IsTest Then
                oSheet.Range(nYR, numCol).Text = My.Resources.AnswerKey
                oSheet.Range(nYR + 1, numCol).Text = My.Resources.Correct
                oSheet.Range(nYR + 2, numCol).Text = My.Resources.Missing
                oSheet.Range(nYR + 3, numCol).Text = My.Resources.Incorrect
                oSheet.Range(nYR + 4, numCol).Text = My.Resources.Type

                ' Question columns start at 2, the same columns the raw data uses, because column
                ' 1 holds labels here and the respondent ID there; the row-against-row comparisons
                ' in the score formulas depend on this alignment.
                numCol = numCol + 1
                For Each oQuestion In oAnswerKey.Questions

                    ' Each question restarts at the key row in its own column.
                    nYR = nAK_YR
                    ' A question without correct answers leaves its column empty but still uses
                    ' one, so later questions stay aligned.
                    If oQuestion.CorrectAnswers.Count > 0 Then
                        Dim letter As String = ""

                        'if answer key is multiple answers to the question, string multiple answer together
                        For Each corAns As CorrectAnswer In oQuestion.CorrectAnswers(0)
                            ' Choices are joined with commas and the trailing comma trimmed; with
                            ' choices A and C the two-answer case below turns this into (A,C).
                            letter = letter & corAns.Choice & ","
                        Next
                        letter = letter.Trim(","c)

                        'if multiple answers, label the keys with ()
                        If oQuestion.CorrectAnswers(0).Count > 1 Then
                            letter = "(" & letter & ")"
                        End If

                        ' A single numeric choice such as 3 is stored as a number so it compares
                        ' equal to numeric responses.
                        If IsNumberIntended(letter) Then
                            oSheet.Range(nYR, numCol).Number = Val(letter)
                        Else
                            oSheet.Range(nYR, numCol).Text = letter
                        End If
                        oSheet.Range(nYR + 1, numCol).Number = oQuestion.Points.CorrectResponse
                        oSheet.Range(nYR + 2, numCol).Number = oQuestion.Points.NonResponse
                        oSheet.Range(nYR + 3, numCol).Number = oQuestion.Points.IncorrectResponse
                        ' Partial credit wins over every other type, so multi-answer questions
                        ' match none of the type tests in the score formulas and are scored by the
                        ' separate partial-credit terms instead.
                        oSheet.Range(nYR + 4, numCol).Text = If(oQuestion.CorrectAnswers(0).Count > 1, My.Resources.PartialCredit, If(oQuestion.IsGradedObjective, If(oQuestion.IsExtraCredit, My.Resources.ObjectiveExtraCredit, My.Resources.Objective), If(oQuestion.IsGradedSubjective, If(oQuestion.IsExtraCredit, My.Resources.SubjectiveExtraCredit, My.Resources.Subjective), My.Resources.Ungraded)))

                        nYR = nYR + 5

                        For Each oObjective In oAnswerKey.Objectives

                            ' Writes 1 or 0 per objective, one row per objective in list order;
                            ' these rows become the IsQuestionInSubtest names below.
                            If oObjective.Questions(oAnswerKey.Questions).Contains(oQuestion) Then
                                oSheet.Range(nYR, numCol).Number = 1
                            Else
                                oSheet.Range(nYR, numCol).Number = 0
                            End If
                            nYR = nYR + 1
                        Next


                    End If

                    numCol = numCol + 1

                Next

                ' Each key row is named from column 1 to the last question column, so position k
                ' in the name is sheet column k; INDEX(name, column) in the statistics formulas
                ' relies on this.
                oSheet.Names.Add(My.Resources.AnswerKeyExcelName, oSheet.Range(nAK_YR, 1, nAK_YR, numCol - 1))
                oSheet.Names.Add(My.Resources.CorrectWeightExcelName, oSheet.Range(nAK_YR + 1, 1, nAK_YR + 1, numCol - 1))
                oSheet.Names.Add(My.Resources.MissingWeightExcelName, oSheet.Range(nAK_YR + 2, 1, nAK_YR + 2, numCol - 1))
                oSheet.Names.Add(My.Resources.IncorrectWeightExcelName, oSheet.Range(nAK_YR + 3, 1, nAK_YR + 3, numCol - 1))
                oSheet.Names.Add(My.Resources.TypeExcelName, oSheet.Range(nAK_YR + 4, 1, nAK_YR + 4, numCol - 1))

                ' Objectives are walked in the same order as when the flags were written, so each
                ' name covers its own objective's row.
                nYR = nAK_YR + 5
                For Each oObjective In oAnswerKey.Objectives


                    oSheet.Names.Add(My.Resources.IsQuestionInSubtestExcelName & oObjective.Description, oSheet.Range(nYR, 1, nYR, numCol - 1))

                    nYR = nYR + 1
                Next
            End If

            ' Blank rows between the key block and the raw data block.
            nYR = nYR + 3

            'populate question text, and the responses for each record
            numCol = 1

            Dim sSQL As String = String.Empty

            'build the SQL query based upon test vs survey

            If IsTest Then

                ' For tests the respondent ID comes from RespondentStats and each question is a
                ' TextData1 column named after the question.
                sSQL = "SELECT [RespondentStats].[Respondent ID]"

                For Each oQuestion In oAnswerKey.Questions
                    sSQL = sSQL & ",[TextData1].[" & oQuestion.Name & "]"
                    numCol = numCol + 1
                    oSheet.Range(nXR, numCol).Text = oQuestion.Name
                    ' Question k lands in column k + 1, because column 1 holds the respondent ID
                    ' selected first.
                    _QuestionColumns.Add(oQuestion.Reference, numCol)
                Next

                ' Only the data set's RespondentStats rows of subtest 1 are joined. The ORDER BY
                ' fixes the row order that all per-respondent formulas rely on.
                sSQL = sSQL & " FROM [TextData1] INNER JOIN [RespondentStats] ON [TextData1].[RecordID] = [RespondentStats].[RecordID] AND [TextData1].[Data Set] = [RespondentStats].[Data Set] WHERE [RespondentStats].[Data Set] = """ & Replace(DataSet, """", """""") & """ AND [RespondentStats].[Subtest] = 1 ORDER BY [RespondentStats].[RecordID]"

            Else

                'for survey, we use the record id as key value unless a question tracks the respondent

                Dim sRespondentID As String = "[RecordID]"
                For Each oQuestion In oAnswerKey.Questions

                    ' The first question flagged as a respondent tracker supplies the ID column;
                    ' it still appears again as its own question column.
                    If oQuestion.IsRespondentTracker Then
                        sRespondentID = "[" & oQuestion.Name & "]"
                        Exit For
                    End If
                Next
                sSQL = "SELECT " & sRespondentID

                For Each oQuestion In oAnswerKey.Questions
                    sSQL = sSQL & ",[" & oQuestion.Name & "]"
                    numCol = numCol + 1
                    oSheet.Range(nXR, numCol).Text = oQuestion.Name
                    _QuestionColumns.Add(oQuestion.Reference, numCol)
                Next
                ' Quotes inside DataSet are doubled so the value stays within the double-quoted
                ' literal.
                sSQL = sSQL & " FROM TextData1 WHERE [Data Set] = """ & Replace(DataSet, """", """""") & """ ORDER BY RecordID"
            End If

            Dim numColMax As Integer = numCol + 1

            Dim dt As New DataTable
            Dim da As New System.Data.OleDb.OleDbDataAdapter(sSQL, oConnection)
            ' Each row's ItemArray follows the SELECT order, which is what puts every value in the
            ' column recorded in _QuestionColumns.
            da.Fill(dt)
            ' Loop count for the per-respondent formulas and divisor of the proportion formulas
            ' below.
            _NumRespondents = dt.Rows.Count


            ' The instructions sit two rows above the first respondent row.
            oSheet.Range(nYR - 1, 1).Text = My.Resources.DataSheetRawDataInstructions
            nYR = nYR + 1

            nDataRow = nYR
            Dim oDataRow As DataRow
            Dim oCellData As Object

            For Each oDataRow In dt.Rows
                numCol = 1
                For Each oCellData In oDataRow.ItemArray

                    ' A DBNull field leaves its cell empty.
                    If IsDBNull(oCellData) Then
                    ElseIf IsNumberIntended(CStr(oCellData)) Then
                        ' Val keeps only the leading numeric part of the text.
                        oSheet.Range(nYR, numCol).Number = Val(oCellData)
                    Else
                        oSheet.Range(nYR, numCol).Text = CStr(oCellData)
                    End If

                    numCol = numCol + 1
                Next
                nYR = nYR + 1
            Next

            ' Bounds of the raw block: last respondent row and last data column.
            Dim nMaxRow As Integer = nYR - 1
            Dim nMaxCol As Integer = numCol - 1
            ' Respondent IDs in column 1.
            oSheet.Names.Add(My.Resources.RespondentExcelName, oSheet.Range(nDataRow, 1, nMaxRow, 1))
            Dim nXzCol, nNYzRow As Integer
            For Each oQuestion In oAnswerKey.Questions

                nXzCol = _QuestionColumns(oQuestion.Reference)
                For nNYzRow = nDataRow To nMaxRow

                    Dim oCell As IRange = oSheet.Range(nNYzRow, nXzCol)
                    'take care of the missing, multiple, blank options
                    If oQuestion.Answers.Count > 0 Then
                        ' Recoding the question's own missing, multiple and no-response texts into
                        ' the sheet's marker characters makes raw cells equal to the marker cells
                        ' named in the response block.
                        If oCell.Text = oQuestion.MissingResponseText Then
                            oCell.Text = My.Resources.ExcelMissingChar
                        ElseIf oCell.Text = oQuestion.MultipleResponsesText Then
                            oCell.Text = My.Resources.ExcelMultiChar
                        ElseIf oCell.Text = oQuestion.NoResponseText Then
                            oCell.Text = My.Resources.ExcelBlankChar
                        End If
                    ElseIf oQuestion.IsGradedSubjective Then
                        ' Subjective scores without answer choices are rewritten as numbers, so
                        ' the subjective sums, which count only ISNUMBER cells, include them.
                        If (oSheet.Range(nNYzRow, nXzCol).Text IsNot Nothing) Then
                            oSheet.Range(nNYzRow, nXzCol).Number = Val(oSheet.Range(nNYzRow, nXzCol).Text)
                        End If
                    End If
                Next

                ' The question's data column, rows nDataRow to nMaxRow, is named by its Reference
                ' such as QUESTION3.
                oSheet.Names.Add(oQuestion.Reference, oSheet.Range(nDataRow, _QuestionColumns(oQuestion.Reference), nMaxRow, _QuestionColumns(oQuestion.Reference)))
            Next

            'fill out the scores per objective per person block
            numCol = nMaxCol + 1
            ' Five columns per objective follow the raw data: total, extra credit, objective,
            ' subjective and unweighted score, with headers on the row above the first respondent.
            ' With 10 questions nMaxCol is 11, so the first objective uses columns 12 to 16 and
            ' the second 17 to 21.
            If IsTest = True Then
                Dim nSubtest, nRecord As Integer
                For nSubtest = 1 To oAnswerKey.Objectives.Count
                    nYR = nDataRow - 1
                    nXR = numCol

                    'each score is broken down into extra credit, objective and subjective parts, plus the unweighted score

                    oSheet.Range(nYR, nXR).Text = oAnswerKey.Objectives(nSubtest - 1).Description

                    oSheet.Range(nYR, nXR + 1).Text = My.Resources.ExtraCredit & oAnswerKey.Objectives(nSubtest - 1).Description
                    oSheet.Range(nYR, nXR + 2).Text = My.Resources.Objective & oAnswerKey.Objectives(nSubtest - 1).Description
                    oSheet.Range(nYR, nXR + 3).Text = My.Resources.Subjective & oAnswerKey.Objectives(nSubtest - 1).Description
                    oSheet.Range(nYR, nXR + 4).Text = My.Resources.UnweightedScore & oAnswerKey.Objectives(nSubtest - 1).Description
                    For nRecord = 1 To _NumRespondents
                        numCol = nXR
                        ' One formula row per respondent, on the same rows as the raw data.
                        nYR = nYR + 1

                        'questions with multiple correct answers are summed separately, extra credit marks apart from objective marks
                        Dim accMarks As String, accMarksExtraCredit As String, accMarksObjective As String, accMissingMarks As String

                        ' Each accumulator starts as the literal 0 so that appending +terms always
                        ' gives a valid expression.
                        accMarksExtraCredit = "0"
                        accMarksObjective = "0"
                        accMissingMarks = "0"
                        ' Only multi-answer questions of this objective add terms here;
                        ' single-answer questions are covered by the type-based array sums below.
                        For Each oQuestion In oAnswerKey.Objectives(nSubtest - 1).Questions(oAnswerKey.Questions)

                            If oQuestion.CorrectAnswers.Count > 0 AndAlso oQuestion.CorrectAnswers(0).Count > 1 Then  'for multiple correct answers questions only 
                                ' With any correct answer accepted, the mark is the value of the
                                ' possible response equal to the cell; when none is equal, the
                                ' incorrect weight from this question's column of the key block is
                                ' used.
                                If oQuestion.IsAnyCorrectAnswerAccepted Then
                                    'if any correct answer is accepted as correct, the mark gets the value of the matching response
                                    accMarks = "+SUM((" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "=" & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nYR & ")*" & My.Resources.ResponseValuesExcelName & oQuestion.Reference & ")+" &
                "IF(SUM(((" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & ")=" & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nYR & ")*1)=0," & GetExcelColumnChar((_QuestionColumns(oQuestion.Reference))) & nAK_INCORRECT_YR & ",0)"
                                    ' Adds 1 to the unweighted score when the response equals
                                    ' exactly one possible response and that text is found inside
                                    ' the key cell, for example response C against key (A,C).
                                    accMissingMarks = accMissingMarks & "+IF(AND(SUM((" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "=" & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nYR & ")*1)=1,ISNUMBER(SEARCH(" & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nYR & "," & GetExcelColumnChar((_QuestionColumns(oQuestion.Reference))) & nAK_YR & "))),1,0)"
                                Else
                                    ' Otherwise each possible response found as text within the
                                    ' response cell adds its value, so a response holding several
                                    ' choices collects the sum of their values.
                                    accMarks = "+SUM(NOT(ISERROR(SEARCH(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nYR & ")))*" & My.Resources.ResponseValuesExcelName & oQuestion.Reference & ")"
                                End If
                                ' A multi-answer question that is neither extra credit nor graded
                                ' objective adds nothing to either column.
                                If oQuestion.IsExtraCredit Then
                                    accMarksExtraCredit = accMarksExtraCredit & accMarks
                                ElseIf oQuestion.IsGradedObjective Then
                                    accMarksObjective = accMarksObjective & accMarks
                                End If
                            End If

                        Next

                        'generating extra credit, objective and subjective formulas, based upon the type of each question
                        Dim objectiveFormula, correctMissingPoints0, incorrectWrongMark0 As String

                        ' Array sum over the respondent's row from column 1 to nMaxCol against the
                        ' aligned key rows: for Objective questions of this objective, a response
                        ' equal to the key adds the correct weight. ISNUMBER turns non-numeric
                        ' weight cells, such as the label in column 1, into 0.
                        objectiveFormula = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.Objective & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "=" & My.Resources.AnswerKeyExcelName & ")*(IF(ISNUMBER(" & My.Resources.CorrectWeightExcelName & ")," & My.Resources.CorrectWeightExcelName & ",0)))"
                        ' Cells holding the blank marker earn the missing weight.
                        correctMissingPoints0 = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.Objective & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "=""" & My.Resources.ExcelBlankChar & """)*(IF(ISNUMBER(" & My.Resources.MissingWeightExcelName & ")," & My.Resources.MissingWeightExcelName & ",0)))"
                        ' Cells that differ from the key and are not the blank marker, missing and
                        ' multiple markers included, earn the incorrect weight.
                        incorrectWrongMark0 = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.Objective & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "<>" & My.Resources.AnswerKeyExcelName & ")*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "<>""" & My.Resources.ExcelBlankChar & """)*(IF(ISNUMBER(" & My.Resources.IncorrectWeightExcelName & ")," & My.Resources.IncorrectWeightExcelName & ",0)))"

                        Dim extraCreditFormula As String, correctMissingPointsEC, incorrectWrongMarks As String

                        ' The same three sums restricted to the objective extra-credit type.
                        extraCreditFormula = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.ObjectiveExtraCredit & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "=" & My.Resources.AnswerKeyExcelName & ")*(IF(ISNUMBER(" & My.Resources.CorrectWeightExcelName & ")," & My.Resources.CorrectWeightExcelName & ",0)))"
                        correctMissingPointsEC = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.ObjectiveExtraCredit & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "=""" & My.Resources.ExcelBlankChar & """)*(IF(ISNUMBER(" & My.Resources.MissingWeightExcelName & ")," & My.Resources.MissingWeightExcelName & ",0)))"
                        incorrectWrongMarks = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.ObjectiveExtraCredit & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "<>" & My.Resources.AnswerKeyExcelName & ")*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "<>""" & My.Resources.ExcelBlankChar & """)*(IF(ISNUMBER(" & My.Resources.IncorrectWeightExcelName & ")," & My.Resources.IncorrectWeightExcelName & ",0)))"

                        Dim subjectiveForumla As String, subjectiveExtraCreditFormula As String, totalScoreFormula As String

                        ' Subjective questions score the number entered in the cell; non-numeric
                        ' cells count 0.
                        subjectiveForumla = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.Subjective & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)" & "*(IF(ISNUMBER(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & ")," & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & ",0)))"
                        subjectiveExtraCreditFormula = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.SubjectiveExtraCredit & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)" & "*(IF(ISNUMBER(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & ")," & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & ",0)))"

                        'likewise the unweighted total score
                        totalScoreFormula = "SUM((" & My.Resources.TypeExcelName & "=""" & My.Resources.Objective & """)*(" & My.Resources.IsQuestionInSubtestExcelName & oAnswerKey.Objectives(nSubtest - 1).Description & "=1)*(" & GetExcelColumnChar(1) & nYR & ":" & GetExcelColumnChar(nMaxCol) & nYR & "=" & My.Resources.AnswerKeyExcelName & "))"

                        ' Adds the partial-credit hits to the plain count of Objective questions
                        ' answered as in the key, which carries no weights.
                        totalScoreFormula = totalScoreFormula & "+" & accMissingMarks

                        'total marks
                        oSheet.Range(nYR, nXR).Formula = GetExcelColumnChar((nXR + 1)) & nYR & "+" & GetExcelColumnChar(nXR + 2) & nYR & "+" & GetExcelColumnChar(nXR + 3) & nYR

                        ' These need FormulaArray because they compare whole row ranges; the total
                        ' column is a plain sum of the next three, so subjective extra credit
                        ' reaches the total through the extra-credit column.
                        oSheet.Range(nYR, nXR + 1).FormulaArray = extraCreditFormula & "+" & correctMissingPointsEC & "+" & incorrectWrongMarks & "+" & accMarksExtraCredit & "+" & subjectiveExtraCreditFormula
                        oSheet.Range(nYR, nXR + 2).FormulaArray = objectiveFormula & "+" & incorrectWrongMark0 & "+" & accMarksObjective & "+" & correctMissingPoints0
                        oSheet.Range(nYR, nXR + 3).FormulaArray = subjectiveForumla

                        oSheet.Range(nYR, nXR + 4).FormulaArray = totalScoreFormula

                    Next

                    'add the score columns of this objective as named ranges
                    oSheet.Names.Add(oAnswerKey.Objectives(nSubtest - 1).Description, oSheet.Range(nDataRow, nXR, nYR, nXR))

                    ' Each score column is named from the first respondent row to the last,
                    ' suffixed by the objective's Description; the total column takes the bare
                    ' Description, which the benchmark formula averages.
                    oSheet.Names.Add(My.Resources.ExtraCreditExcelName & oAnswerKey.Objectives(nSubtest - 1).Description, oSheet.Range(nDataRow, nXR + 1, nYR, nXR + 1))
                    oSheet.Names.Add(My.Resources.ObjectiveExcelName & oAnswerKey.Objectives(nSubtest - 1).Description, oSheet.Range(nDataRow, nXR + 2, nYR, nXR + 2))
                    oSheet.Names.Add(My.Resources.SubjectiveExcelName & oAnswerKey.Objectives(nSubtest - 1).Description, oSheet.Range(nDataRow, nXR + 3, nYR, nXR + 3))
                    oSheet.Names.Add(My.Resources.UnweightedScoreExcelName & oAnswerKey.Objectives(nSubtest - 1).Description, oSheet.Range(nDataRow, nXR + 4, nYR, nXR + 4))

                    ' Moves to the next objective's five columns.
                    numCol = numCol + 5
                Next    'for each subtest

                'add statistics per question

                numCol = 1
                ' Leaves a gap below the last respondent row before the statistics rows.
                nYR = nYR + 5

                oSheet.Range(nYR - 1, 1).Text = My.Resources.DataSheetStatsInstructions

                nYR = nYR + 1
                numCol = 1
                ' Three rows per question column: proportion correct, proportion incorrect and
                ' variance.
                oSheet.Range(nYR + 0, numCol).Text = My.Resources.Correct
                oSheet.Range(nYR + 1, numCol).Text = My.Resources.Incorrect
                oSheet.Range(nYR + 2, numCol).Text = My.Resources.Variance
                numCol = numCol + 1

                'maintains max number of columns
                numMaxColQ = 0

                ' Statistics cover only the first objective's questions; with no objectives, First
                ' throws and the Catch turns that into False.
                For Each oQuestion In oAnswerKey.Objectives.First().Questions(oAnswerKey.Questions)

                    ' Statistics sit in the question's own data column.
                    numCol = _QuestionColumns(oQuestion.Reference)
                    'NOTE only need correct counts for graded objective questions
                    If oQuestion.IsGradedObjective Then
                        'correct counts are computed for non extra credit questions only
                        If Not oQuestion.IsExtraCredit Then
                            If oQuestion.CorrectAnswers.Count > 0 AndAlso oQuestion.CorrectAnswers(0).Count > 1 Then  'for multiple correct answers questions only
                                Dim formula As String = String.Empty

                                For Each oAnswer In oQuestion.Answers

                                    ' Counts respondents whose response equals a choice found in
                                    ' the key cell; INDEX(key, numCol) reads this very column
                                    ' because the key name starts at column 1.
                                    If oQuestion.IsAnyCorrectAnswerAccepted Then
                                        'if any correct answer is acceptable for scoring, count all answers that match that criteria
                                        formula = formula & "+IF(ISNUMBER(SEARCH(INDEX(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & (oQuestion.Answers.IndexOf(oAnswer) + 1) & "),INDEX(" & My.Resources.AnswerKeyExcelName & "," & numCol & "))),COUNTIF(" & oQuestion.Reference & ",INDEX(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & (oQuestion.Answers.IndexOf(oAnswer) + 1) & ")),0)"
                                    Else
                                        ' Builds a product over choices: a choice absent from the
                                        ' indexed key cell gives 1 only for responses that do not
                                        ' contain it, a choice present there gives TRUE, so the
                                        ' summed product counts respondents who marked nothing
                                        ' outside the key.
                                        formula = formula & "*IF(NOT(ISNUMBER(SEARCH(INDEX(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & (oQuestion.Answers.IndexOf(oAnswer) + 1) & "),INDEX(Data!_ANSWER_KEY_," & numCol & ")))),NOT(ISNUMBER(SEARCH(INDEX(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & (oQuestion.Answers.IndexOf(oAnswer) + 1) & ")," & oQuestion.Reference & ")))*1,TRUE)"
                                    End If
                                Next

                                ' Substring(1) drops the leading + or * of the first term.
                                If oQuestion.IsAnyCorrectAnswerAccepted Then
                                    formula = "(" & formula.Substring(1) & ")"
                                Else
                                    formula = "SUM(" & formula.Substring(1) & ")"
                                End If
                                ' Divides by the respondent count; 30 of 40 gives 0.75, then 0.25
                                ' incorrect and a variance of 0.75 × 0.25 = 0.1875.
                                oSheet.Range(nYR, numCol).FormulaArray = formula & "/" & _NumRespondents
                                oSheet.Range(nYR + 1, numCol).Formula = "1-" & GetExcelColumnChar(numCol) & nYR
                                oSheet.Range(nYR + 2, numCol).Formula = GetExcelColumnChar(numCol) & nYR & "*" & GetExcelColumnChar(numCol) & (nYR + 1)
                            Else
                                'question mark score count - use COUNTIF
                                oSheet.Range(nYR, numCol).Formula = "COUNTIF(" & oQuestion.Reference & ",INDEX(" & My.Resources.AnswerKeyExcelName & "," & numCol & "))/" & _NumRespondents
                                oSheet.Range(nYR + 1, numCol).Formula = "1-" & GetExcelColumnChar(numCol) & nYR
                                ' Variance of the points each respondent earned: the correct
                                ' weight when the response equals the key, the incorrect weight
                                ' otherwise.
                                oSheet.Range(nYR + 2, numCol).FormulaArray = "VARP(IF((" & oQuestion.Reference & "=" & GetExcelColumnChar(numCol) & nAK_YR & ")," & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nAK_CORRECT_YR & "," & GetExcelColumnChar(_QuestionColumns(oQuestion.Reference)) & nAK_INCORRECT_YR & "))"
                            End If
                        End If
                    ElseIf oQuestion.IsGradedSubjective Then
                        ' Subjective questions get only the variance of their entered scores.
                        oSheet.Range(nYR + 2, numCol).Formula = "VARP(" & oQuestion.Reference & ")"

                    End If
                    ' Tracks the rightmost statistics column so the three names below reach it.
                    numMaxColQ = Math.Max(numMaxColQ, numCol)
                Next
                oSheet.Names.Add(My.Resources.PropCorrectPerQuestionExcelName, oSheet.Range(nYR, 1, nYR, numMaxColQ))
                oSheet.Names.Add(My.Resources.PropIncorrectPerQuestionExcelName, oSheet.Range(nYR + 1, 1, nYR + 1, numMaxColQ))
                oSheet.Names.Add(My.Resources.VariancePerQuestionExcelName, oSheet.Range(nYR + 2, 1, nYR + 2, numMaxColQ))

                'create grade and score block
                numCol = 1

                oSheet.Range(nYR + 5, 1).Text = My.Resources.DataSheetGradesInstructions
                ' Grade scales start three rows below their instructions.
                nDataRow = nYR + 8
                nYR = nDataRow

                For Each oObjective In oAnswerKey.Objectives
                    nYR = nDataRow
                    ' Each objective gets two columns, minimum score then grade, one row per scale
                    ' item in list order, with a blank column before the next objective.
                    For Each oGradeScale As GradeScaleItem In oObjective.GradeScale
                        oSheet.Range(nYR, numCol).Number = oGradeScale.MinScore
                        oSheet.Range(nYR, numCol + 1).Text = oGradeScale.Grade
                        nYR = nYR + 1
                    Next
                    oSheet.Names.Add(My.Resources.GradeScoreExcelName + oObjective.Description, oSheet.Range(nDataRow, numCol, nYR - 1, numCol))
                    oSheet.Names.Add(My.Resources.GradeTextExcelName + oObjective.Description, oSheet.Range(nDataRow, numCol + 1, nYR - 1, numCol + 1))

                    ' nMaxRow ends one past the tallest scale, so the summary table starts below
                    ' every scale.
                    nMaxRow = Math.Max(nMaxRow, nYR)
                    numCol = numCol + 3
                Next
                'now we have enough info to compute values for subtest stats, one column at a time
                nYR = nMaxRow + 1
                numCol = 1
                nDataRow = nYR
                oSheet.Range(nYR, numCol + 1).Text = My.Resources.Total
                oSheet.Range(nYR, numCol + 2).Text = My.Resources.Objective
                oSheet.Range(nYR, numCol + 3).Text = My.Resources.Subjective
                oSheet.Range(nYR, numCol + 4).Text = My.Resources.ExtraCredit
                oSheet.Range(nYR, numCol + 5).Text = My.Resources.NumGradedItems
                oSheet.Range(nYR, numCol + 6).Text = My.Resources.NumGradedItems + My.Resources.ExtraCredit
                oSheet.Range(nYR, numCol + 7).Text = My.Resources.NumGradedItems + My.Resources.Objective
                oSheet.Range(nYR, numCol + 8).Text = My.Resources.NumGradedItems + My.Resources.Subjective
                ' One row per objective; nSubtest is used as the Subtest value in TestStats, so
                ' the objective at list position k reads subtest k.
                For nSubtest = 1 To oAnswerKey.Objectives.Count
                    nYR = nYR + 1
                    numCol = 1
                    'NOTE: concatenate the objective name to the statistics names to separate stats per objective
                    Dim descr As String = oAnswerKey.Objectives(nSubtest - 1).Description

                    oSheet.Range(nYR, numCol).Text = oAnswerKey.Objectives(nSubtest - 1).Name
                    numCol = numCol + 1
                    ' Each value is read by its own query and named with the objective's
                    ' Description so per-objective formulas can reach it.
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "SELECT [Total Possible Points] From TestStats WHERE [data set] = """ & Replace(DataSet, """", """""") & """ and [Subtest]=" & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.TotalPossiblePointsExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "SELECT [Possible Objective Points] From TestStats WHERE [data set] = """ & Replace(DataSet, """", """""") & """ and [Subtest]=" & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.TotalPossiblePointsObjectiveExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "SELECT [Possible Subjective Points] From TestStats WHERE [data set] = """ & Replace(DataSet, """", """""") & """ and [Subtest]=" & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.TotalPossiblePointsSubjectiveExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "SELECT [Possible Extra Credit Points] From TestStats WHERE [data set] = """ & Replace(DataSet, """", """""") & """ and [Subtest]=" & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.TotalPossiblePointsExtraCreditExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1

                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "select [Number Graded Items] from TestStats where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.NumGradedItemsExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "select [Number Graded Items Extra Credit] from TestStats where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.NumGradedExtraCreditExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "select [Number Graded Items Objective] from TestStats where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.NumGradedObjectiveExcelName & descr, oSheet.Range(nYR, numCol))
                    numCol = numCol + 1
                    oSheet.Range(nYR, numCol).Number = CInt(GetObjectFromQuery(oConnection, "select [Number Graded Items Subjective] from TestStats where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = " & CStr(nSubtest)))
                    oSheet.Names.Add(My.Resources.NumGradedSubjectiveExcelName & descr, oSheet.Range(nYR, numCol))

                Next
            End If

            'next benchmark row information
            nYR = nYR + 2
            numCol = 1
            ' One benchmark row per objective: label in column 1, value in column 2.
            For Each oObjective In oAnswerKey.Objectives
                oSheet.Range(nYR, numCol).Text = My.Resources.Benchmark
                'a negative benchmark on a test is computed from the average score
                If oObjective.Benchmark < 0 AndAlso IsTest Then
                    ' Percentage of possible points: an average total of 30 against 40 possible
                    ' gives 75. The TotalPossiblePoints names are created only for tests, which is
                    ' why this path also requires IsTest.
                    oSheet.Range(nYR, numCol + 1).Formula = "AVERAGE(" & oObjective.Description & ")/(" & My.Resources.TotalPossiblePointsExcelName & oObjective.Description & ")*100"
                Else
                    oSheet.Range(nYR, numCol + 1).Number = oObjective.Benchmark
                End If
                oSheet.Names.Add(My.Resources.BenchmarkExcelName & oObjective.Description, oSheet.Range(nYR, numCol + 1))
                nYR = nYR + 1
            Next
            nYR = nYR + 3

            'for surveys, add response values and mean values

            If IsTest = False Then
                ' Leaves a further gap below the benchmarks before the survey values.
                nYR = nYR + 3
                nDataRow = nYR
                'answers may be "missing", "blank" or "multiple", and so need a little extra protection in the formulas
                Dim oAnswerKeyAnswer As Zalbevio.Remark.AnswerKey.Answer = Nothing
                For Each oQuestion In oAnswerKey.Questions

                    ' Extra response text handled like the markers: the Choice of the answer found
                    ' by IsMatch, or $ when none is found.
                    Dim lzMissingKey As String = "$"
                    oAnswerKeyAnswer = oQuestion.Answers.Find(AddressOf IsMatch)
                    If oAnswerKeyAnswer IsNot Nothing Then
                        lzMissingKey = oAnswerKeyAnswer.Choice
                    End If
                    ' Questions without answers have no value table and are skipped.
                    If oQuestion.Answers.Count > 0 Then


                        nYR = nDataRow
                        ' Values sit under the question's own data column, one row per respondent
                        ' from nDataRow.
                        numCol = _QuestionColumns(oQuestion.Reference)
                        For nNYzRow = 1 To _NumRespondents
                            'missing, multiple and blank responses get no value, all others the value of the matching response

                            Dim sFormula As String = "IF(OR(INDEX(" & oQuestion.Reference & "," & nNYzRow & ")=" & My.Resources.ResponseMultipleExcelName & oQuestion.Reference & ",INDEX(" & oQuestion.Reference & "," & nNYzRow & ")=" & My.Resources.ResponseMissingExcelName & oQuestion.Reference & ",INDEX(Data!" & oQuestion.Reference & "," & nNYzRow & ")=" & My.Resources.ResponseBlankExcelName & oQuestion.Reference & ",INDEX(Data!" & oQuestion.Reference & "," & nNYzRow & ")=""" & lzMissingKey & """),"""","
                            Dim nNumAnswers As Integer
                            ' Adds one IF per real choice; only the first Answers.Count entries of
                            ' the possible responses are used, so the markers after them never
                            ' match here. With three answers the result reads
                            ' IF(OR(...),"",IF(...)+IF(...)+IF(...)).
                            For nNumAnswers = 1 To oQuestion.Answers.Count
                                sFormula = sFormula & "IF(INDEX(" & oQuestion.Reference & "," & nNYzRow & ")=INDEX(" & My.Resources.PossibleResponsesExcelName & oQuestion.Reference & "," & nNumAnswers & ")," & "INDEX(" & My.Resources.ResponseValuesExcelName & oQuestion.Reference & "," & nNumAnswers & ")" & ",0)+"
                            Next
                            ' Trim removes the trailing + before the outer IF is closed.
                            oSheet.Range(nYR, numCol).Formula = sFormula.Trim("+"c) & ")"

                            nYR = nYR + 1
                        Next
                        ' Names this question's value rows; the mean below averages them, and
                        ' AVERAGE skips the empty-text results of marker responses.
                        oSheet.Names.Add(My.Resources.StudentSurveyResponseValuesExcelName & oQuestion.Reference, oSheet.Range(nDataRow, numCol, nYR - 1, numCol))

                        'add row which reports the mean measure, by taking the average of the previous rows
                        oSheet.Range(nYR, numCol).Formula = "AVERAGE(" & My.Resources.StudentSurveyResponseValuesExcelName & oQuestion.Reference & ")"

                        oSheet.Names.Add(My.Resources.MeanExcelName & oQuestion.Reference, oSheet.Range(nYR, numCol))

                    End If
                Next

            End If

            oRet = True

        Catch ex As Exception

            ' Reports the line number, message, assembly and method name and code 9000 through the
            ' shared handler; cells and names written before the exception stay on the sheet.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber, ex.Message, Assembly.GetExecutingAssembly().GetName().Name & "." & MethodBase.GetCurrentMethod().Name, 9000)
            oRet = False

        End Try

        ' Returns True only when every block above was built.
        BuildDataSheet = oRet

    End Function
End Class
