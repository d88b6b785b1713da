' Builds the test statistics worksheet for the current data set by querying an OLE DB connection
' and writing the results into a Syncfusion XlsIO sheet. ExportTestStatistics writes a title
' banner, then a table whose column 1 holds row labels. Column 2 holds subtest 1, columns 3 to 5
' hold its extra credit, objective and subjective breakdown, and each further subtest gets its own
' column from 6 on. Rows are laid out top to bottom with a running row counter, and the subtest
' columns are printed afterwards from the remembered heading row. Shading, borders, number format
' and column widths are applied last, once the table's full extent is known.
Imports Syncfusion.XlsIO
Imports System.Data.OleDb

Partial Public Class Excel102


#Region "Function that will Export Test Statistics"

    ''' <summary>
    ''' Fills oSheet with the test statistics report and returns True, or returns False after
    ''' reporting any exception through basError.HandleError. Callers must check the result, because
    ''' no exception escapes this function.
    ''' </summary>
    Private Function ExportTestStatistics(ByRef oSheet As IWorksheet, ByRef oConnection As OleDbConnection) As Boolean

        ' The test check below sits inside the Try, so a report requested for a non-test also ends
        ' as a reported error and a False return.
        Try

            ' Make sure that this report is indeed a test, otherwise throw an exception and quit
            If Me.IsTest = False Then
                ' The resource message carries a "#" placeholder, which is replaced with the
                ' report title so the message names this report.
                Throw New Exception(My.Resources.Resources.ExcCannotGenTestReport.Replace("#", My.Resources.Resources.ReportTitleTestStats))
            End If


            '------------------------------------------------------------------------------------------------------------------------------------
            Dim RowIndex As Integer = 1 'we will use this to insert rows into the worksheet.  Because we add rows dynamically, we don't know exactly where we are inserting
            ' Set once the title is printed and never moved after that, unlike RowIndex.
            Dim HeaderRowIndex As Integer
            ' Last table column, used as the right edge for every merge, border, shade and format
            ' range.
            Dim ColumnMaxIndex As Integer = 1 'used to figure out how many columns to span for the title
            ' Column 1 holds the row labels and the merged section headings.
            Dim ScoreDataColIndex As Integer = 1
            ' Column 2 holds subtest 1, filled by PrintTestStatReportCol.
            Dim ScoreColIndex As Integer = 2
            ' Columns 3 to 5 are where FillRowWithRow places the three values of each query row,
            ' in query order, starting at this column.
            Dim ExtraCreditColIndex As Integer = 3
            Dim ObjectiveColIndex As Integer = 4
            Dim SubjectiveColIndex As Integer = 5
            ' Subtest 2 lands in this column, and each later subtest one column further right.
            Dim SubtestColIndex As Integer = 6  'this lets us print all of the subtests

            Dim sStandardDevQuery As String


            ' Subtest 1 uses column 2, so subtests 2 to N need N - 1 columns starting at 6.
            ' Example: 3 subtests give 6 + 3 - 2 = 7, and with a single subtest the table ends at
            ' column 5.
            ColumnMaxIndex = SubtestColIndex + _NumSubtests - 2


            ' The title spans up to ColumnMaxIndex, so that value has to be computed before this
            ' call.
            PrintTitle(My.Resources.Resources.ReportTitleTestStats, RowIndex, oSheet, ColumnMaxIndex) 'insert a banner on top

            'rename the sheet to Report Title
            oSheet.Name = My.Resources.Resources.ReportTitleTestStats


            ' HeaderRowIndex is the first table row, where the headings go.
            ' It stays fixed while RowIndex advances, and later gives the top row for the subtest
            ' columns, the shading and the outer border.
            HeaderRowIndex = RowIndex
            'print column headings
            '------------------------------------------------------------------------------
            PrintTestStatReportCol(oSheet, oConnection, HeaderRowIndex, ScoreColIndex, 1)

            'print subheaders
            oSheet.Range(RowIndex, ExtraCreditColIndex).Text = My.Resources.Resources.ExtraCredit
            ' These subheaders share the heading row with the subtest 1 heading printed just
            ' above, in column 2.
            oSheet.Range(RowIndex, ObjectiveColIndex).Text = My.Resources.Resources.Objective
            oSheet.Range(RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.Subjective
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).CellStyle.Font.Bold = True



            '------------------------------------------------------------------------------



            'start the left column
            RowIndex += 1

            '------------------------------------------------------------------------------
            'print a column heading
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Score & My.Resources.Resources.Data
            ' Each section heading is bold, merged across the full table width and boxed, and the
            ' same four steps repeat for every section below.
            oSheet.Range(RowIndex, ScoreDataColIndex).CellStyle.Font.Bold = True
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).Merge()
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)

            RowIndex += 1

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.NumGradedItems
            ' The appended condition restricts the query to subtest 1, whose breakdown fills
            ' columns 3 to 5. It relies on the built query ending in a WHERE clause that " and"
            ' can extend.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("Number Graded Items", "") & " and subtest = 1"))


            '------------------------------------------------------------------------------
            RowIndex += 1

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.TotalPossiblePoints
            ' Same pattern as the row above: only the field name passed to the query builder
            ' changes.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("Possible", "Points") & " and subtest = 1"))


            '------------------------------------------------------------------------------
            RowIndex += 1

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.MaxScore
            ' Highest score per part, for subtest 1.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("HighScore", "") & " and subtest = 1"))

            '------------------------------------------------------------------------------
            RowIndex += 1

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.MinScore
            ' Lowest score per part, for subtest 1.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("LowScore", "") & " and subtest = 1"))

            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            RowIndex += 1

            'print a column heading
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Stats
            ' Starts the statistics section, using the same heading layout as Score Data.
            oSheet.Range(RowIndex, ScoreDataColIndex).CellStyle.Font.Bold = True
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).Merge()
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)


            RowIndex += 1

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.MeanScore
            ' Mean per part for subtest 1, written to columns 3 to 5.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("Mean", "") & " and subtest = 1"))

            RowIndex += 1

            'meanpercentscore need to be ranged 0 to 100

            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.MeanPercentScore


            ' When the test has no extra credit this cell is left empty instead of querying a
            ' ratio. The same applies to the subjective part below.
            If Me._ContainsExtraCredit Then
                ' The mean is divided by the possible points and scaled to a percentage. For
                ' example, a mean of 42 out of 60 possible gives 70. Embedded double quotes in the
                ' data set name are doubled so the value stays inside the quoted literal, so ab"c
                ' is sent as "ab""c".
                oSheet.Range(RowIndex, ExtraCreditColIndex).Number = CDbl(getSanitaryData(oConnection, "SELECT [Mean Extra Credit]/[Possible Extra Credit Points]*100 FROM teststats where [data set] = """ & Replace(Me.DataSet, """", """""") & """ and subtest = 1"))
            End If

            ' The objective part is always queried, with no flag check.
            oSheet.Range(RowIndex, ObjectiveColIndex).Number = CDbl(getSanitaryData(oConnection, "SELECT [Mean Objective]/[Possible Objective Points]*100 FROM teststats where [data set] = """ & Replace(Me.DataSet, """", """""") & """ and subtest = 1"))

            ' Same percentage calculation as above, for the subjective part.
            If Me._ContainsSubjective = True Then
                oSheet.Range(RowIndex, SubjectiveColIndex).Number = CDbl(getSanitaryData(oConnection, "SELECT [Mean Subjective]/[Possible Subjective Points]*100 FROM teststats where [data set] = """ & Replace(Me.DataSet, """", """""") & """ and subtest = 1"))
            End If

            ' The benchmark row must directly follow the mean percent row, because its formula
            ' points one row up.
            RowIndex += 1


            ' Benchmark only references existing data. Column 2 copies the subtest 1 mean percent
            ' from the row above, and the breakdown columns get the invalid-data marker.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Benchmark
            oSheet.Range(RowIndex, ScoreColIndex).Formula = GetExcelColumnChar(ScoreColIndex) & CStr(RowIndex - 1)
            ' Gives the copied value the same decimal format the whole table receives at the end.
            oSheet.Range(RowIndex, ScoreColIndex).NumberFormat = My.Resources.Resources.NumberFormatDecimal
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            ' Right alignment keeps the text markers lined up with the numbers in the same
            ' columns.
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            '------------------------------------------------------------------------------
            RowIndex += 1
            ' Score range per part, for subtest 1.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.RangeOfScores
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("Range", "") & " and subtest = 1"))


            '------------------------------------------------------------------------------
            RowIndex += 1
            ' Standard deviation uses a hand-built query because the three columns depend on which
            ' parts exist.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.StandardDev
            'need to build free-style query for Standard Dev

            sStandardDevQuery = "SELECT " & If(Me._ContainsExtraCredit = True, "[Standard Deviation Extra Credit],", "0,") & "[Standard DeviationObjective]"
            ' A literal 0 stands in for a missing part, so the query always returns three values
            ' and FillRowWithRow keeps objective in column 4. Example: with no extra credit but
            ' with subjective, the query selects 0, objective and subjective.
            sStandardDevQuery &= If(Me._ContainsSubjective = True, ",[Standard DeviationSubjective]", ",0")
            sStandardDevQuery &= " FROM TestStats where [data set] = """ & Replace(DataSet, """", """""") & """ and subtest = 1"

            ' The query string is assembled above, so only the fill step happens here.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, sStandardDevQuery))


            '------------------------------------------------------------------------------
            RowIndex += 1
            ' Variance per part, for subtest 1.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Variance
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("variance", "") & " and subtest = 1"))

            ' Right-aligns columns 3 to 5 for this row, as on the placeholder rows.
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            RowIndex += 1

            'print a column heading
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Percentiles
            ' Starts the percentiles section, using the same heading layout.
            oSheet.Range(RowIndex, ScoreDataColIndex).CellStyle.Font.Bold = True
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).Merge()
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)

            '------------------------------------------------------------------------------

            RowIndex += 1
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Percentile25
            ' The 25th percentile has no query, so columns 3 to 5 only get the invalid-data
            ' marker.
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            '------------------------------------------------------------------------------
            RowIndex += 1
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Median
            ' Only the median is queried in this section. The other percentile rows get the
            ' marker.
            FillRowWithRow(RowIndex, ExtraCreditColIndex, oSheet, getRowFromQuery(oConnection, BuildThreePartOptionalQuery("median", "") & " and subtest = 1"))

            '------------------------------------------------------------------------------
            RowIndex += 1
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.Percentile75
            ' The 75th percentile is marked invalid in columns 3 to 5, like the 25th.
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            '------------------------------------------------------------------------------
            RowIndex += 1
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.IQR
            ' The interquartile range is marked invalid as well.
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight


            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            RowIndex += 1

            'print a column heading
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.ConfidenceIntervals
            ' Starts the confidence intervals section, using the same heading layout.
            oSheet.Range(RowIndex, ScoreDataColIndex).CellStyle.Font.Bold = True
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).Merge()
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)

            'We just replace the values for this entire column with the invalid char
            RowIndex += 1
            ' All four interval rows fill columns 3 to 5 with the invalid-data marker only.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.per1
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight


            RowIndex += 1
            ' Same marker-only row as above.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.per5
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            RowIndex += 1
            ' Same marker-only row as above.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.per95
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            RowIndex += 1
            ' Same marker-only row as above.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.per99
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            RowIndex += 1

            'print a column heading
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.TestReliability
            ' Starts the last section. Its rows also receive only the invalid-data marker in
            ' columns 3 to 5.
            oSheet.Range(RowIndex, ScoreDataColIndex).CellStyle.Font.Bold = True
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).Merge()
            oSheet.Range(RowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)

            'We just replace the values for this entire column with the invalid char
            RowIndex += 1
            ' Marker-only row.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.KRF20
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight


            RowIndex += 1
            ' Marker-only row.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.KRF21
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            RowIndex += 1
            ' Marker-only row.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.CCA
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight

            RowIndex += 1
            ' Last row of the table. RowIndex now marks the bottom edge used by the shading,
            ' border and format below.
            oSheet.Range(RowIndex, ScoreDataColIndex).Text = My.Resources.Resources.SEOM
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).Text = My.Resources.Resources.DataInvalidChar
            oSheet.Range(RowIndex, ExtraCreditColIndex, RowIndex, SubjectiveColIndex).HorizontalAlignment = ExcelHAlign.HAlignRight


            '------------------------------------------------------------------------------
            '------------------------------------------------------------------------------
            For index As Integer = 2 To (_NumSubtests)
                ' Subtest index maps to column 6 + index - 2, so subtest 2 goes to column 6 and
                ' subtest 3 to column 7. With fewer than two subtests the loop does not run. Each
                ' column is printed from HeaderRowIndex, the same starting row used for subtest 1.
                PrintTestStatReportCol(oSheet, oConnection, HeaderRowIndex, SubtestColIndex + index - 2, index)
            Next index

            'shade the other columns the same color as the answer list
            For index As Integer = 1 To ColumnMaxIndex
                ' Only even columns are shaded, from the heading row to the last row. Example:
                ' with ColumnMaxIndex 7, columns 2, 4 and 6 are shaded.
                If index Mod 2 = 0 Then
                    ' The shading runs from the heading row down to the final RowIndex, so it
                    ' covers every section.
                    oSheet.Range(HeaderRowIndex, index, RowIndex, index).CellStyle.Color = AnswerListColor
                End If
            Next index


            ' Draws the outer border around the whole table, after all rows and subtest columns
            ' exist.
            oSheet.Range(HeaderRowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).BorderAround(ExcelLineStyle.Medium)

            ' Applied after every value is written, so the subtest columns also get the decimal
            ' format.
            oSheet.Range(HeaderRowIndex, ScoreDataColIndex, RowIndex, ColumnMaxIndex).NumberFormat = My.Resources.Resources.NumberFormatDecimal

            ' Autofit runs last so the widths reflect the final text and formats.
            oSheet.UsedRange.AutofitColumns()


            ' Reaching this line means every step above completed without an exception.
            Return True

        Catch ex As Exception
            ' Reports the message together with the line number from the current stack frame, the
            ' assembly-qualified method name and code 9000, instead of rethrowing.
            basError.HandleError(oError, New StackTrace(New StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)

            ' A partly written sheet may remain when the function returns False here.
            Return False
        End Try

    End Function

#End Region

End Class
