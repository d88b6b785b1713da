' Stand-in for the VB6 runtime's type library (msvbvm60.dll, COM interop "VBA"), which is Windows
' only: the string compare modes that the statistics library's lookups take.
Namespace VBA

    Public Enum VbCompareMethod
        vbBinaryCompare = 0
        vbTextCompare = 1
        vbDatabaseCompare = 2
    End Enum

End Namespace
