''' <summary>
''' The main program's data grid as the plug-ins see it, late-bound: a current cell set by Row
''' and Col, and its Text. Rows and data columns start at 1.
''' </summary>
Public Class HostGrid
    Private ReadOnly _cells As New Dictionary(Of Tuple(Of Integer, Integer), String)

    Public Property Row As Integer
    Public Property Col As Integer
    Public Property MaxRows As Integer
    ''' <summary>The rows the user hid; RowHidden tells of the current Row.</summary>
    Public ReadOnly Property HiddenRows As New HashSet(Of Integer)

    Public ReadOnly Property RowHidden As Boolean
        Get
            Return HiddenRows.Contains(Row)
        End Get
    End Property

    ''' <summary>The last row that holds data.</summary>
    Public ReadOnly Property DataRowCnt As Integer
        Get
            Return _cells.Where(Function(c) c.Value <> "").Select(Function(c) c.Key.Item1).DefaultIfEmpty(0).Max()
        End Get
    End Property

    Public Function GetText(column As Integer, rowIndex As Integer, ByRef value As Object) As Boolean
        Dim cell As String = Nothing
        value = If(_cells.TryGetValue(Tuple.Create(rowIndex, column), cell), cell, "")
        Return True
    End Function

    Public Function SetText(column As Integer, rowIndex As Integer, value As Object) As Boolean
        _cells(Tuple.Create(rowIndex, column)) = CStr(value)
        Return True
    End Function

    Public Property Text As String
        Get
            Dim value As String = Nothing
            Return If(_cells.TryGetValue(Tuple.Create(Row, Col), value), value, "")
        End Get
        Set(value As String)
            _cells(Tuple.Create(Row, Col)) = value
        End Set
    End Property
End Class
