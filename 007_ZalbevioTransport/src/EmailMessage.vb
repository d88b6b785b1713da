Imports System.Net.Mail
Imports System.Runtime.InteropServices

''' <summary>
''' The ComClass attribute registers the class with COM using the three GUID constants below.
''' Changing any of them gives the class a new COM identity, and clients registered against the old
''' one would no longer find it.
''' </summary>
<ComClass(EmailMessage.ClassId, EmailMessage.InterfaceId, EmailMessage.EventsId)> _
Public Class EmailMessage

#Region "COM GUIDs"

    Public Const ClassId As String = "A3CB89A8-0F7F-46D4-BAE0-33F6624F3FFB"
    Public Const InterfaceId As String = "4DF9066B-75C6-4569-A022-5A453FFCD2E3"
    Public Const EventsId As String = "D69323BF-CC28-4D03-ACF0-6204DD65477A"
#End Region

#Region "CLASS MEMBERS"

    Private WithEvents _Attachments As New EmailAttachments
    Private _Message As New System.Net.Mail.MailMessage
    Private WithEvents _ToList As New EmailToList
    Private _From As New EmailAddress
    Private _Body As String = String.Empty
    Private _Subject As String = String.Empty
    Private _IsBodyHTML As Boolean = False
#End Region

#Region "PUBLIC PROPERTIES"

    ''' <summary>
    ''' The setter swaps in a whole new collection. GetMailMessage reads whichever instance is
    ''' current when it is called.
    ''' </summary>
    Public Property Attachments As EmailAttachments
        Get
            Return _Attachments
        End Get
        Set(value As EmailAttachments)
            _Attachments = value
        End Set
    End Property

    Public Property ToList As EmailToList
        Get
            Return _ToList
        End Get
        Set(value As EmailToList)
            _ToList = value
        End Set
    End Property

#End Region

#Region "PUBLIC METHODS"

    ''' <summary>
    ''' Hidden from COM. COM clients work through the simple properties, while .NET callers use this
    ''' method to get a ready-to-send MailMessage.
    ''' </summary>
    <ComVisible(False)> _
    Public Function GetMailMessage() As System.Net.Mail.MailMessage
        Try
            ' A new MailMessage is built on every call, so each result is independent and holds
            ' the property values as they stand at that moment.
            Dim _ReturnMessage As New System.Net.Mail.MailMessage

            _ReturnMessage.Body = Me.Body
            ' From must hold an EmailAddress; if it is Nothing, the member call raises
            ' NullReferenceException, which is rethrown.
            _ReturnMessage.From = Me.From.ToMailAddress
            _ReturnMessage.IsBodyHtml = Me.IsBodyHTML
            _ReturnMessage.Subject = Me.Subject

            ' Each element is passed to an Attachment constructor. With an empty collection the
            ' upper bound is -1, so the loop body never runs.
            For _Index As Integer = 0 To Me.Attachments.Count - 1
                _ReturnMessage.Attachments.Add(New Attachment(Me.Attachments(_Index)))
            Next

            For _Index As Integer = 0 To Me.ToList.Count - 1
                _ReturnMessage.To.Add(Me.ToList(_Index).ToMailAddress)
            Next

            Return _ReturnMessage
        Catch ex As Exception
            ' Any failure is passed on to the caller; no partially built message is returned.
            Throw ex
        End Try
    End Function

#End Region

#Region "PUBLIC PROPERTIES"

    Public Property Body() As String
        Get
            Return _Body
        End Get
        Set(ByVal value As String)
            _Body = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only shortcut that sets both the body and the HTML flag. Non-blank RTF is converted
    ''' through RTFToHTML and marks the body as HTML. Null or whitespace clears the body and sets
    ''' the flag to False.
    ''' </summary>
    Public WriteOnly Property RTFBody() As String
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                _IsBodyHTML = False
                _Body = String.Empty
            Else
                _IsBodyHTML = True
                _Body = modUtils.RTFToHTML(value)
            End If
        End Set
    End Property

    Public Property From() As EmailAddress
        Get
            Return _From
        End Get
        Set(ByVal value As EmailAddress)
            _From = value
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with RTFBody, so whichever of the two is written last decides IsBodyHTML.
    ''' </summary>
    Public Property IsBodyHTML() As Boolean
        Get
            Return _IsBodyHTML
        End Get
        Set(ByVal value As Boolean)
            _IsBodyHTML = value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            _Subject = value
        End Set
    End Property

#End Region
End Class
