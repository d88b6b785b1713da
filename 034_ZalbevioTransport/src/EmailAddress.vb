Imports System.Net.Mail
Imports System.Text.RegularExpressions

''' <summary>
''' An address with an optional display alias. Constructors that take an address throw
''' ArgumentException when it fails IsValid.
''' </summary>
<Serializable(), Microsoft.VisualBasic.ComClass(EmailAddress.ClassId, EmailAddress.InterfaceId, EmailAddress.EventsId)> Public Class EmailAddress

#Region " COM GUIDs "

    Public Const ClassId As String = "1f18a906-1fa8-4585-84d4-11513295e5fa"
    Public Const InterfaceId As String = "73a0e855-dc2e-4e36-831a-d4885fe7293f"
    Public Const EventsId As String = "c49ff197-72be-4ff4-9fbb-902915854abf"

#End Region

    Private _Address As String, _Alias As String

#Region " Constructors "

    Public Sub New()
        '-- required for second phase creation
    End Sub

    Public Sub New(ByVal Address As String)
        If Not IsValid(Address) Then Throw New ArgumentException()
        Me._Address = Address

    End Sub

    Public Sub New(ByVal Address As String, ByVal [Alias] As String)
        If Not IsValid(Address) Then Throw New ArgumentException()
        Me._Address = Address : Me._Alias = [Alias]

    End Sub

#End Region

#Region " Properties "

    Public Property Address As String
        Get
            Return Me._Address
        End Get
        Set(value As String)
            ' Null or whitespace is accepted and stored, which clears the address; any other value
            ' must pass IsValid.
            If Not String.IsNullOrWhiteSpace(value) AndAlso Not IsValid(value) Then Throw New ArgumentException()
            Me._Address = value

        End Set
    End Property

    Public Property [Alias] As String
        Get
            Return Me._Alias
        End Get
        Set(value As String)
            Me._Alias = value

        End Set
    End Property

#End Region

    Public Function ToMailAddress() As MailAddress
        ' MailAddress throws when the address is null or empty, e.g. after the parameterless
        ' constructor.
        Return New MailAddress(Me._Address, Me._Alias)

    End Function

    Public Shared Function IsValid(ByVal sEmailAddress As String) As Boolean

        Try

            '-- check null or empty string value
            If String.IsNullOrWhiteSpace(sEmailAddress) Then Return False

            '-- local variables
            Dim iIndex As Integer
            Dim iDotIndex As Integer

            '-- must be at least five characters long
            If sEmailAddress.Length < 5 Then Return False

            '-- must be two terms separated by AT character
            iIndex = sEmailAddress.IndexOf("@"c)
            ' This rejects both a missing "@" (-1) and an address that starts with "@" (0).
            If iIndex < 1 Then Return False

            '-- second term must have at least one period that is not at the end of the email address
            iDotIndex = sEmailAddress.IndexOf("."c, iIndex + 1)
            ' IndexOf gives -1 when no dot follows the "@", which is always less than iIndex.
            If iDotIndex < iIndex Then Return False
            If iDotIndex = sEmailAddress.Length - 1 Then Return False

            '-- run regular expression if the first three tests are satisfactory
            Return Regex.IsMatch(sEmailAddress, "^([0-9a-zA-Z]([-+\w]*|(\.?[-+\w]*)[0-9a-zA-Z])*@(([0-9a-zA-Z][-\w]*)*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$", RegexOptions.None, TimeSpan.FromMilliseconds(100))

            '-- exit gracefully
        Catch excep As Exception
            ' Any exception, including a match that runs past the 100 ms timeout, is reported as
            ' an invalid address.
            Return False

        End Try

    End Function

End Class
