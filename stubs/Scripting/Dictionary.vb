' Stand-in for the Microsoft Scripting Runtime's Dictionary (scrrun.dll, COM), which is Windows
' only: a key/value map over a .NET Dictionary, with the members the suite calls.
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.Dictionary")>
    <ComVisible(True)>
    Public Class Dictionary

        Private ReadOnly _Items As New Dictionary(Of Object, Object)

        ''' <summary>
        ''' Setting adds or replaces the entry. As in the Scripting Runtime, reading a missing key
        ''' adds it with an empty value.
        ''' </summary>
        Default Public Property Item(ByVal key As Object) As Object
            Get
                If Not _Items.ContainsKey(key) Then _Items.Add(key, Nothing)
                Return _Items(key)
            End Get
            Set(ByVal value As Object)
                _Items(key) = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _Items.Count
            End Get
        End Property

        Public Function Keys() As Object()
            Return _Items.Keys.ToArray()
        End Function

    End Class

End Namespace
