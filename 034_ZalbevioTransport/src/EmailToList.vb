''' <summary>
''' Holds an ordered list of EmailAddress objects in an array that Add and RemoveAt replace with a
''' fresh copy on each change and that Clear resets to empty. Item and Count read that array, and
''' AsString flattens it into one delimited string of the Address values, treating Nothing as an
''' empty list.
''' </summary>
<Serializable(), Microsoft.VisualBasic.ComClass(EmailToList.ClassId, EmailToList.InterfaceId, EmailToList.EventsId)> Public Class EmailToList

#Region " COM GUIDs "

    Public Const ClassId As String = "e78fbe96-fca2-4050-8872-836c53e83e20"
    Public Const InterfaceId As String = "04570044-0770-4b08-8974-91dd591e608f"
    Public Const EventsId As String = "d942ba48-e2ca-4467-bb9f-39b8d1e6eaa3"

#End Region

    Private _Addresses() As EmailAddress

#Region " Constructor "

    Public Sub New()
        '-- required for second phase creation
    End Sub


#End Region

#Region " Methods "

    ''' <summary>
    ''' The object is stored as given, so duplicates and Nothing entries are kept; no check is made
    ''' here.
    ''' </summary>
    Public Sub Add(ByVal Address As EmailAddress)

        Dim oAddresses As List(Of EmailAddress)

        '-- capture the current collection of email addresses
        oAddresses = If(Me._Addresses IsNot Nothing, Me._Addresses.ToList(), New List(Of EmailAddress)())

        '-- add the new address and recast
        oAddresses.Add(Address)
        Me._Addresses = oAddresses.ToArray()

    End Sub

    Public Sub RemoveAt(ByVal Index As Integer)

        Dim oAddresses As List(Of EmailAddress)

        '-- capture the current collection of email addresses
        oAddresses = If(Me._Addresses IsNot Nothing, Me._Addresses.ToList(), New List(Of EmailAddress)())

        '-- remove the address and recast
        oAddresses.RemoveAt(Index)
        Me._Addresses = oAddresses.ToArray()

    End Sub

    Public Sub Clear()
        Me._Addresses = New EmailAddress() {}

    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As EmailAddress
        Get
            Return Me._Addresses(Index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return If(Me._Addresses Is Nothing, 0, Me._Addresses.Length)
        End Get
    End Property

    Public Function AsString(Optional ByVal Delimiter As String = ";") As String
        Return If(Me._Addresses Is Nothing, String.Empty, Join((From _Email As EmailAddress In Me._Addresses Select _Email.Address).ToArray(), Delimiter))

    End Function

#End Region

End Class
