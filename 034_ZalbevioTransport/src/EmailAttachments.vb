''' <summary>
''' Keeps an ordered list of attachment file names in a plain string array that is rebuilt on every
''' change. Add and RemoveAt copy the array into a List, edit it and store the List's new array,
''' while Clear swaps in an empty one. Until Add or Clear runs the array is Nothing, which Count
''' reports as zero.
''' </summary>
<Serializable(), Microsoft.VisualBasic.ComClass(EmailAttachments.ClassId, EmailAttachments.InterfaceId, EmailAttachments.EventsId)> Public Class EmailAttachments

#Region " COM GUIDs "

    Public Const ClassId As String = "cb2efcb4-7199-4782-83f6-31b8e682d12a"
    Public Const InterfaceId As String = "a92f9ede-950d-4ead-8b85-37ef8029719f"
    Public Const EventsId As String = "647bb3d6-21cf-4ca5-8798-3443247e96fe"

#End Region

    Private _Attachments() As String

#Region " Constructor "

    Public Sub New()
        '-- required for second phase creation
    End Sub

#End Region

#Region " Methods "

    Public Sub Add(ByVal FileName As String)

        Dim oAttachments As List(Of String)

        '-- capture the current collection of attachment filenames
        oAttachments = If(Me._Attachments IsNot Nothing, New List(Of String)(Me._Attachments), New List(Of String)())

        '-- add file name and recast
        oAttachments.Add(FileName)
        Me._Attachments = oAttachments.ToArray()

    End Sub

    ''' <summary>
    ''' RemoveAt throws ArgumentOutOfRangeException for an index outside 0 to Count - 1, including
    ''' any index on an empty list, and the stored array is then left as it was.
    ''' </summary>
    Public Sub RemoveAt(ByVal Index As Integer)

        Dim oAttachments As List(Of String)

        '-- capture the current collection of attachment filenames
        oAttachments = If(Me._Attachments IsNot Nothing, New List(Of String)(Me._Attachments), New List(Of String)())

        '-- remove file name and recast
        oAttachments.RemoveAt(Index)
        Me._Attachments = oAttachments.ToArray()

    End Sub

    Public Sub Clear()
        Me._Attachments = New String() {}

    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            Return Me._Attachments(Index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return If(Me._Attachments Is Nothing, 0, Me._Attachments.Length)
        End Get
    End Property

#End Region

End Class
