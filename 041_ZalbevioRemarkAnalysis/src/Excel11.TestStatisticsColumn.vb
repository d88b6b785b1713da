' Writes one column of a per-subtest statistics report into a Syncfusion XlsIO worksheet as
' formulas that point at named ranges on the Data sheet, so the figures are computed by the
' spreadsheet rather than in code. PrintTestStatReportCol moves down a fixed row layout, starting
' at the given cell, writing one statistic per row and skipping rows left blank or filled
' elsewhere. The two confidence-interval rows embed critical values from LookupZValue, chosen from
' the shared _NumRespondents count. The SEM row reads the Cronbach alpha cell written just above
' it, so the row order is part of the contract. Any exception is passed to HandleError, and the
' method then returns False.
Option Explicit On

Imports Syncfusion.XlsIO
Imports System.Xml.XPath

Partial Public Class Excel11

    ' Useful globals

    Private Function PrintTestStatReportCol(ByRef oSheet As IWorksheet, ByRef oConnection As System.Data.OleDb.OleDbConnection, ByVal iCurrentRow As Integer, ByVal iCurrentCol As Integer, ByVal sSubtestNamedRange As String, ByVal sSubtestName As String) As Boolean
        Try
            ' The subtest name heads the column in bold and centred; the double increment below
            ' leaves the next row empty, so the statistics start two rows under the title.
            oSheet(iCurrentRow, iCurrentCol).Text = sSubtestName
            oSheet(iCurrentRow, iCurrentCol).CellStyle.Font.Bold = True
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignCenter

            iCurrentRow += 1
            iCurrentRow += 1

            ' The number of answered graded items for this subtest column
            oSheet(iCurrentRow, iCurrentCol).Formula = "Data!" + My.Resources.NumGradedItemsExcelName + sSubtestNamedRange
            iCurrentRow += 1

            '---- TOTAL POSSIBLE POINTS

            oSheet(iCurrentRow, iCurrentCol).Formula = "Data!" + My.Resources.TotalPossiblePointsExcelName + sSubtestNamedRange
            iCurrentRow += 1

            '---- MAX TOTAL

            ' The max total for each subtest column
            oSheet(iCurrentRow, iCurrentCol).Formula = "MAX(Data!" + sSubtestNamedRange & ")"
            iCurrentRow += 1

            '---- MIN TOTAL

            ' The min total for each subtest column
            oSheet(iCurrentRow, iCurrentCol).Formula = "MIN(Data!" + sSubtestNamedRange & ")"
            iCurrentRow += 1

            '---- MEAN

            ' Add 1 to skip over the new "graded respondents" row
            iCurrentRow += 1

            ' The mean value for each subtest column
            Dim iMeanRow As Integer = iCurrentRow
            oSheet(iCurrentRow, iCurrentCol).Formula = "AVERAGE(Data!" + sSubtestNamedRange & ")"
            iCurrentRow += 1

            ' Mean %
            oSheet(iCurrentRow, iCurrentCol).Formula = "AVERAGE(Data!" + sSubtestNamedRange & _
                ")/Data!" & _
                My.Resources.TotalPossiblePointsExcelName + sSubtestNamedRange + _
                "*100"
            iCurrentRow += 1

            ' Benchmark
            oSheet(iCurrentRow, iCurrentCol).Formula = "Data!" + My.Resources.BenchmarkExcelName + sSubtestNamedRange
            ' If the benchmark cell reads as the numeric value -999 or -998, its formula is
            ' overwritten with the DataInvalidChar text, right-aligned so it lines up like a
            ' number.
            Select Case oSheet(iCurrentRow, iCurrentCol).Number
                Case -999, -998
                    oSheet(iCurrentRow, iCurrentCol).Text = My.Resources.DataInvalidChar
                    oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            End Select

            iCurrentRow += 1

            '---- RANGE

            ' =(MAX(C23:R23)-MIN(C23:R23))
            oSheet(iCurrentRow, iCurrentCol).Formula = "MAX(Data!" + sSubtestNamedRange & ")-MIN(Data!" + sSubtestNamedRange & ")"
            iCurrentRow += 1

            '---- STANDARD DEVIATION

            oSheet(iCurrentRow, iCurrentCol).Formula = "STDEV.P(Data!" + sSubtestNamedRange + ")"
            iCurrentRow += 1

            '---- VARIANCE

            oSheet(iCurrentRow, iCurrentCol).Formula = "VAR.P(Data!" + sSubtestNamedRange + ")"
            iCurrentRow += 1

            '---- PERCENTILES

            ' Skip over blank row
            iCurrentRow += 1

            ' Quartile 1
            ' =PERCENTILE(C20:R20,0.25)
            oSheet(iCurrentRow, iCurrentCol).Formula = "PERCENTILE(Data!" + sSubtestNamedRange & ",0.25)"
            iCurrentRow += 1

            ' Quartile 2 (median)
            ' =PERCENTILE(C20:R20,0.5)
            oSheet(iCurrentRow, iCurrentCol).Formula = "PERCENTILE(Data!" + sSubtestNamedRange & ",0.5)"
            iCurrentRow += 1

            ' Quartile 3
            ' =PERCENTILE(C20:R20,0.75
            oSheet(iCurrentRow, iCurrentCol).Formula = "PERCENTILE(Data!" + sSubtestNamedRange & ",0.75)"
            iCurrentRow += 1

            ' Inner quartile range
            ' =PERCENTILE(C20:R20,0.75)-PERCENTILE(C20:R20,0.25)
            oSheet(iCurrentRow, iCurrentCol).Formula = "PERCENTILE(Data!" + sSubtestNamedRange & ",0.75)-PERCENTILE(Data!" + sSubtestNamedRange & ",0.25)"
            iCurrentRow += 1

            '---- CONFIDENCE INTERVAL (95 and 99 PERCENT)

            ' Skip over blank row
            iCurrentRow += 1

            Dim sZValue As String

            ' 95 percent
            sZValue = LookupZValue(95, _NumRespondents).ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Builds text "low - high" from mean minus and plus z*STDEV.P/SQRT(COUNT), each
            ' rounded to 2 places. Example: mean 70, STDEV.P 10, COUNT 25 and 25 respondents give
            ' df 24, z 2.064, margin 2.064*10/5 = 4.128, so the cell shows "65.87 - 74.13". The
            ' degrees of freedom come from _NumRespondents, not from the COUNT inside the formula.
            oSheet(iCurrentRow, iCurrentCol).Formula = "ROUND(AVERAGE(Data!" + sSubtestNamedRange & ")-(" & sZValue & ")*(STDEV.P(Data!" + sSubtestNamedRange & ")/SQRT(COUNT(Data!" + sSubtestNamedRange & "))),2) & "" - "" & ROUND(AVERAGE(Data!" + sSubtestNamedRange & ")+(" & sZValue & ")*(STDEV.P(Data!" + sSubtestNamedRange & ")/SQRT(COUNT(Data!" + sSubtestNamedRange & "))),2)"
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight

            iCurrentRow += 1

            ' 99 percent
            sZValue = LookupZValue(99, _NumRespondents).ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' Same shape as the 95 percent row; only the z value differs, e.g. 2.797 instead of
            ' 2.064 at df 24.
            oSheet(iCurrentRow, iCurrentCol).Formula = "ROUND(AVERAGE(Data!" + sSubtestNamedRange & ")-(" & sZValue & ")*(STDEV.P(Data!" + sSubtestNamedRange & ")/SQRT(COUNT(Data!" + sSubtestNamedRange & "))),2) & "" - "" & ROUND(AVERAGE(Data!" + sSubtestNamedRange & ")+(" & sZValue & ")*(STDEV.P(Data!" + sSubtestNamedRange & ")/SQRT(COUNT(Data!" + sSubtestNamedRange & "))),2)"
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight

            iCurrentRow += 1

            ' Blank line
            iCurrentRow += 1

            '---- KR20 AND KR21

            oSheet(iCurrentRow, iCurrentCol).FormulaArray = BuildKR20Formula(sSubtestNamedRange)
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iCurrentRow += 1

            oSheet(iCurrentRow, iCurrentCol).FormulaArray = BuildKR21Formula(sSubtestNamedRange)
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iCurrentRow += 1

            ' The alpha row must stay directly above the SEM row, because the SEM formula
            ' addresses it as iCurrentRow - 1 after the increment below.
            oSheet(iCurrentRow, iCurrentCol).FormulaArray = BuildCronbachAlpha(sSubtestNamedRange)
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight
            iCurrentRow += 1

            ' Compute the SEM: =STDEVP(ALLGRADEDOBJANDSUBJ_CI)*SQRT(1-<cronbach's alpha cell>)
            ' Give the user the raw score STD for his average student on the test => raw STD without including ungraded questions
            ' so calculate the This SEM on the data which is all of the questions graded so far
            ' STDDevP(Objective1+objective2+...sJobTask+sJobTask+...)
            Dim sterm As String = "STDEVP(Data!" + My.Resources.ObjectiveExcelName + sSubtestNamedRange & "+Data!" & My.Resources.SubjectiveExcelName + sSubtestNamedRange & ")" & "*SQRT(1-" + GetExcelColumnChar(iCurrentCol) & (iCurrentRow - 1) & ")"
            ' Handle the divide by zero which occurs at the very beginning of the test
            oSheet(iCurrentRow, iCurrentCol).FormulaArray = "IF(ISERROR(" & sterm & ")," & """-""" & "," & sterm & ")"
            oSheet(iCurrentRow, iCurrentCol).HorizontalAlignment = ExcelHAlign.HAlignRight

            Return True

        Catch ex As Exception
            ' The error report gets the line number from the current stack frame, the message, the
            ' assembly-qualified method name and code 9000; callers see only the False result.
            HandleError(oError, New System.Diagnostics.StackTrace(New System.Diagnostics.StackFrame(True)).GetFrame(0).GetFileLineNumber(), ex.Message, Reflection.Assembly.GetExecutingAssembly.GetName.Name + "." + System.Reflection.MethodBase.GetCurrentMethod().Name, 9000)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns a two-tailed t critical value for 95 or 99 percent confidence, keyed by degrees of
    ''' freedom, with fixed values for wider df bands and the large-sample value above 120.
    ''' </summary>
    Private Function LookupZValue(ByVal iConfidenceInterval As Integer, ByVal iPopulation As Integer) As Double
        ' Return the Z value to use given the passed in condifence interval and Population (the latter being the # of respondents to the job)

        ' Uses the T (or is it Z) distribution table from: http://www.statsoft.com/textbook/sttable.html

        Dim iDF As Long
        Dim dZ As Double

        ' The Degrees of Freedom = N-1
        iDF = iPopulation - 1

        ' Any confidence level other than 99 or 95 also leaves dZ at its default 0, which
        ' collapses both interval ends to the mean.
        If iConfidenceInterval = 99 Then

            Select Case iDF

                ' Case clauses are tested top-down, so the thresholds must stay in descending
                ' order: df 50 fails "> 120" and "> 60" and stops at "> 40", giving 2.66.
                Case Is > 120
                    dZ = 2.576

                Case Is > 60
                    dZ = 2.617

                Case Is > 40
                    dZ = 2.66

                Case Is > 30
                    dZ = 2.704

                ' From 1 to 30 each df has its own value, rising steeply toward df 1 because the t
                ' distribution has heavy tails for tiny samples.
                Case 1 To 30
                    Select Case iDF

                        Case 1
                            dZ = 63.657

                        Case 2
                            dZ = 9.925

                        Case 3
                            dZ = 5.841

                        Case 4
                            dZ = 4.604

                        Case 5
                            dZ = 4.032

                        Case 6
                            dZ = 3.707

                        Case 7
                            dZ = 3.499

                        Case 8
                            dZ = 3.355

                        Case 9
                            dZ = 3.25

                        Case 10
                            dZ = 3.169

                        Case 11
                            dZ = 3.106

                        Case 12
                            dZ = 3.055

                        Case 13
                            dZ = 3.012

                        Case 14
                            dZ = 2.977

                        Case 15
                            dZ = 2.947

                        Case 16
                            dZ = 2.921

                        Case 17
                            dZ = 2.898

                        Case 18
                            dZ = 2.878

                        Case 19
                            dZ = 2.861

                        Case 20
                            dZ = 2.845

                        Case 21
                            dZ = 2.831

                        Case 22
                            dZ = 2.819

                        Case 23
                            dZ = 2.807

                        Case 24
                            dZ = 2.797

                        Case 25
                            dZ = 2.787

                        Case 26
                            dZ = 2.779

                        Case 27
                            dZ = 2.771

                        Case 28
                            dZ = 2.763

                        Case 29
                            dZ = 2.756

                        Case 30
                            dZ = 2.75

                    End Select

            End Select

        ElseIf iConfidenceInterval = 95 Then

            Select Case iDF

                ' The 95 percent bands mirror the 99 percent ones: df 35 gives 2.021 and df 200
                ' gives 1.96.
                Case Is > 120
                    dZ = 1.96

                Case Is > 60
                    dZ = 1.98

                Case Is > 40
                    dZ = 2

                Case Is > 30
                    dZ = 2.021

                Case 1 To 30
                    Select Case iDF

                        Case 1
                            dZ = 12.706

                        Case 2
                            dZ = 4.303

                        Case 3
                            dZ = 3.182

                        Case 4
                            dZ = 2.776

                        Case 5
                            dZ = 2.571

                        Case 6
                            dZ = 2.447

                        Case 7
                            dZ = 2.365

                        Case 8
                            dZ = 2.306

                        Case 9
                            dZ = 2.262

                        Case 10
                            dZ = 2.228

                        Case 11
                            dZ = 2.201

                        Case 12
                            dZ = 2.179

                        Case 13
                            dZ = 2.16

                        Case 14
                            dZ = 2.145

                        Case 15
                            dZ = 2.131

                        Case 16
                            dZ = 2.12

                        Case 17
                            dZ = 2.11

                        Case 18
                            dZ = 2.101

                        Case 19
                            dZ = 2.093

                        Case 20
                            dZ = 2.086

                        Case 21
                            dZ = 2.08

                        Case 22
                            dZ = 2.074

                        Case 23
                            dZ = 2.069

                        Case 24
                            dZ = 2.064

                        Case 25
                            dZ = 2.06

                        Case 26
                            dZ = 2.056

                        Case 27
                            dZ = 2.052

                        Case 28
                            dZ = 2.048

                        Case 29
                            dZ = 2.045

                        Case 30
                            dZ = 2.042

                    End Select

            End Select

        End If

        ' Only one path leaves dZ unset: any df below 1, or a level other than 95 or 99, returns
        ' 0.
        LookupZValue = dZ

    End Function

End Class
