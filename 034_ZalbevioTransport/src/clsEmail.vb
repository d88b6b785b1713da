' EmailMessage holds an email's sender, recipient list, subject, body and attachment file paths
' for COM callers. It either turns that data into a System.Net.Mail.MailMessage or shows it in a
' read-only send wizard. Setting RTFBody also sets Body and IsBodyHTML, so the plain Body, the
' HTML flag and the RTF text shown in the preview depend on which setter ran last. FTPSession only
' stores upload settings and a file list, with no transfer logic of its own. Binder lets
' deserialization resolve a stored type against an already loaded assembly that has the same
' simple name, whatever its version.
Imports System.IO
Imports System.Net.Mail
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
<Serializable()> _
<ComClass(EmailMessage.ClassId, EmailMessage.InterfaceId, EmailMessage.EventsId)> _
Public Class EmailMessage
    Public Const ClassId As String = "7e20c48a-83b7-4afe-9dde-99d58a22eae5"
    Public Const InterfaceId As String = "80a256ad-5342-4a41-88ba-50e626f501b3"
    Public Const EventsId As String = "e9f191b4-4ccf-4b65-9fc2-30b4cf716115"
    Private WithEvents _Attachments As New EmailAttachments
    Private WithEvents _ToList As New EmailToList
    Private _From As New EmailAddress
    ''' <summary>
    ''' RTFBody and Body stay in step only through the RTFBody setter; assigning Body directly
    ''' leaves RTFBody as it was.
    ''' </summary>
    Private _RTFBody As String = String.Empty
    Private _Body As String = String.Empty
    Private _Subject As String = String.Empty
    Private _IsBodyHTML As Boolean = False

    Public Property Attachments() As EmailAttachments
        Get
            Return _Attachments
        End Get
        Set(ByVal Value As EmailAttachments)
            _Attachments = Value
        End Set
    End Property
    Public Property ToList() As EmailToList
        Get
            Return _ToList
        End Get
        Set(ByVal Value As EmailToList)
            _ToList = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new MailMessage on each call and copies the current fields into it, and the caller
    ''' owns the result. Each attachment entry is passed as a file path to the Attachment
    ''' constructor, and unlike Preview no existence check is made here.
    ''' </summary>
    <ComVisible(False)> Public Function GetMailMessage() As MailMessage
        Dim oTempMessage As New MailMessage
        oTempMessage.Body = Me.Body
        oTempMessage.From = Me.From.ToMailAddress
        oTempMessage.IsBodyHtml = Me.IsBodyHTML
        oTempMessage.Subject = Me.Subject

        ' With an empty collection, Count - 1 is -1 and the loop body never runs, so the message
        ' simply has no attachments.
        For i As Integer = 0 To (Attachments.Count - 1)
            oTempMessage.Attachments.Add(New Attachment(Attachments.Item(i)))
        Next

        For i As Integer = 0 To (ToList.Count - 1)
            oTempMessage.To.Add(ToList.Item(i).ToMailAddress)
        Next

        Return oTempMessage
    End Function

    Public Property Body() As String
        Get
            Return _Body
        End Get
        Set(ByVal Value As String)
            _Body = Value
        End Set
    End Property
    Public Property RTFBody() As String
        Get
            Return _RTFBody
        End Get
        Set(ByVal Value As String)
            ' Nothing, empty or whitespace-only text resets the message to plain text. For
            ' example, "   " leaves RTFBody and Body both empty and IsBodyHTML False.
            If String.IsNullOrWhiteSpace(Value) Then
                _IsBodyHTML = False
                _RTFBody = String.Empty
                _Body = String.Empty
            Else
                ' A non-blank RTF value always switches the message to HTML, and Body becomes the
                ' HTML that modUtils.RTFToHTML produces from that RTF.
                _IsBodyHTML = True
                _RTFBody = Value
                _Body = modUtils.RTFToHTML(Value)
            End If
        End Set
    End Property
    Public Property From() As EmailAddress
        Get
            Return _From
        End Get
        Set(ByVal Value As EmailAddress)
            _From = Value
        End Set
    End Property
    Public Property IsBodyHTML() As Boolean
        Get
            Return _IsBodyHTML
        End Get
        Set(ByVal Value As Boolean)
            _IsBodyHTML = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal Value As String)
            _Subject = Value
        End Set
    End Property


    ''' <summary>
    ''' Opens frmSendWizard modally in preview mode with its editing tab disabled and its navigation
    ''' buttons hidden, and fills it from this message. After the dialog closes, it disposes the
    ''' fonts it created and then the form.
    ''' </summary>
    Public Sub Preview()

        Dim oWizard As New frmSendWizard

        With oWizard

            .eDisplayType = Zalbevio.Transport.frmSendWizard.DisplayType.Preview
            .cmdFinish.ShowSubItems = False
            .chkEmail.Checked = True

            .Text = My.Resources.resUIMessages.EMAIL_MESSAGE_PREVIEW
            .tcpEmailMessage.Enabled = False
            .lblTitle.Text = My.Resources.Resources.TitlePreview
            .lblSubtitle.Text = My.Resources.resUIMessages.EMAIL_MESSAGE_PREVIEW_SUBTITLE

            ' The custom fonts are created only when modUtils.oFont is set, and the same test
            ' guards their disposal after ShowDialog, so only fonts made here get disposed. The
            ' header font is 1.25 points larger and bold: a 9 pt base font gives a 10.25 pt
            ' header.
            If Not modUtils.oFont Is Nothing Then
                .Font = modUtils.oFont
                Dim oRelated As New FontFamily(modUtils.oFont.Name)
                .HeaderLabelFont = New Font(oRelated, modUtils.oFont.Size + 1.25F, FontStyle.Bold)
                .SelectedTabFont = New Font(oRelated, modUtils.oFont.Size, FontStyle.Bold)
            End If

            For i As Integer = 0 To (Attachments.Count - 1)

                Dim sFile As String = Attachments.Item(i)

                ' The path is used as both key and text, so a path listed twice appears once, and
                ' paths to files that no longer exist are left out of the list.
                If Not .lstSendFiles.Items.ContainsKey(sFile) Then
                    'Do NOT SHOW the file if it does NOT exist...
                    If File.Exists(sFile) Then
                        .lstSendFiles.Items.Add(sFile, sFile)
                    End If
                End If

            Next

            .tabWizard.SelectTab(frmSendWizard.WizardStep.Email)
            .cmdNext.Visible = False
            .cmdBack.Visible = False
            .cmdFinish.Visible = False
            .tabEmail.TabsVisible = False
            .txtFrom.Text = Me.From.Address
            ' Recipients are shown as a single semicolon-separated string.
            .txtTo.Text = Me.ToList.AsString(";")
            .txtSubject.Text = Me.Subject

            ' The preview body comes from RTFBody, so a message whose Body was set directly
            ' appears here with RTFBody's current content instead.
            .rteBody.RichTextBox.Rtf = Me.RTFBody

            .EnableButtons()
            .ShowDialog()

            If Not modUtils.oFont Is Nothing Then
                .HeaderLabelFont.Dispose()
                .SelectedTabFont.Dispose()
            End If
            .Dispose()

        End With

    End Sub


