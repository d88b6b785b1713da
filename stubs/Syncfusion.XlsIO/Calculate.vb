' Stand-in for Syncfusion.Calculate: the calculation data interface that worksheets offer.
' Only the member the project calls; IWorksheet (Worksheet.vb) implements it.
Namespace Syncfusion.Calculate

    Public Interface ICalcData
        ''' <summary>The computed value of a cell, 1-based, as text.</summary>
        Function GetValueRowCol(row As Integer, col As Integer) As Object
    End Interface

End Namespace
