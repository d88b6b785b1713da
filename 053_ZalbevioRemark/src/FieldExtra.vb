' A growable list of Short values with conversion to and from delimited text. AsString joins the
' values with a delimiter that defaults to tab, and AddDelimitedString splits text and appends
' each piece as a number. Copy returns a new list built from the current values.
Imports System.Collections.Generic
Imports System.Text

Public Class FieldExtra
    Inherits List(Of Short)

    Public Sub New()

        MyBase.New()

    End Sub

    Public Sub New(ByVal initial As IEnumerable(Of Short))

        MyBase.New(initial)

    End Sub

    Public Function Copy() As FieldExtra

        Return New FieldExtra(Me)

    End Function

    Public Function AsString() As String

        Return AsString(ControlChars.Tab)

    End Function
    Public Function AsString(ByVal delimiter As String) As String

        ' A Nothing delimiter falls back to a comma, while the parameterless overload passes a
        ' tab.
        If delimiter Is Nothing Then delimiter = ","
        Try
            Dim s As String
            Dim sb As New StringBuilder
            For Each value As Short In Me
                sb.Append(CStr(value) & delimiter)
            Next

            s = sb.ToString
            ' Every value is followed by the delimiter, so the final one is cut off: 1 and 2 with
            ' "," become "1,2," and then "1,2".
            If s.Length > 0 Then s = s.Substring(0, s.Length - delimiter.Length)
            Return s
        Catch
            Return String.Empty
        End Try

    End Function
    Public Function AddDelimitedString(ByVal items As String) As Boolean

        Return AddDelimitedString(items, ControlChars.Tab)

    End Function
    Public Function AddDelimitedString(ByVal items As String, ByVal delimiter As String) As Boolean

        Dim x() As String = Split(items, delimiter)
        For Each v As String In x
            ' Val reads the leading number of each piece, so "abc" adds 0 and "7x" adds 7; a value
            ' outside the Short range such as "40000" makes CShort throw.
            Add(CShort(Val(v)))
        Next v
        ' The result is True whenever no exception is thrown.
        Return True

    End Function

End Class
