' Part of the Syncfusion XlsIO stand-in: conditional formats (data bars, formula and cell-value
' rules) on a range. The callers set a rule's parts after adding it, so the rules are kept as set
' and written as EPPlus conditional formatting when the workbook is saved. The library is not
' served; see ExcelEngine.vb.
Imports System.Drawing
Imports OfficeOpenXml
Imports OfficeOpenXml.ConditionalFormatting
Imports OfficeOpenXml.ConditionalFormatting.Contracts

Namespace Syncfusion.XlsIO

    Public Enum ExcelCFType
        CellValue = 0
        Formula = 1
        DataBar = 2
    End Enum

    Public Enum ExcelComparisonOperator
        None = 0
        Equal = 3
    End Enum

    Public Enum ExcelPattern
        None = 0
        Solid = 1
        DarkDownwardDiagonal = 8
    End Enum

    Public Enum ConditionValueType
        None = 0
        Number = 1
        Percent = 4
    End Enum

    Partial Public Class IRange
        ''' <summary>The rules on this range; they stay with the sheet once added.</summary>
        Public ReadOnly Property ConditionalFormats As IConditionalFormats
            Get
                Return New IConditionalFormats(Me)
            End Get
        End Property
    End Class

    Public Class IConditionalFormats
        Private ReadOnly Range As IRange

        Friend Sub New(range As IRange)
            Me.Range = range
        End Sub

        Private ReadOnly Property Rules As List(Of IConditionalFormat)
            Get
                Return ConditionalFormatWriter.Rules(Range.Owner).Where(Function(r) r.Range.Row = Range.Row AndAlso r.Range.Column = Range.Column AndAlso
                    r.Range.LastRow = Range.LastRow AndAlso r.Range.LastColumn = Range.LastColumn).ToList()
            End Get
        End Property

        Public Function AddCondition() As IConditionalFormat
            Dim rule As New IConditionalFormat(Range)
            ConditionalFormatWriter.Rules(Range.Owner).Add(rule)
            Return rule
        End Function

        Default Public ReadOnly Property Item(index As Integer) As IConditionalFormat
            Get
                Return Rules(index)
            End Get
        End Property
    End Class

    Public Class IConditionalFormat
        Friend ReadOnly Range As IRange

        Friend Sub New(range As IRange)
            Me.Range = range
        End Sub

        Public Property FormatType As ExcelCFType
        Public Property FirstFormula As String
        Public Property [Operator] As ExcelComparisonOperator
        Public Property StopIfTrue As Boolean
        Public Property IsBold As Boolean
        Public Property FillPattern As ExcelPattern = ExcelPattern.Solid
        ''' <summary>The fill colour; Color is the pattern's colour where FillPattern is not solid.</summary>
        Public Property BackColor As ExcelKnownColors?
        Public Property Color As ExcelKnownColors?
        Public Property FontColor As ExcelKnownColors?
        Public ReadOnly Property DataBar As New IDataBar()
    End Class

    Public Class IDataBar
        Public ReadOnly Property MinPoint As New IConditionValue()
        Public ReadOnly Property MaxPoint As New IConditionValue()
        Public Property BarColor As Color = Color.Blue
        Public Property ShowValue As Boolean = True
        ''' <summary>
        ''' Write reads neither this, PercentMax nor HasGradientFill, so the saved bar keeps
        ''' EPPlus's own length and fill. Syncfusion writes all three into the data bar it saves.
        ''' </summary>
        Public Property PercentMin As Integer
        Public Property PercentMax As Integer = 100
        Public Property HasGradientFill As Boolean = True
    End Class

    Public Class IConditionValue
        Public Property Type As ConditionValueType
        Public Property Value As String = "0"
    End Class

    Friend Module ConditionalFormatWriter
        Private ReadOnly Pending As New Runtime.CompilerServices.ConditionalWeakTable(Of IWorksheet, List(Of IConditionalFormat))

        Function Rules(sheet As IWorksheet) As List(Of IConditionalFormat)
            Return Pending.GetValue(sheet, Function(s) New List(Of IConditionalFormat))
        End Function

        Sub Write(sheet As IWorksheet)
            Dim book = sheet.Book
            For Each rule In Rules(sheet)
                Dim r = rule.Range
                Dim address As New ExcelAddress(r.Row, r.Column, r.LastRow, r.LastColumn)
                Dim formatted As IExcelConditionalFormattingRule
                Select Case rule.FormatType
                    Case ExcelCFType.DataBar
                        Dim bar = sheet.Sheet.ConditionalFormatting.AddDatabar(address, rule.DataBar.BarColor)
                        SetPoint(bar.LowValue, rule.DataBar.MinPoint)
                        SetPoint(bar.HighValue, rule.DataBar.MaxPoint)
                        bar.ShowValue = rule.DataBar.ShowValue
                        Continue For
                    Case ExcelCFType.Formula
                        Dim expression = sheet.Sheet.ConditionalFormatting.AddExpression(address)
                        expression.Formula = rule.FirstFormula
                        formatted = expression
                    ' Any rule that is neither a data bar nor a formula is written as an equal-to
                    ' rule against FirstFormula, whatever its Operator. Syncfusion builds the
                    ' comparison that Operator names.
                    Case Else
                        Dim equal = sheet.Sheet.ConditionalFormatting.AddEqual(address)
                        equal.Formula = rule.FirstFormula
                        formatted = equal
                End Select
                formatted.StopIfTrue = rule.StopIfTrue
                Dim style = formatted.Style
                If rule.IsBold Then style.Font.Bold = True
                If rule.FontColor.HasValue Then style.Font.Color.Color = book.PaletteColor(rule.FontColor.Value)
                If rule.BackColor.HasValue Then style.Fill.BackgroundColor.Color = book.PaletteColor(rule.BackColor.Value)
                If rule.Color.HasValue Then
                    If rule.FillPattern = ExcelPattern.DarkDownwardDiagonal Then
                        style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.DarkDown
                        style.Fill.PatternColor.Color = book.PaletteColor(rule.Color.Value)
                    Else
                        style.Fill.BackgroundColor.Color = book.PaletteColor(rule.Color.Value)
                    End If
                End If
            Next
            ' Once written, the sheet's rules are dropped, so ConditionalFormats lists none of
            ' them afterwards and a later Write does not add them again. Syncfusion keeps a
            ' range's conditional formats in the workbook after a save.
            Rules(sheet).Clear()
        End Sub

        Private Sub SetPoint(target As ExcelConditionalFormattingIconDataBarValue, point As IConditionValue)
            If point.Type = ConditionValueType.Number Then
                target.Type = eExcelConditionalFormattingValueObjectType.Num
                target.Value = Double.Parse(point.Value, Globalization.CultureInfo.InvariantCulture)
            ElseIf point.Type = ConditionValueType.Percent Then
                target.Type = eExcelConditionalFormattingValueObjectType.Percent
                target.Value = Double.Parse(point.Value, Globalization.CultureInfo.InvariantCulture)
            End If
        End Sub
    End Module

End Namespace
