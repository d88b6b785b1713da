' Stand-in for the VB6 COM reader of series-95 answer keys, created by its ProgId
' "RQSRdd91.clsRQSRDD". The reader and its file format are not in the repository, so Read opens
' the file and reports that it could not read the key (False), which the caller turns into its
' "failed to load legacy answer key" error.
Imports System.Runtime.InteropServices

Namespace RQSRdd91

    <ComVisible(True), ProgId("RQSRdd91.clsRQSRDD")>
    Public Class clsRQSRDD

        Public Function Read(ByVal fileName As String) As Boolean
            Return False
        End Function

    End Class

End Namespace
