' Part of the Syncfusion XlsIO stand-in: column charts placed over a block of cells. The callers
' set a chart's parts in any order, so the chart is kept as set and written as an EPPlus chart
' when the workbook is saved. The library is not served; see ExcelEngine.vb.
Imports OfficeOpenXml
Imports OfficeOpenXml.Drawing.Chart

Namespace Syncfusion.XlsIO

    Public Enum ExcelChartType
        Column_Clustered = 0
        Column_Stacked = 1
    End Enum

    Partial Public Class ITabSheet
        Public ReadOnly Property Charts As ICharts

        ''' <summary>Writes the charts and conditional formats set so far into the sheet.</summary>
        Friend Sub Flush()
            For Each chart In Charts.Items
                chart.Write(Sheet)
            Next
            Charts.Items.Clear()
            If TypeOf Me Is IWorksheet Then ConditionalFormatWriter.Write(DirectCast(Me, IWorksheet))
        End Sub
    End Class

    Public Class ICharts
        Private ReadOnly Owner As ITabSheet
        Friend ReadOnly Items As New List(Of IChartShape)

        Friend Sub New(owner As ITabSheet)
            Me.Owner = owner
        End Sub

        Public Function Add() As IChartShape
            Dim chart As New IChartShape()
            Items.Add(chart)
            Return chart
        End Function
    End Class

    Public Class IChartShape
        Public Property ChartType As ExcelChartType = ExcelChartType.Column_Clustered
        Public Property HasLegend As Boolean = True
        Public ReadOnly Property Series As New IChartSeries()
        Public ReadOnly Property PrimaryValueAxis As New IChartAxis()
        Public ReadOnly Property PrimaryCategoryAxis As New IChartAxis()
        ''' <summary>The cells the chart covers, 1-based, its bottom row and right column included.</summary>
        Public Property TopRow As Integer = 1
        Public Property BottomRow As Integer = 10
        Public Property LeftColumn As Integer = 1
        Public Property RightColumn As Integer = 5
        Private _DataRange As IRange

        ''' <summary>The cells the first series plots, until its values are set; also its category labels.</summary>
        Public Property DataRange As IRange
            Get
                Return _DataRange
            End Get
            Set(value As IRange)
                _DataRange = value
                If Series.Count = 0 Then Series.Add()
                If Series(0).Values Is Nothing Then Series(0).Values = value
            End Set
        End Property

        Friend Sub Write(sheet As ExcelWorksheet)
            Dim chart = DirectCast(sheet.Drawings.AddChart("Chart" & (sheet.Drawings.Count + 1),
                If(ChartType = ExcelChartType.Column_Stacked, eChartType.ColumnStacked, eChartType.ColumnClustered)), ExcelBarChart)
            For Each serie In Series.Items.Where(Function(s) s.Values IsNot Nothing)
                ' Without labels the points are numbered by their values' cells.
                Dim labels = If(serie.CategoryLabels, If(PrimaryCategoryAxis.CategoryLabels, If(DataRange, serie.Values)))
                chart.Series.Add(Address(serie.Values), Address(labels))
                If serie.SerieFormat.CommonSerieOptions.IsVaryColor Then chart.VaryColors = True
            Next
            If Not HasLegend Then chart.Legend.Remove()
            chart.YAxis.MinValue = PrimaryValueAxis.MinimumValue
            chart.YAxis.MaxValue = PrimaryValueAxis.MaximumValue
            chart.YAxis.Deleted = Not PrimaryValueAxis.Visible
            chart.XAxis.Deleted = Not PrimaryCategoryAxis.Visible
            chart.From.Row = TopRow - 1
            chart.From.Column = LeftColumn - 1
            chart.To.Row = BottomRow
            chart.To.Column = RightColumn
        End Sub

        Private Shared Function Address(range As IRange) As String
            Return "'" & range.Owner.Name.Replace("'", "''") & "'!" & ExcelCellBase.GetAddress(range.Row, range.Column, range.LastRow, range.LastColumn, True)
        End Function
    End Class

    Public Class IChartSeries
        Friend ReadOnly Items As New List(Of IChartSerie)

        Public Function Add() As IChartSerie
            Dim serie As New IChartSerie()
            Items.Add(serie)
            Return serie
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IChartSerie
            Get
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class IChartSerie
        Public Property Values As IRange
        Public Property CategoryLabels As IRange
        Public ReadOnly Property SerieFormat As New IChartSerieDataFormat()
    End Class

    Public Class IChartSerieDataFormat
        Public ReadOnly Property CommonSerieOptions As New IChartFormat()
    End Class

    Public Class IChartFormat
        ''' <summary>True gives each point of the series its own colour.</summary>
        Public Property IsVaryColor As Boolean
    End Class

    Public Class IChartAxis
        Public Property MinimumValue As Double?
        Public Property MaximumValue As Double?
        Public Property Visible As Boolean = True
        Public Property TickLabelSpacing As Integer = 1
        Public Property CategoryLabels As IRange
    End Class

End Namespace
