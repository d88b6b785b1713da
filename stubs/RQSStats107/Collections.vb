' Stand-in for the collections of the main program's COM statistics library (RQSStats107, VB6,
' not in the repository): keyed lists in the order their entries were added. The main program
' (here the host example) fills them with the statistics it computed.
Namespace RQSStats107

    Public Class clsRQSCollection(Of T)

        Private ReadOnly _Keys As New List(Of Object)
        Private ReadOnly _Items As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)

        Public Sub Add(ByVal key As Object, ByVal item As T)
            _Keys.Add(key)
            _Items.Add(CStr(key), item)
        End Sub

        ''' <summary>The entry of that key; a number that is no key is the entry's 1-based position.</summary>
        Default Public ReadOnly Property Item(ByVal key As Object) As T
            Get
                If Not _Items.ContainsKey(CStr(key)) AndAlso IsNumeric(key) Then key = _Keys(CInt(key) - 1)
                Return _Items(CStr(key))
            End Get
        End Property

        Public Function Keys() As Object()
            Return _Keys.ToArray()
        End Function

        Public Function Items() As T()
            Return _Keys.Select(Function(k) _Items(CStr(k))).ToArray()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _Keys.Count
            End Get
        End Property

        Public Function HasAny() As Boolean
            Return _Keys.Count > 0
        End Function

        Public Function First() As T
            Return _Items(CStr(_Keys(0)))
        End Function

        Public Function Exists(ByVal key As Object) As Boolean
            Return _Items.ContainsKey(CStr(key))
        End Function

        ''' <summary>The 1-based position of the key, 0 when it is not there.</summary>
        Public Function IndexOf(ByVal key As Object, Optional ByVal compare As VBA.VbCompareMethod = VBA.VbCompareMethod.vbBinaryCompare) As Integer
            Dim how = If(compare = VBA.VbCompareMethod.vbBinaryCompare, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Return _Keys.FindIndex(Function(k) String.Equals(CStr(k), CStr(key), how)) + 1
        End Function

    End Class

End Namespace
