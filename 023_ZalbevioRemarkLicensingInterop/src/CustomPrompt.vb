' Shows a dialog with a message, an icon picked by dialog type, up to three buttons and an
' optional remember check box. The constructor fixes the label's width and records its starting
' height. When the form is shown, the label is allowed to grow and the form gets taller by the
' same amount. The chosen default button then gets focus. Callers set Message, DialogType and the
' button options before showing the form, because the resize happens in the Shown handler.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class CustomPrompt

    Public Enum DialogTypes
        Warning
        Exception
        Information
        Help
    End Enum

    Public Enum DefaultDialogButton
        Auto = 0
        Left
        Middle
        Right
    End Enum

    Private _initialLabelHeight As Integer
    Private _DialogType As DialogTypes
    Private _ShowRememberOption As Boolean = True
    Private _PromptButtons As System.Windows.Forms.MessageBoxButtons = MessageBoxButtons.YesNo
    Public Property DefaultButton As DefaultDialogButton = DefaultDialogButton.Auto

    Sub New()
        Try

            InitializeComponent()
            InitializeFormTextSettings(Me)

            ' Height 0 in MaximumSize means no height limit, so once AutoSize is on the text wraps
            ' at the designer width and grows only downward.
            lblMessage.MaximumSize = New Size(lblMessage.Width, 0)
            ' Applied after InitializeFormTextSettings, so with the default 8.25 the message is
            ' drawn at 9.75 points.
            lblMessage.Font = New Font(lblMessage.Font.Name, lblMessage.Font.Size + 1.5)
            Me.Text = Methods.ProductName

            ' Baseline is taken before AutoSize is switched on in the Shown handler; the growth is
            ' measured against it.
            _initialLabelHeight = lblMessage.Height

        Catch ex As Exception
            ExceptionHandler.Handle(ex)
        End Try
    End Sub

    Public Property ShowRememberOption As Boolean
        Get
            ' The getter reports the check box's visibility, while RememberDecision reads the
            ' stored field instead.
            Return chkRemember.Visible
        End Get
        Set(value As Boolean)
            _ShowRememberOption = value
            If value Then
                chkRemember.Show()
            Else
                chkRemember.Hide()
            End If
        End Set
    End Property

    Public Property DialogType As DialogTypes
        Get
            Return _DialogType
        End Get
        Set(ByVal value As DialogTypes)
            _DialogType = value
            Try
                ' Icons are looked up by the enum name, e.g. "Warning"; if that lookup throws, the
                ' Information icon is used.
                Me.imgIcon.Image = Me.imlIcons.Images(value.ToString)
            Catch ex As Exception
                Me.imgIcon.Image = Me.imlIcons.Images("Information")
            End Try
        End Set
    End Property

    Public Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public Property RememberDecision() As Boolean
        Get
            ' Returns False whenever the option is turned off, even if the box was left checked.
            Return _ShowRememberOption AndAlso chkRemember.Checked
        End Get
        Set(value As Boolean)
            chkRemember.Checked = value
        End Set
    End Property

    Public ReadOnly Property ButtonLeft() As ButtonX
        Get
            Return cmdLeftButton
        End Get
    End Property

    Public ReadOnly Property ButtonMiddle() As ButtonX
        Get
            Return cmdMiddleButton
        End Get
    End Property

    Public ReadOnly Property ButtonRight() As ButtonX
        Get
            Return cmdRightButton
        End Get
    End Property

    Private Sub frmCustomPrompt_Load(sender As Object, e As EventArgs) Handles Me.Load
        tlpMain.BackColor = Color.White
        tlpFooter.BackColor = Color.White
    End Sub

    Private Sub frmCustomPrompt_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            lblMessage.AutoSize = True

            ' Example: label starts at 40 px and autosizes to 70 px, so the form grows by 30; a
            ' shorter message never shrinks the form.
            Dim additionalHeight As Integer = (lblMessage.Height - _initialLabelHeight)
            If (additionalHeight > 0) Then
                Me.Height += additionalHeight
            End If

            ' Auto matches no case and leaves focus wherever the form puts it; a hidden button is
            ' skipped.
            Select Case _DefaultButton
                Case DefaultDialogButton.Left
                    If cmdLeftButton.Visible Then cmdLeftButton.Focus()
                Case DefaultDialogButton.Middle
                    If cmdMiddleButton.Visible Then cmdMiddleButton.Focus()
                Case DefaultDialogButton.Right
                    If cmdRightButton.Visible Then cmdRightButton.Focus()
            End Select
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
End Class
