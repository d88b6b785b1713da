' Stand-in for the Open.Collections library's dictionary extensions, which are not in the
' repository. Only what the parts call: the key of the first entry that matches.
Imports System.Runtime.CompilerServices

Namespace Open.Collections

    Public Module Extensions

        ' The key of the first entry, in enumeration order, for which match is True; the default
        ' key (Nothing for strings) when none matches.
        <Extension()>
        Public Function Find(Of TKey, TValue)(ByVal source As IEnumerable(Of KeyValuePair(Of TKey, TValue)), ByVal match As Func(Of KeyValuePair(Of TKey, TValue), Boolean)) As TKey
            For Each pair In source
                If match(pair) Then Return pair.Key
            Next
            Return Nothing
        End Function

    End Module

End Namespace
