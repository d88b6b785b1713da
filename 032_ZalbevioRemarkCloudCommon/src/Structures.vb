''' <summary>
''' Holds integer column positions for student identity, test version, packet and the start and end
''' of a data range.
''' </summary>
<CLSCompliant(True)>
Public NotInheritable Class Structures
    Public Structure DataColumnIndices
        ''' <summary>
        ''' Fields declared with Dim inside a Structure are Public, so callers read and set each
        ''' index directly.
        ''' </summary>
        Dim StudentID As Integer
        Dim StudentName As Integer
        Dim StudentNameClip As Integer
        Dim TestVersion As Integer
        Dim PacketID As Integer
        Dim DataStart As Integer
        Dim DataEnd As Integer
    End Structure

End Class
