' Defines a bit-flag set of report kinds with preset groupings, plus helpers for writing report
' worksheets. One helper writes a value into a cell, shows sentinel numbers as a placeholder
' character, and formats real numbers. Another checks whether the loaded report data is a graded
' test, and it must only be called after initialization. The two answer helpers share the
' bTreatPartialCreditAsIncorrect setting, so they agree on which answers count as fully correct.
Option Strict On
Option Explicit On

Imports System.Drawing.Color
Imports Zalbevio.Remark.Analysis.Definition.Interop
Imports Syncfusion.XlsIO

Partial Public Class Excel36

    ''' <summary>
    ''' Each member is a distinct power of two, so kinds combine with Or and are tested with And.
    ''' </summary>
    <Flags()> Public Enum ReportType
        None = 0
        StudentStats = 1
        ClassFrequency = 2
        TestStatistics = 4
        StudentResponse = 8
        CondensedTest = 16
        LearningObjectives = 32
        StudentAchievement = 64
        DetailedItemAnalysisGrade = 128
        DetailedItemAnalysisSurvey = 256
        ItemAnalysisGraph = 512
        CondensedItemAnalysis = 1024
        BasicItemAnalysis = 2048
        ItemStatistics = 4096
        TestItemStatistics = 8192
        QuestionMean = 16384
        AnalysisGroup = 32768
        BasicItemAnalysisStatistics = 65536
        CondensedItemAnalysisStatistics = 131072
        BallotResults = 262144
        ''' <summary>
        ''' Objetivo belongs to none of the groupings below, so All does not include it.
        ''' </summary>
        Objetivo = 524288

        AllTest = StudentStats Or ClassFrequency Or TestStatistics Or StudentResponse Or CondensedTest Or
                LearningObjectives Or StudentAchievement Or DetailedItemAnalysisGrade Or ItemAnalysisGraph Or
                 CondensedItemAnalysis Or TestItemStatistics

        ''' <summary>
        ''' StudentResponse (8) is already in AllTest, so Xor clears that bit, giving AllTest
        ''' without the student response report.
        ''' </summary>
        AllTestAdvanced = AllTest Xor StudentResponse

        AllSurvey = DetailedItemAnalysisSurvey Or ItemAnalysisGraph Or CondensedItemAnalysis Or BasicItemAnalysis Or
                ItemStatistics Or QuestionMean Or AnalysisGroup Or BasicItemAnalysisStatistics Or
                CondensedItemAnalysisStatistics Or BallotResults
        ''' <summary>
        ''' ItemAnalysisGraph and CondensedItemAnalysis are in both groups; Or keeps one copy of
        ''' each bit.
        ''' </summary>
        All = AllTest Or AllSurvey
    End Enum

    ''' <summary>
    ''' Alignment is set before the value, so the invalid-value branch can override the horizontal
    ''' alignment afterwards.
    ''' </summary>
    Private Sub FillCellWithValue(ByRef oSheet As IWorksheet, ByVal iRow As Integer, ByVal iCol As Integer, ByVal oValue As Object, Optional ByVal eHAlign As ExcelHAlign = ExcelHAlign.HAlignGeneral, Optional ByVal eVAlign As ExcelVAlign = ExcelVAlign.VAlignTop, Optional ByVal eInvalidHAlign As ExcelHAlign = ExcelHAlign.HAlignRight, Optional ByVal sNumberFormat As String = Nothing)
        oSheet(iRow, iCol).HorizontalAlignment = eHAlign
        oSheet(iRow, iCol).VerticalAlignment = eVAlign

        If IsNumeric(oValue) Then
            ' Numeric values equal to either sentinel are written as a placeholder character, not
            ' as a number.
            If CDbl(oValue) = RQSInvalidValue OrElse CDbl(oValue) = RQSClassAverage Then
                oSheet(iRow, iCol).Text = My.Resources.DataInvalidChar
                oSheet(iRow, iCol).HorizontalAlignment = eInvalidHAlign
            Else
                ' A blank or missing format falls back to the instance's decimal format.
                If String.IsNullOrWhiteSpace(sNumberFormat) Then sNumberFormat = Me.DecimalNumberFormat
                oSheet(iRow, iCol).Number = CDbl(CStr(oValue))
                oSheet(iRow, iCol).NumberFormat = sNumberFormat
            End If
        Else
            ' Values that are not numeric are written as text.
            oSheet(iRow, iCol).Text = CStr(oValue)
        End If
    End Sub

    Public Function IsTest() As Boolean
        If bInitialized = False Then
            Throw New Exception(My.Resources.ExceptionNotInitialized)
        End If

        ' Only the Grade and GenericGrade report types count as tests.
        Return oRDD.ReportType = Key.RQSReportType.Grade OrElse oRDD.ReportType = Key.RQSReportType.GenericGrade
    End Function

    Private Function IsAnswerCorrect(ByVal oQuestion As Question, ByVal sAnswer As String) As Boolean
        Dim oItem As Object = oQuestion.CorrectAnswers.FindByValue(sAnswer, True)

        ' An answer that matches but is worth less than full points counts as incorrect here. For
        ' example, with Points.Correct of 2, an answer worth 1 returns False.
        If oQuestion.PartialCredit AndAlso Me.bTreatPartialCreditAsIncorrect AndAlso oQuestion.CorrectAnswers.Exists(oItem) Then
            Return oQuestion.CorrectAnswers.Item(oItem).Points >= oQuestion.Points.Correct
        End If

        Return oQuestion.CorrectAnswers.Exists(oItem)
    End Function

    Private Function GetCorrectAnswer(ByVal oQuestion As Question) As String
        Dim sCorrectAnswer As String = String.Empty

        If oQuestion.PartialCredit AndAlso Me.bTreatPartialCreditAsIncorrect Then

            ' Only answers that earn full points are listed.
            For Each sAns As String In oQuestion.CorrectAnswers.Keys()
                If oQuestion.CorrectAnswers(sAns).Points >= oQuestion.Points.Correct Then sCorrectAnswer &= oQuestion.CorrectAnswers(sAns).Value & ","
            Next sAns
            ' This removes the trailing comma and leaves an empty string if no answer qualifies.
            sCorrectAnswer = sCorrectAnswer.TrimEnd(","c)

            ' Several answers are wrapped in parentheses, so "A,C" becomes "(A,C)", while a single
            ' "A" stays as it is.
            If (InStr(1, sCorrectAnswer, ",")) > 0 Then
                sCorrectAnswer = "(" & sCorrectAnswer & ")"
            End If
        Else
            sCorrectAnswer = oQuestion.CorrectAnswers.ValuesAsString(",", True)
        End If

        Return sCorrectAnswer
    End Function

End Class
