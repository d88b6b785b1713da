' Shows a dialog that sends the owner's activation ID to a remote licensing endpoint on a
' background thread, but only after the user ticks an agreement box. If the HTTP status is a
' success, it resets the owner's local activation file and closes with DialogResult.Abort.
' Clicking Deactivate checks the owner and ID, starts the BackgroundWorker and locks the controls.
' DoWork encrypts and posts the ID and returns a Boolean or the caught Exception.
' RunWorkerCompleted reads that result on the UI thread and restores the controls unless the
' dialog is closing. The header label works as a drag handle through three mouse handlers that
' share the drag fields.
Imports System.ComponentModel
Imports System.Net.Http
Imports Zalbevio.Remark.Cloud.Common
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Public Class DeactivateSoftware

    Inherits AeroForm

    ''' <summary>
    '''   Program owner
    ''' </summary>
    ''' <remarks>This form is only allowed to be called by the program.</remarks>
    Private _owner As SoftwareAuthentication

#Region "Component objects"

    Private WithEvents oAsyncRequestWorker As BackgroundWorker

#End Region

#Region "Member variables"

    ''' <summary>
    ''' Set to True just after the worker starts and cleared first thing when it completes.
    ''' </summary>
    Private _IsDeactivating As Boolean

    Private _IsDragging As Boolean = False

    ''' <summary>
    ''' Screen cursor position captured at MouseDown; together with _DragFormLocation it is the
    ''' fixed origin for each MouseMove offset.
    ''' </summary>
    Private _DragCursorPosition As Point

    Private _DragFormLocation As Point

    Private _IsLicenseChanged As Boolean

    Private _ManualActivationToken As String = String.Empty

#End Region

#Region "Properties"

    ''' <summary>
    '''   Manual activation token to reset.
    ''' </summary>
    Public Property ManualActivationToken As String
        Set(value As String)
            Me._ManualActivationToken = value
        End Set
        Get
            Return Me._ManualActivationToken
        End Get
    End Property

    ''' <summary>
    '''   Gets whether the license was (probably) deactivated online.
    ''' </summary>
    Public ReadOnly Property IsLicenseChanged As Boolean
        Get
            Return Me._IsLicenseChanged
        End Get
    End Property

#End Region

#Region "Constructor and form handlers"

    ''' <summary>
    '''   Constructor
    ''' </summary>
    ''' <param name="owner">Owner object</param>
    Public Sub New(ByRef owner As SoftwareAuthentication)
        MyBase.New()

        Try
            'call the designer's InitializeComponents() method
            InitializeComponent()

            'set the calling object
            Me._owner = owner

            'variables for info messages
            Me.lblMessage.Text = String.Format(Me.lblMessage.Text, Cloud.sourceRequester.ProductName)

            'buttons
            Me.chkAgree.Text = String.Format(Me.chkAgree.Text, Cloud.sourceRequester.ProductName)
        Catch ex As Exception
            ' Construction errors are shown rather than rethrown, so the caller still receives a
            ' form instance.
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    '''   Handles the form loading : populates work controls and visual elements.
    ''' </summary>
    Private Sub DeactivateSoftware_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try

            If Cloud.uiFont IsNot Nothing Then
                Select Case True
                    ' Select Case True runs the first case whose expression is True. Fonts are
                    ' replaced only when the UI font is not the default family. The body font is
                    ' kept at 9 points or more: an 8pt UI font becomes 9, while 11pt stays 11.
                    Case Not Cloud.uiFont.Name.StartsWith(AeroForm.DEFAULT_FONT)
                        Me.Font = New Font(Cloud.uiFont.Name, Math.Max(Cloud.uiFont.Size, 9))
                        Me.lblTitle.Font = New Font(Cloud.uiFont.Name, 15.75)
                        Me.lblSubTitle.Font = New Font(Cloud.uiFont.Name, 15.75)
                        Me.lblSerial.Font = New Font(Cloud.uiFont.Name, 8)
                        ' The serial, auth-code and system labels share the single 8pt Font
                        ' instance created above.
                        Me.lblAuthCode.Font = Me.lblSerial.Font
                        Me.lblSystem.Font = Me.lblSerial.Font
                        ' Recenters the form once the fonts have changed.
                        Me.CenterToScreen()
                    Case Else
                        'all good
                End Select
            End If

            'meta (this is only needed for legacy XP machines)
            Me.lblSerial.Text = Cloud.sourceRequester.SerialNumber
            ' The settings pattern's four captured groups are rejoined with hyphens. If the
            ' pattern does not match, Regex.Replace returns the code unchanged.
            Me.lblAuthCode.Text = System.Text.RegularExpressions.Regex.Replace(Cloud.sourceRequester.AuthenticationCode, My.Settings.EntitlementPattern, "$1-$2-$3-$4")
            Me.lblSystem.Text = Cloud.sourceRequester.SystemName
            ' The progress bar goes into the footer's first cell. It and the support link are
            ' swapped in and out while a deactivation runs.
            Utilities.MoveControlIntoTableLayoutCell(Me.tlpFooter, Me.pgbMain, New TableLayoutPanelCellPosition(0, 0))
            Methods.SetLinkLabel(Me.lnkSupport, My.Resources.ContactSupportLinkLabel, My.Resources.ContactSupportLink)

        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Running this in Finally means the theme is still applied when populating the labels
            ' fails.
            Themes.ApplyTheme(Me,
                              Me.lblHeader,
                              Me.lblTitle,
                              Me.lblSubTitle,
                              New List(Of Label) From {
                                  Me.lblSerial,
                                  Me.lblAuthCode,
                                  Me.lblSystem
                              }
            )
        End Try
    End Sub

    ''' <summary>
    '''   Allows Header dragging:
    ''' </summary>
    Private Sub lblHeader_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseDown
        Try
            ' Screen coordinates are used instead of e.Location, because the label moves with the
            ' form and its local coordinates would shift during the drag.
            Me._IsDragging = True
            Me._DragCursorPosition = Cursor.Position
            Me._DragFormLocation = Me.Location
        Catch ex As Exception
            ' NO OP
        End Try
    End Sub

    Private Sub lblHeader_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseMove
        Try
            If Me._IsDragging Then

                ' Example: pressing at (500,300) with the form at (100,50), then moving to
                ' (520,310), gives a difference of (20,10) and moves the form to (120,60).
                Dim oDragDifference As Point = Point.Subtract(Cursor.Position, New Size(Me._DragCursorPosition))
                Me.Location = Point.Add(Me._DragFormLocation, New Size(oDragDifference))

            End If
        Catch ex As Exception
            ' NO OP
        End Try
    End Sub

    Private Sub lblHeader_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblHeader.MouseUp
        ' Ending the drag here stops later mouse moves over the header from relocating the form.
        Me._IsDragging = False
    End Sub

    Private Sub DeactivateSoftware_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Utilities.DrawFormBorder(e, Me.lblHeader, Me)
    End Sub

    Private Sub cmdClose_Paint(sender As Object, e As PaintEventArgs) Handles cmdClose.Paint
        Utilities.HideThickButtonBorder(Me.cmdClose, e)
    End Sub

    Private Sub cmdDeactivate_Paint(sender As Object, e As PaintEventArgs) Handles cmdDeactivate.Paint
        Try
            ' Static locals are initialized once, on the first paint, so they capture the original
            ' text, including any access-key ampersand, before the disabled branch blanks it.
            Static oActivateText As String = Me.cmdDeactivate.Text
            Static oFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

            Utilities.HideThickButtonBorder(Me.cmdDeactivate, e)
            If Me.cmdDeactivate.Enabled Then
                Me.cmdDeactivate.Text = oActivateText
            Else
                ' The text is cleared so the default disabled rendering draws nothing. The gray
                ' label is then drawn by hand, centered, with ampersands removed, so "&Deactivate"
                ' shows as "Deactivate".
                Me.cmdDeactivate.Text = String.Empty
                Using oPen As New SolidBrush(Color.Gray)
                    e.Graphics.DrawString(oActivateText.Replace("&", String.Empty), Me.cmdDeactivate.Font, oPen, Me.cmdDeactivate.ClientRectangle, oFormat)
                End Using
            End If
        Catch ex As Exception
            ' NO OP
        End Try
    End Sub

