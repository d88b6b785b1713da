' Describes one update file by its name, size, hash and signing flag; the last-modified time
' starts at the UTC construction moment until it is set.
Option Strict On
Option Explicit On

<Serializable()>
Public Class Update
    Inherits RemarkEntityBase

    Public Sub New()
        FileName = Nothing
        IsSigned = False
        FileLastModified = DateTime.UtcNow
        FileHash = Nothing
    End Sub
    Public Overridable Property FileName As String
    Public Overridable Property IsSigned As Boolean
    Public Overridable Property FileSize As Long
    Public Overridable Property FileLastModified As DateTime
    Public Overridable Property FileHash As String
End Class