End Class

''' <summary>
''' A plain settings holder exposed to COM; the file list and options are only stored here for other
''' code to read.
''' </summary>
<ComClass(FTPSession.ClassId, FTPSession.InterfaceId, FTPSession.EventsId)> _
Public Class FTPSession
    Public Const ClassId As String = "04383f47-b6ba-4b4a-b00a-5718435ed70b"
    Public Const InterfaceId As String = "00c8f82f-50a0-4840-bacb-9f95595ba99e"
    Public Const EventsId As String = "bce611a3-333f-44a6-ab05-cbcfee4caeea"
    Private sServerAddress As String
    Private sUsername As String
    Private sPassword As String
    ''' <summary>
    ''' The enum fields start at 0, which matches no member of TransType or FileExistsAct until a
    ''' value is assigned.
    ''' </summary>
    Private eTransferType As TransType
    Private sTargetDirectory As String
    Private eFileExistsAction As FileExistsAct
    Private dMaxFileSize As Double
    Private shFileLockTimeOut As Int16

    ''' <summary>
    ''' An untyped ArrayList, so any object type can be added; the setter can replace the whole
    ''' list, including with Nothing.
    ''' </summary>
    Private oSendFiles As New System.Collections.ArrayList

    Public Enum FileExistsAct
        Overwrite = 1
        DoNotUpload = 2
    End Enum

    Public Enum TransType
        Binary = 1
        ASCII = 2
    End Enum


    Public Property SendFiles() As System.Collections.ArrayList
        Get
            Return oSendFiles
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            oSendFiles = Value
        End Set
    End Property


    Public Property Username() As String
        Get
            Return sUsername
        End Get
        Set(ByVal Value As String)
            sUsername = Value
        End Set
    End Property
    Public Property TransferType() As TransType
        Get
            Return eTransferType
        End Get
        Set(ByVal Value As TransType)
            eTransferType = Value
        End Set
    End Property
    Public Property TargetDirectory() As String
        Get
            Return sTargetDirectory
        End Get
        Set(ByVal Value As String)
            sTargetDirectory = Value
        End Set
    End Property
    Public Property ServerAddress() As String
        Get
            Return sServerAddress
        End Get
        Set(ByVal Value As String)
            sServerAddress = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return sPassword
        End Get
        Set(ByVal Value As String)
            sPassword = Value
        End Set
    End Property
    Public Property MaxFileSize() As Double
        Get
            Return dMaxFileSize
        End Get
        Set(ByVal Value As Double)
            dMaxFileSize = Value
        End Set
    End Property
    Public Property FileLockTimeOut() As Int16
        Get
            Return shFileLockTimeOut
        End Get
        Set(ByVal Value As Int16)
            ' Zero and negative values are ignored and the previous value is kept. For example,
            ' setting 30 and then -5 leaves 30, and the field stays at its initial 0 until a
            ' positive value is set.
            If Value > 0 Then
                shFileLockTimeOut = Value
            End If
        End Set
    End Property
    Public Property FileExistsAction() As FileExistsAct
        Get
            Return eFileExistsAction
        End Get
        Set(ByVal Value As FileExistsAct)
            eFileExistsAction = Value
        End Set
    End Property

End Class


Public Class Binder 'Get latest class from the current assembly (for backward serialization compatibility)

    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type

        Dim typeToDeserialize As Type = Nothing

        ' If assemblyName has no comma, Split returns the whole string as element 0.
        Dim currentAssembly As String = assemblyName.Split(","c)(0)

        ' Get the list of loaded assemblies

        Dim assemblies As Assembly() = AppDomain.CurrentDomain.GetAssemblies

        For Each oAssembly As Assembly In assemblies
            If currentAssembly = oAssembly.FullName.Split(","c)(0) Then
                ' Assembly.GetType returns Nothing for an unknown type name, so the method returns
                ' Nothing either when no loaded assembly matches or when that assembly lacks the
                ' type.
                typeToDeserialize = oAssembly.GetType(typeName)
                Exit For
            End If
        Next

        Return typeToDeserialize

    End Function

End Class
