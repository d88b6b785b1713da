' Declares the report-selection flags and private helpers that write worksheet cells and decide
' answer correctness for report output. Both cell writers set alignment before content.
' FillCellWithValue sends numeric input through a number format and shows two sentinel values as
' the invalid-data marker. IsTest needs the instance initialized first. IsAnswerCorrect and
' GetCorrectAnswer apply the same partial-credit rule, so the answers they accept match the
' answers they list.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Math
Imports Syncfusion.XlsIO
Imports Microsoft.VisualBasic
Imports RQSRdd100


Partial Public Class Excel30

    'Constants
    <Flags>
    Public Enum ReportType
        ''' <summary>
        ''' Each report is a separate power of two, so reports can be combined with Or and tested
        ''' with And; for example, StudentResponse is 2 ^ 3 = 8.
        ''' </summary>
        None = 0
        StudentStats = 1
        ClassFrequency = 2
        TestStatistics = 4
        StudentResponse = 2 ^ 3
        CondensedTest = 2 ^ 4
        LearningObjectives = 2 ^ 5
        StudentAchievement = 2 ^ 6
        DetailedItemAnalysisGrade = 2 ^ 7
        DetailedItemAnalysisSurvey = 2 ^ 8
        ItemAnalysisGraph = 2 ^ 9
        CondensedItemAnalysis = 2 ^ 10
        BasicItemAnalysis = 2 ^ 11
        ItemStatistics = 2 ^ 12
        TestItemStatistics = 2 ^ 13
        QuestionMean = 2 ^ 14
        AnalysisGroup = 2 ^ 15
        BasicItemAnalysisStatistics = 2 ^ 16
        CondensedItemAnalysisStatistics = 2 ^ 17
        BallotResults = 2 ^ 18
        AllTest = StudentStats Or ClassFrequency Or TestStatistics Or StudentResponse Or CondensedTest Or LearningObjectives Or StudentAchievement Or DetailedItemAnalysisGrade Or ItemAnalysisGraph Or CondensedItemAnalysis Or TestItemStatistics
        ''' <summary>
        ''' Clears only the StudentResponse bit, so the advanced set is every test report except
        ''' student responses.
        ''' </summary>
        AllTestAdvanced = AllTest And Not StudentResponse
        ''' <summary>
        ''' ItemAnalysisGraph and CondensedItemAnalysis are in both AllTest and AllSurvey, and
        ''' combining them with Or in All keeps each bit only once.
        ''' </summary>
        AllSurvey = DetailedItemAnalysisSurvey Or ItemAnalysisGraph Or CondensedItemAnalysis Or BasicItemAnalysis Or ItemStatistics Or QuestionMean Or AnalysisGroup Or BasicItemAnalysisStatistics Or CondensedItemAnalysisStatistics Or BallotResults
        All = AllTest Or AllSurvey
    End Enum

    'Class Properties

    'Internal only

    Private Sub FillCellWithText(ByRef oSheet As IWorksheet, ByVal iRow As Integer, ByVal iCol As Integer,
                                 ByVal sValue As String,
                                 Optional ByVal eHAlign As ExcelHAlign = ExcelHAlign.HAlignGeneral,
                                 Optional ByVal eVAlign As ExcelVAlign = ExcelVAlign.VAlignTop)

        oSheet(iRow, iCol).HorizontalAlignment = eHAlign
        oSheet(iRow, iCol).VerticalAlignment = eVAlign
        oSheet(iRow, iCol).Text = sValue

    End Sub

    Private Sub FillCellWithValue(ByRef oSheet As IWorksheet, ByVal iRow As Integer, ByVal iCol As Integer,
                                  ByVal oValue As Object,
                                  Optional ByVal eHAlign As ExcelHAlign = ExcelHAlign.HAlignGeneral,
                                  Optional ByVal eVAlign As ExcelVAlign = ExcelVAlign.VAlignTop,
                                  Optional ByVal eInvalidHAlign As ExcelHAlign = ExcelHAlign.HAlignRight,
                                  Optional ByVal sNumberFormat As String = Nothing)

        oSheet(iRow, iCol).HorizontalAlignment = eHAlign
        oSheet(iRow, iCol).VerticalAlignment = eVAlign
        If IsNumeric(oValue) Then
            ' A numeric -999 or -998 is written as the invalid-data text with eInvalidHAlign, not
            ' as a number.
            If CDbl(oValue) = -999 OrElse CDbl(oValue) = -998 Then
                oSheet(iRow, iCol).Text = My.Resources.DataInvalidChar
                oSheet(iRow, iCol).HorizontalAlignment = eInvalidHAlign
            Else
                ' A format that is Nothing, empty or whitespace falls back to DecimalNumberFormat,
                ' so callers may leave it out.
                If String.IsNullOrWhiteSpace(sNumberFormat) Then
                    sNumberFormat = DecimalNumberFormat
                End If
                oSheet(iRow, iCol).Number = CDbl(CStr(oValue))
                oSheet(iRow, iCol).NumberFormat = sNumberFormat
            End If
        Else
            ' A value that IsNumeric rejects goes into the cell as text, with no number format.
            oSheet(iRow, iCol).Text = CStr(oValue)
        End If

    End Sub

    Public Function IsTest() As Boolean
        If (Not bInitialized) Then
            Throw New Exception(My.Resources.ExceptionNotInitialized)
        Else
            ' Grade and generic grade reports both count as tests; every other report type returns
            ' False.
            Return (oRDD.ReportType = RQSRdd100.RQSReportType.RQSReportTypeGrade OrElse oRDD.ReportType = RQSRdd100.RQSReportType.RQSReportTypeGenericGrade)
        End If

    End Function

    Private Function IsAnswerCorrect(ByVal oQuestion As clsRQSRDDQuestion, ByVal sAnswer As String) As Boolean

        Dim bCorrect As Boolean
        Dim vKey As Object

        vKey = oQuestion.CorrectAnswers.Find(sAnswer)
        ' When partial credit is treated as incorrect, a matched answer is correct only if its
        ' points reach the question's full Correct points; for example, a 1-point answer on a
        ' 2-point question is marked incorrect. Otherwise it is enough that the found key exists.
        If (oQuestion.PartialCredit) AndAlso (bTreatPartialCreditAsIncorrect) AndAlso (oQuestion.CorrectAnswers.Exists(CStr(vKey))) Then
            'Test for full credit
            bCorrect = (oQuestion.CorrectAnswers(CStr(vKey)).Points >= oQuestion.Points.Correct)
        Else
            bCorrect = oQuestion.CorrectAnswers.Exists(CStr(vKey))
        End If

        Return bCorrect

    End Function

    Private Function GetCorrectAnswer(ByVal oQuestion As clsRQSRDDQuestion) As String

        Dim sCorrect As String = String.Empty
        Dim vKey As Object

        If (oQuestion.PartialCredit) AndAlso (bTreatPartialCreditAsIncorrect) Then
            'Test for full credits
            For Each vKey In oQuestion.CorrectAnswers.Keys
                ' Only answers worth full points are collected, each followed by a comma that is
                ' trimmed afterward.
                If (oQuestion.CorrectAnswers(CStr(vKey)).Points >= oQuestion.Points.Correct) Then
                    sCorrect = sCorrect & oQuestion.CorrectAnswers(CStr(vKey)).Value & ","
                End If
            Next
            sCorrect = sCorrect.TrimEnd(","c)
            ' If more than one answer remains, the list is put in parentheses, so "A,C" becomes
            ' "(A,C)". A single answer stays bare, and if no answer qualifies the result is empty.
            If InStr(1, sCorrect, ",") > 0 Then sCorrect = "(" & sCorrect & ")"
        Else
            sCorrect = oQuestion.CorrectAnswers.ValuesAsString(",", True)
        End If

        Return sCorrect

    End Function
End Class