#End Region

#Region "Form elements"

    ''' <summary>
    '''   Handles change events for the license/manage agreement.
    ''' </summary>
    Private Sub chkAgree_CheckedChanged(sender As Object, e As EventArgs) Handles chkAgree.CheckedChanged
        Try
            ' The checkbox is the only gate on the Deactivate button here. When checked, the
            ' button gets red-toned colors; when unchecked, it is disabled and grayed.
            If Me.chkAgree.Checked Then
                ' part (f) of the license agreement is now accepted.
                Me.cmdDeactivate.Enabled = True
                Me.cmdDeactivate.FlatAppearance.BorderColor = Color.FromArgb(156, 0, 6)
                Me.cmdDeactivate.BackColor = Color.FromArgb(255, 199, 206)
                Me.cmdDeactivate.ForeColor = Color.FromArgb(156, 0, 6)
            Else
                Me.cmdDeactivate.Enabled = False
                Me.cmdDeactivate.FlatAppearance.BorderColor = Color.DarkGray
                Me.cmdDeactivate.BackColor = Color.LightGray
                Me.cmdDeactivate.ForeColor = Color.Gray
            End If
        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    '''   Takes a screenshot for support when the support link is clicked.
    ''' </summary>
    Private Sub lnkSupport_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSupport.LinkClicked
        ' The confirmation appears only when the screenshot helper reports True. Otherwise nothing
        ' is shown.
        If Utilities.TakeScreenShot(Me, Me.lblSystem) Then
            ' if we are required to attach a technical artifact, create a screenshot and attach it.
            Utilities.ShowMessage(Me,
                                  My.Resources.ActivationScreenshotSuccess,
                                  Me.Text,
                                  MessageBoxButtons.OK,
                                  MessageBoxIcon.Information
            )
        End If
    End Sub

    ''' <summary>
    '''   Starts the asych deactivation process.
    ''' </summary>
    Private Sub cmdDeactivate_Click(sender As Object, e As EventArgs) Handles cmdDeactivate.Click
        Try
            'initialize
            If Me._owner IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Me._owner.ActivationID) Then
                ' All good
            Else
                Utilities.ShowMessage(Me, My.Resources.MissingLicenseOrProduct, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' perform the remote request
            Me.Cursor = Cursors.WaitCursor
            ' Assigning the WithEvents field connects the Handles clauses below, so a lazily
            ' created worker still raises DoWork and RunWorkerCompleted here.
            If Me.oAsyncRequestWorker Is Nothing Then Me.oAsyncRequestWorker = New BackgroundWorker
            ' The controls are locked only after the start call succeeds. If RunWorkerAsync
            ' throws, for example because the worker is already busy, the catch restores the
            ' cursor and leaves the controls as they were.
            Me.oAsyncRequestWorker.RunWorkerAsync(Me._owner.ActivationID)
            Me._IsDeactivating = True
            Me.lnkSupport.Hide()
            Me.pgbMain.Show()
            Me.cmdDeactivate.Enabled = False
            Me.cmdClose.Enabled = False
        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    '''   Asych's deactivation logic
    ''' </summary>
    Private Sub oAsyncRequestWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles oAsyncRequestWorker.DoWork
        Try

            'if the caller didn't pass anything, simply fail.
            Dim oActivationId As String = Nothing
            ' A missing argument yields False, which the completion handler reports as a generic
            ' failure.
            If e.Argument IsNot Nothing Then
                oActivationId = CType(e.Argument, String)
                ' NOTE: For the remote API the activation ID should have been encrypted using the remote server's PUBLIC key (i.e., restricts the use of the server's PRIVATE key to decrypt).
                Dim oResp As HttpResponseMessage
                Using oClient As New HttpClient
                    Dim oItem As APIStringItem
                    Cloud.InitializeWebClient(oClient)
                    ' The ID is encrypted with the public key from settings, then wrapped in an
                    ' APIStringItem and sent as a Create request.
                    oItem = New APIStringItem(Utilities.oRSA.Encrypt(oActivationId, My.Settings.ApiPublicKey))
                    oResp = Cloud.MakeWebRequest(oClient, Cloud.WebRequestType.Create, My.Resources.URIDiscontinueLicense, oItem)
                End Using
                ' Only the success flag of the status code is returned; the response body is not
                ' read.
                e.Result = oResp.IsSuccessStatusCode
            Else
                e.Result = False
            End If
        Catch ex As Exception
            ' The exception is returned as the Result instead of being rethrown, so the completion
            ' handler can tell it apart by type.
            e.Result = ex
        End Try
    End Sub

    ''' <summary>
    '''   Handles the Aysch data logic when complete.
    ''' </summary>
    Private Sub oAsyncRequestWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles oAsyncRequestWorker.RunWorkerCompleted
        Try
            Me._IsDeactivating = False

            ' handle the completed event
            If e.Result IsNot Nothing Then
                ' Cases are tested in order. A True Boolean means success. An Exception shows its
                ' own message. Anything else, including False, shows the generic failure text. A
                ' Nothing result shows nothing.
                Select Case True
                    Case (TypeOf e.Result Is Boolean) AndAlso CBool(e.Result)
                        Me._owner.ResetActivationFile()

                        ' Abort tells the caller that the license was discontinued. Exit Try jumps
                        ' to Finally, which then skips re-enabling the controls.
                        Me.DialogResult = DialogResult.Abort
                        Exit Try
                    Case TypeOf e.Result Is Exception
                        Utilities.ShowMessage(Me, CType(e.Result, Exception).Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case Else
                        Utilities.ShowMessage(Me, My.Resources.TransferLicenseFailedMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            End If
        Catch ex As Exception
            Utilities.ShowMessage(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            'control enablement
            If Me.DialogResult <> DialogResult.Abort Then
                ' at this time, the user is still entitled to use OUR product (i.e., a denial or transfer is required).
                Me.cmdDeactivate.Enabled = True
                Me.cmdClose.Enabled = True
                Me.pgbMain.Hide()
                Me.lnkSupport.Show()
                Me.Cursor = Cursors.Default
            End If

        End Try
    End Sub

End Class
