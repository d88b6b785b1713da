' Keeps a list of TimingMark objects and converts the list to and from delimited text. AsString
' writes each mark as Left, Top, Width and Height. Fields are joined by a property delimiter and
' marks by a mark delimiter. Add(String) splits such text and rebuilds the marks, so the field
' order on both sides must agree. The default delimiters are a tab between marks and a property
' delimiter read from the embedded string table. The default Exists property hides the list's
' indexer, so indexing this list gives a Boolean bounds check rather than a mark.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows.Forms

<Serializable()>
Public Class TimingMarks
    Inherits System.Collections.Generic.List(Of TimingMark)

    Public Overloads Function AsString() As String
        Return AsString(vbTab, DebugDetection.EmbeddedStringTable.ReadString(4976))
    End Function
    Public Overloads Function AsString(ByVal sMarkDelimiter As String) As String
        Return AsString(sMarkDelimiter, DebugDetection.EmbeddedStringTable.ReadString(4976))
    End Function
    Public Overloads Function AsString(ByVal sMarkDelimiter As String, ByVal sPropertyDelimiter As String) As String
        Try
            '
            ' Serialize the marks into the string and return it:
            '
            Dim sData As String
            Dim sbData As StringBuilder
            Dim Mark As TimingMark

            sbData = New StringBuilder
            For Each Mark In Me
                sbData.Append(CStr(Mark.Left) & sPropertyDelimiter &
                              CStr(Mark.Top) & sPropertyDelimiter &
                              CStr(Mark.Width) & sPropertyDelimiter &
                              CStr(Mark.Height) & sMarkDelimiter)
            Next

            ' Every mark, the last one included, ends with the mark delimiter, so the joined text
            ' always carries one extra delimiter at its end.
            sData = sbData.ToString
            '
            ' Trim off the trailing token delimiter:
            '
            If (sData.Length > 0) Then
                sData = sData.Substring(0, sData.Length - sMarkDelimiter.Length)
            End If

            AsString = sData
            '
        Catch
            ' Any failure returns an empty string, which looks the same as an empty list. A
            ' Nothing mark delimiter is one such failure, because its Length is read at the trim
            ' step.
            AsString = String.Empty
        End Try
    End Function

    Public Overloads Sub Add(ByVal sMarks As String)
        Add(sMarks, vbTab, DebugDetection.EmbeddedStringTable.ReadString(4979))
    End Sub
    Public Overloads Sub Add(ByVal sMarks As String, ByVal sMarkDelimiter As String)
        Add(sMarks, sMarkDelimiter, DebugDetection.EmbeddedStringTable.ReadString(4979))
    End Sub
    Public Overloads Sub Add(ByVal sMarks As String, ByVal sMarkDelimiter As String, ByVal sPropertyDelimiter As String)
        Dim Mark As TimingMark
        Dim asData As String()
        Dim asMarks As String() = Split(sMarks, sMarkDelimiter)
        Dim sMark As String
        For Each sMark In asMarks
            asData = Split(sMark, sPropertyDelimiter)
            ' Only pieces with exactly four fields become marks. Empty or malformed pieces are
            ' skipped without an error.
            If (UBound(asData) = 3) Then
                ' Val reads a leading number and gives 0 for text that is not numeric. CShort
                ' rounds the value and throws outside the Int16 range, and nothing here catches
                ' that. Fields 10, 20, 30, 40 become Left 10, Top 20, Width 30, Height 40.
                Mark = New TimingMark(CShort(Val(asData(1))), CShort(Val(asData(0))), CShort(Val(asData(3))), CShort(Val(asData(2))))
                Add(Mark)
            End If
        Next
    End Sub

    Default Public Shadows ReadOnly Property Exists(ByVal iIndex As Integer) As Boolean
        Get
            ' An index out of range returns False instead of throwing.
            If (iIndex < 0) OrElse (iIndex >= Me.Count) Then Return False
            Return True
        End Get
    End Property
    Default Public Shadows ReadOnly Property Exists(ByVal oMatch As Predicate(Of TimingMark)) As Boolean
        Get
            Return MyBase.Exists(oMatch)
        End Get
    End Property
End Class
