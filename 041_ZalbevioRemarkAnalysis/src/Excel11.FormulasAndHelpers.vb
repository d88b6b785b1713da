Partial Public Class Excel11

    '<summary>Gets or sets the Partition Factor.  Default is 27.</summary>
    Private _PartitionFactor As Integer = 27
#Region "Begin Generated Code Section"

    'For All
    Private _ZalbevioTagline As String = My.Resources.ZalbevioTagline
    '<summary>Gets or sets the Data Set.  Default is Primary.</summary>
    Private _DataSet As String = "Primary"
#End Region

    ''' <summary>
    ''' Builds a KR-21 reliability formula, k/(k-1)*(1-M*(k-M)/(k*V)), where k is the number of
    ''' subtest questions of the Objective or PartialCredit type, M is the mean and V the population
    ''' variance (VARP) of the subtest's objective scores. For example, k=20, M=12 and V=16 give
    ''' 20/19*(1-96/320) = 1.0526*0.7 = 0.737.
    ''' </summary>
    Private Function BuildKR21Formula(ByRef sSubtestName As String) As String
        ' Each type test yields 1 or 0, and the two cannot both be true for one question, so other
        ' types add nothing to the array SUM.
        Dim sNumberOfQuestionInSubtest As String = "SUM(Data!" & My.Resources.IsQuestionInSubtestExcelName & sSubtestName & "*(1*(Data!" & My.Resources.TypeExcelName & "=""" & My.Resources.Objective & """)+1*(Data!" & My.Resources.TypeExcelName & "="""
        sNumberOfQuestionInSubtest = sNumberOfQuestionInSubtest & My.Resources.PartialCredit & """)))"
        Dim sAverage As String =
            "AVERAGE(Data!" & My.Resources.ObjectiveExcelName & sSubtestName & ")"

        Dim sVariance As String =
            "VARP(Data!" & My.Resources.ObjectiveExcelName & sSubtestName & ")"

        Dim sFormula As String =
            "(" & sNumberOfQuestionInSubtest & "/(" & sNumberOfQuestionInSubtest &
            "-1))*(1-" & sAverage & "*(" & sNumberOfQuestionInSubtest & "-" & sAverage & ")/(" & sNumberOfQuestionInSubtest & "*" & sVariance & "))"

        ' The text of the formula appears twice. A division by zero (k=1 or V=0) shows "-" instead
        ' of an Excel error.
        Return "IF(ISERROR(" & sFormula & "),""-""," & sFormula & ")"
    End Function


    ''' <summary>
    ''' Builds Cronbach's alpha, k/(k-1)*(1-sum of item variances/variance of total scores), with k
    ''' counting subtest questions that are not Ungraded, ObjectiveExtraCredit or
    ''' SubjectiveExtraCredit. For example, k=10, an item sum of 2.5 and a total variance of 10 give
    ''' 10/9*0.75 = 0.833.
    ''' </summary>
    Private Function BuildCronbachAlpha(ByRef sSubtestName As String) As String
        Dim sNumberOfQuestionInSubtest As String =
            "SUM(Data!" & My.Resources.IsQuestionInSubtestExcelName & sSubtestName &
            "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.Ungraded & """)" &
            "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.ObjectiveExtraCredit & """)" _
                & "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.SubjectiveExtraCredit & """))"

        ' The objective and subjective ranges are added element by element before VARP, so V is
        ' the variance of each student's combined score.
        Dim sSubtestVariance As String =
            "VARP(Data!" & My.Resources.ObjectiveExcelName & sSubtestName &
            "+Data!" & My.Resources.SubjectiveExcelName & sSubtestName & ")"

        ' Non-numeric per-question variances become 0 before the subtest and type filters apply,
        ' so one text cell does not turn the sum into an error. The same three excluded types keep
        ' k and this sum in step.
        Dim sSumItemVariance As String =
            "SUM(IF(ISNUMBER(Data!" & My.Resources.VariancePerQuestionExcelName &
                   "),Data!" & My.Resources.VariancePerQuestionExcelName &
                   ",0)*Data!" & My.Resources.IsQuestionInSubtestExcelName & sSubtestName &
                   "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.Ungraded & """)" &
                   "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.ObjectiveExtraCredit & """)" _
                           & "*(Data!" & My.Resources.TypeExcelName & "<>""" & My.Resources.SubjectiveExtraCredit & """))"

        Dim sFormula As String = sNumberOfQuestionInSubtest &
            "/(" & sNumberOfQuestionInSubtest & "-1)*(1-(" & sSumItemVariance & ")/(" & sSubtestVariance & "))"
        Return "IF(ISERROR(" & sFormula & "),""-""," & sFormula & ")"
    End Function


    ''' <summary>
    ''' Builds the point-biserial correlation (M1-M0)/SD*SQRT(n1*n0/n^2), where students whose
    ''' response equals sAnswerReference are markers. For example, M1=15, M0=11, SD=4, n1=30, n0=70
    ''' and n=100 give 1*SQRT(0.21) = 0.458. The comparisons inside SUM need array evaluation, so
    ''' PrintDetailedItemAnalysis assigns the result as FormulaArray.
    ''' </summary>
    Private Function BuildPointBiserialFormula(ByVal sQuestionID As String, ByVal sSubtestName As String, ByVal sAnswerReference As String) As String
        Dim sAverageOfMarkerStudents As String =
            "SUM((Data!" & sQuestionID & "=" & sAnswerReference & ")*Data!" &
            My.Resources.ObjectiveExcelName & sSubtestName & ")/COUNTIF(Data!" & sQuestionID & "," & sAnswerReference & ")"

        Dim sAverageOfNonMarkerStudents As String =
            "SUM((Data!" & sQuestionID & "<>" & sAnswerReference & ")*Data!" &
            My.Resources.ObjectiveExcelName & sSubtestName & ")/COUNTIF(Data!" & sQuestionID & ",""<>""&" & sAnswerReference & ")"

        Dim sMarkerStudentsCount As String =
            "COUNTIF(Data!" & sQuestionID & "," & sAnswerReference & ")"
        Dim sNonMarkerStudentsCount As String =
            "COUNTIF(Data!" & sQuestionID & ",""<>""&" & sAnswerReference & ")"

        Dim sStandardDeviation As String =
            "STDEVP(Data!" & My.Resources.ObjectiveExcelName & sSubtestName & ")"
        ' n counts only numeric cells in the subtest's objective score range.
        Dim sStudentsInSubtestCount As String =
            "COUNT(Data!" & My.Resources.ObjectiveExcelName & sSubtestName & ")"

        Dim sFormula As String =
            "((" & sAverageOfMarkerStudents & "-" & sAverageOfNonMarkerStudents & ")/(" & sStandardDeviation & "))*SQRT((" & sMarkerStudentsCount & "*" & sNonMarkerStudentsCount & ")/POWER(" & sStudentsInSubtestCount & ",2))"

        Return "IF(ISERROR(" & sFormula & "),""-""," & sFormula & ")"

    End Function

    ''' <summary>
    ''' Builds a nested IF chain over the objective's grade scale: item i returns INDEX(GradeText,i)
    ''' when INDEX(GradeScore,i)&lt;=sCondition, so the first matching item in list order wins. For
    ''' example, two items give =IF(s1&lt;=c,t1,IF(s2&lt;=c,t2,NA)). With no match the NA text is
    ''' returned, and an empty scale gives just that quoted text after "=".
    ''' </summary>
    Private Function BuildGradeScale(ByVal sCondition As String, ByVal oObjective As Zalbevio.Remark.AnswerKey.Objective) As String
        Dim Grades As Integer = 0
        Dim sIF As String = "="
        For Each oGradeAnswer As Zalbevio.Remark.AnswerKey.GradeScaleItem In oObjective.GradeScale
            Grades += 1
            sIF &= "IF(INDEX(Data!" & My.Resources.GradeScoreExcelName & oObjective.Description & "," & Grades & ")" & "<=" & sCondition & ",INDEX(Data!" & My.Resources.GradeTextExcelName & oObjective.Description & "," & Grades & "),"
        Next
        sIF &= """" & My.Resources.NA & """"
        ' Adds one closing bracket for each IF opened in the loop.
        For iGrades As Integer = 1 To Grades
            sIF &= ")"
        Next
        Return sIF
    End Function

    ''' <summary>
    ''' Converts a 1-based column index to letters in bijective base 26. For example, 28 gives the
    ''' prefix for (27\26)=1, "A", then Chr(65+27 Mod 26)="B", so "AB", and 26 gives "Z". Zero or
    ''' below returns empty, which ends the recursion.
    ''' </summary>
    Private Function GetExcelColumnChar(ColumnIndex As Integer) As String
        If (0 >= ColumnIndex) Then
            Return String.Empty
        End If

        Return GetExcelColumnChar((ColumnIndex - 1) \ 26) & Chr(65 + (ColumnIndex - 1) Mod 26)
    End Function

    ''' <summary>
    ''' Advances the row first. Starting from 1, the title spans merged rows 2 and 3, the tagline
    ''' goes on row 4, and iCurrentRow returns as 6, leaving one blank row. ExportItemAnalysisGraph
    ''' takes that row as the first row of its graphs.
    ''' </summary>
    Private Sub PrintTitle(ByRef Title As String, ByRef iCurrentRow As Integer, ByRef oSheet As Syncfusion.XlsIO.IWorksheet, iWidth As Integer, Optional iIndent As Integer = 10)

        Try
            iCurrentRow += 1
            Dim RowStart As Integer = iCurrentRow
            oSheet(iCurrentRow, 1, iCurrentRow + 1, iWidth).Merge()
            oSheet(iCurrentRow, 1).Text = Title
            oSheet(RowStart, 1, iCurrentRow, iWidth).CellStyle.Color = TitleBackgroundColor
            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Color = Syncfusion.XlsIO.ExcelKnownColors.White
            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).CellStyle.Font.Size = 20

            ' Skips the second row of the merged title.
            iCurrentRow += 2
            oSheet(iCurrentRow, 1, iCurrentRow, iWidth).Merge()
            oSheet(iCurrentRow, 1).Text = ZalbevioTagline
            ' Indent, alignment and border cover the title and tagline rows as one block.
            oSheet(RowStart, 1, iCurrentRow, iWidth).IndentLevel = iIndent
            oSheet(RowStart, 1, iCurrentRow, iWidth).HorizontalAlignment = Syncfusion.XlsIO.ExcelHAlign.HAlignLeft
            oSheet(RowStart, 1, iCurrentRow, iWidth).VerticalAlignment = Syncfusion.XlsIO.ExcelVAlign.VAlignCenter
            oSheet(RowStart, 1, iCurrentRow, iWidth).BorderAround(Syncfusion.XlsIO.ExcelLineStyle.Medium)
            iCurrentRow += 2
        Catch ex As Exception
            ' The exception is rethrown unchanged, so the caller's handler reports it.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Adds a data bar to a single cell on a fixed 0 to 100 numeric scale, so bars in different
    ''' cells compare as percentages, and hides the cell value. The bar is returned so the caller
    ''' can change it further.
    ''' </summary>
    Private Function PrintDataBar(ByVal oSheet As Syncfusion.XlsIO.IWorksheet, ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer) As Syncfusion.XlsIO.IDataBar
        Try

            Dim oCondition As Syncfusion.XlsIO.IConditionalFormat = oSheet(iCurrentRow, iCurrentCol).ConditionalFormats.AddCondition()
            oCondition.FormatType = Syncfusion.XlsIO.ExcelCFType.DataBar
            Dim bar As Syncfusion.XlsIO.IDataBar = oCondition.DataBar
            bar.PercentMin = 0
            bar.PercentMax = 100
            bar.ShowValue = False
            bar.HasGradientFill = False
            bar.MinPoint.Type = Syncfusion.XlsIO.ConditionValueType.Number
            bar.MinPoint.Value = "0"
            bar.MaxPoint.Type = Syncfusion.XlsIO.ConditionValueType.Number
            bar.MaxPoint.Value = "100"
            bar.BarColor = TitleBackgroundColor
            Return bar

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Maps a question reference to the position that PrintDetailedItemAnalysis passes to INDEX
    ''' over the answer-key range. A reference missing from it throws there.
    ''' </summary>
    Private _QuestionColumns As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Fills a table from the query and returns the first column of the first row. An empty result
    ''' throws at Rows(0), and the exception is rethrown. A numeric -999 is returned as 0, and any
    ''' other value, including DBNull, is returned as it is.
    ''' </summary>
    Private Function GetObjectFromQuery(ByRef oConnection As System.Data.OleDb.OleDbConnection, ByRef sQuery As String) As Object
        Try
            Dim oValidateDataTable As New DataTable
            Dim oValidateDataAdapter As New System.Data.OleDb.OleDbDataAdapter(sQuery, oConnection)
            oValidateDataAdapter.Fill(oValidateDataTable)

            Dim oReturnObject As Object = oValidateDataTable.Rows(0).Item(0)
            If IsNumeric(oReturnObject) AndAlso Val(oReturnObject) = -999 Then
                Return 0
            Else
                Return oReturnObject
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function



    ''' <summary>
    ''' Protects the sheet with the key from ExcelProtectionKey. The flags still allow column and
    ''' row formatting and selection of locked and unlocked cells. Formulas in the used range are
    ''' hidden, so users see only the results.
    ''' </summary>
    Private Sub LockFormulas(ByRef oSheet As Syncfusion.XlsIO.IWorksheet)
        Dim ProtectFlags As Syncfusion.XlsIO.ExcelSheetProtection =
            Syncfusion.XlsIO.ExcelSheetProtection.FormattingColumns _
            Or Syncfusion.XlsIO.ExcelSheetProtection.FormattingRows _
            Or Syncfusion.XlsIO.ExcelSheetProtection.LockedCells _
            Or Syncfusion.XlsIO.ExcelSheetProtection.UnLockedCells

        oSheet.Protect(ExcelProtectionKey(), ProtectFlags)
        oSheet.UsedRange.FormulaHidden = True
    End Sub

    Private Function GCSerialNumberKey() As String
        Return "<SERIAL_NUMBER>"
    End Function

    Private Function GCAuthenticationCodeKey() As String
        Return "<AUTHENTICATION_CODE>"
    End Function

    ''' <summary>
    ''' Supplies the password that LockFormulas passes to Protect.
    ''' </summary>
    Private Function ExcelProtectionKey() As String
        Return "<EXCEL_PROTECTION_PASSWORD>"
    End Function


End Class
