Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text.RegularExpressions

''' <summary>
''' This dialog shows the entries of ExceptionMessages one at a time and can copy a screenshot and
''' the stack trace to the clipboard for support.
''' </summary>
Public Class frmExceptionDialog

    Private sAppName As String

    ' Exception data being displayed.
    Private oExceptionMessages As New List(Of String)

    ''' <summary>
    ''' This text is appended below the screenshot when the support link is used.
    ''' </summary>
    Private sStackTrace As String

    ' The method in which the error occurred.
    Private oMethod As System.Reflection.MethodBase

    ' The current index in the list of error messages.
    Private iCurrentExceptionIndex As Integer

#Region " Custom Events "

    ''' <summary>
    ''' Event that is raised when Button (2) is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Button2Click()

    ''' <summary>
    ''' Event that is raised when Button (3) is clicked.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Button3Click()

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns or sets the method in which the error occurred. Use this property to
    ''' programatically set the current procedure in which the error occurred.
    ''' </summary>
    ''' <value> A System.Reflection.MethodBase value representing the current procedure.</value>
    Public Property Method() As System.Reflection.MethodBase
        Get
            Return oMethod
        End Get
        Set(ByVal value As System.Reflection.MethodBase)
            oMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a List(Of String) containing a collection of formatted Exception messages
    ''' representing any nested Exceptions thrown. Also used to assign any formatted exception
    ''' messages.
    ''' </summary>
    ''' <value> A List(Of String) containing a collection of formatted Exception messages.
    ''' </value>
    Public Property ExceptionMessages() As List(Of String)
        Get
            Return oExceptionMessages
        End Get
        Set(ByVal value As List(Of String))
            ' Assigning Nothing makes Load show the "cannot be completed" message box instead of
            ' the dialog contents.
            oExceptionMessages = value
        End Set
    End Property

    Public Property StackTrace() As String
        Get
            Return sStackTrace
        End Get
        Set(ByVal value As String)
            sStackTrace = value
        End Set
    End Property

#End Region

#Region " Win32 API "

    ''' <summary>
    ''' Win32 structure representing a RECT.
    ''' </summary>
    ''' <remarks></remarks>
    Private Structure RECT
        Public Left As Long
        Public Top As Long
        Public Right As Long
        Public Bottom As Long
    End Structure

    ''' <summary>
    ''' Win32 API function used to return the size and coordinate of the supplied form.
    ''' </summary>
    ''' <param name="hwnd">A handle to the window.</param>
    ''' <param name="lpRect">A RECT structure that contains the size and coordinate information.</param>
    ''' <returns>A Long value returned by the Win32 API call.</returns>
    ''' <remarks></remarks>
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Long, ByVal lpRect As RECT) As Long

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns whether the current user has administrative permissions.
    ''' </summary>
    ''' <returns>A Boolean value representing whether the current user has administrative permissions.</returns>
    ''' <remarks></remarks>
    Public Function IsWindowsAdministrator() As Boolean
        ' Any failure while reading the Windows identity counts as not administrator, so the
        ' warning is shown.
        Try

            ' Change our user's principal to the same as the Windows principal.
            My.User.InitializeWithWindowsUser()

            ' Verify that the user has administrative privileges.
            Return My.User.IsAuthenticated AndAlso My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)

        Catch ex As Exception

            ' Default to false.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' lblVersion is cleared so the copied heading carries no version text unless the caller sets
    ''' it after construction.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lblVersion.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Loads the form. Determines whether the current user has administrative permissions.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub ExceptionDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ExceptionMessages and StackTrace must be assigned before the form loads. The arrow
        ' visibility is decided once here from the list size, and the first message shown is index
        ' 0.
        Try

            ' Get the list size.
            Dim iListSize As Integer = oExceptionMessages.Count

            ' Assign if we are operating on administrator mode.
            Dim bIsAdmin As Boolean = Me.IsWindowsAdministrator

            ' Display the administrator icon if we are not running as administrator.
            lblAdminIcon.Visible = Not bIsAdmin
            lblAdmin.Visible = Not bIsAdmin

            ' Assign a tooltip for the clipboard link.
            tipSupport.SetToolTip(lnkClipboard, lnkClipboard.AccessibleDescription)

            ' Toggle the navigation links if required.
            cmdPreviousError.Visible = (iListSize > 1)
            ' The arrows appear only when there is more than one message. A single message or an
            ' empty list shows neither.
            cmdNextError.Visible = (iListSize > 1)

            ' Display the message.
            DisplayMessage(iCurrentExceptionIndex)

            ' Restore cursor.
            Me.Cursor = Cursors.Default

        Catch ex As Exception

            ' Display the exception message.
            MsgBox("Operation cannot be completed. An error occurred attempting to display the error details.", _
                   MsgBoxStyle.Critical, "Application Error")

        End Try

    End Sub

    ''' <summary>
    ''' Displays the specified message detail.
    ''' </summary>
    ''' <param name="iMessageIndex">An Integer specifing the message index to display.</param>
    ''' <remarks></remarks>
    Private Sub DisplayMessage(ByVal iMessageIndex As Integer)
        ' On any error a message box is shown, and the form keeps its previous layout and size.
        Try

            ' Get the list size.
            Dim iListSize As Integer = oExceptionMessages.Count

            ' The minimum available height.
            Dim iMinimumHeight As Integer = 115

            ' The current required height.
            Dim iRequiredHeight As Integer

            ' Assign the current message index.
            iCurrentExceptionIndex = iMessageIndex

            ' Modify the detail interface control positions if required.
            lblDetails.Top = lblMessage.Top + lblMessage.Height + 5

            ' Check to see if we have the exception message information.
            If String.IsNullOrEmpty(lblMessage.Text) Then

                ' No message to display, display default application error.
                lblMessage.Text = "An unknown error has occurred."

            End If

            ' Display the current error details.
            If (iMessageIndex < iListSize) Then

                ' Display the error details.
                lblDetails.Text = oExceptionMessages.Item(iMessageIndex).ToString
                ' Visibility is set again here because an earlier call with an index past the end
                ' may have hidden the label.
                lblDetails.Visible = True

            Else

                ' Hide the details label.
                lblDetails.Visible = False

                ' Change to default height.
                iMinimumHeight = 115

            End If

            ' Change the base details label.
            If (iListSize > 1) Then
                ' The index is zero based, so index 1 of 3 messages reads "Message 2 of 3 - ...".
                lblDetails.Text = "Message " & (iCurrentExceptionIndex + 1).ToString & " of " & iListSize.ToString & " - " & lblDetails.Text
            End If

            ' Change the form's height based on the size of the details label.

            ' First change the exception panel's height.
            iRequiredHeight = lblDetails.Top + lblDetails.Height
            ' The minimum of 115 keeps the 48-pixel icon at top 12 and the arrow buttons, which
            ' end at 88, inside the panel when the details text is short.
            If (iRequiredHeight < iMinimumHeight) Then
                iRequiredHeight = iMinimumHeight
            End If
            ' The form height is then derived from this. A 115 panel plus the 21 navigation panel
            ' plus 68 gives a height of 204.
            pnlException.Height = iRequiredHeight

            ' Change the state of the buttons.
            If (cmdPreviousError.Visible) Then
                ' Disabling the arrows at either end keeps the click handlers' plus and minus one
                ' within the list.
                cmdPreviousError.Enabled = (iCurrentExceptionIndex > 0)
                cmdNextError.Enabled = ((iCurrentExceptionIndex + 1) < iListSize)
            End If

            ' Now change the main height.
            Me.Height = pnlException.Height + pnlNavigation.Height + 68

            ' Center on screen.
            Me.CenterToScreen()

        Catch ex As Exception

            ' Display the exception message.
            MsgBox("Operation cannot be completed. An error occurred attempting to display the error details.", _
                   MsgBoxStyle.Critical, "Application Error")

        End Try
    End Sub

    ''' <summary>
    ''' Views the next exception (if any) in the list when the > Button is clicked.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub cmdNextError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNextError.Click

        ' Display the message.
        DisplayMessage(iCurrentExceptionIndex + 1)

    End Sub

    ''' <summary>
    ''' Views the previous exception (if any) in the list when the < Button is clicked.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub cmdPreviousError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreviousError.Click

        ' Display the message.
        DisplayMessage(iCurrentExceptionIndex - 1)

    End Sub

    ''' <summary>
    ''' Takes a screenshot of this form and copies it to the clipboard and also copies the error log,
    ''' so the user can paste this into an email.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub lnkClipboard_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkClipboard.LinkClicked
        ' The clipboard is used twice here. First it carries the screenshot into rtbSupport
        ' through Paste, then SelectAll and Copy replace it with the combined image and text.
        ' Moving the Paste before SetImage, or the Copy before the formatting, loses one of the
        ' two.
        Try

            ' The form point location.
            Dim oFormPoint As New Point(Me.Left, Me.Top)

            ' The form size location.
            Dim oFormSize As New Size(Me.Width, Me.Height)

            ' The parsing terms list.
            Dim oParsingTerms As New List(Of String)

            ' The required font.
            Dim oFont As Font = rtbSupport.Font

            ' Change the mouse cursor to a wait cursor.
            Me.Cursor = Cursors.WaitCursor

            ' Create a bitmap object the size of the form.
            Dim bmpCapture As New Bitmap(oFormSize.Width, oFormSize.Height)

            ' Create a graphics object from the bitmap.
            Using oGraphicsCapture As Graphics = Graphics.FromImage(bmpCapture)

                ' Copy the current screen into the bitmap object.
                oGraphicsCapture.CopyFromScreen(Me.Location, New Point(0, 0), oFormSize)

            End Using

            ' Clear the clipboard.
            Clipboard.Clear()

            ' Place the screen capture onto the clipboard.
            Clipboard.SetImage(bmpCapture)

            ' Clear the rich text support box.
            rtbSupport.Clear()

            ' Format the propr message.
            If Not String.IsNullOrEmpty(sStackTrace) Then
                ' Trim drops the leading space when lblVersion is empty, so the heading reads
                ' "Application Exception Error Stack Trace" with no double space. With no stack
                ' trace, the box ends up holding only the screenshot.
                rtbSupport.Text = vbNewLine & vbNewLine & Me.Text & " " & (Me.lblVersion.Text & " Error Stack Trace").Trim & vbNewLine & vbNewLine & sStackTrace
            End If

            ' Use the rich text support box to paste the form screenshot
            ' as well as the exception messages and translate these into a bitmap image.
            ' We do this to avoid having to include any imaging libraries and also using
            ' other 3rd party support libraries.
            rtbSupport.Paste()

            ' Add strings for searching and parsing.
            oParsingTerms.Add("Source: ")
            ' These terms are passed to Regex.Matches as patterns. They contain no regex
            ' metacharacters, so they match literally; any new term with such characters needs
            ' Regex.Escape.
            oParsingTerms.Add("Method: ")
            oParsingTerms.Add("Line: ")

            ' Suspend the layout.
            rtbSupport.SuspendLayout()

            ' Iterate through parsing terms.
            For Each sTerm As String In oParsingTerms

                ' Locate the searching terms within the rich text support box.
                Dim oMatches As MatchCollection = Regex.Matches(rtbSupport.Text, sTerm)

                ' Iterate through the located text.
                For Each oMatch As Match In oMatches

                    ' Select the text
                    rtbSupport.Select(oMatch.Index, oMatch.Length)

                    ' Bold the selected tex.
                    rtbSupport.SelectionColor = Color.SlateGray
                    ' The font is built from the one captured before the capture began, so each
                    ' bolded term keeps the box's face and size.
                    rtbSupport.SelectionFont = New Font(oFont.Name, oFont.Size, FontStyle.Bold)

                Next

            Next

            ' Resume the layout.
            rtbSupport.ResumeLayout()

            ' Select all the text within the rich text support box.
            rtbSupport.SelectAll()

            ' Copy the text to the clipboard.
            rtbSupport.Copy()

            bmpCapture.Dispose()

            ' Ask the administrator if they wish to send support an email.
            If MessageBox.Show("All necessary support details for this error message have been copied to your Windows clipboard. Please paste (CTRL+V) this information into a document or directly into an email message and then email it to support." & vbNewLine & vbNewLine & _
                               "Note that the Windows clipboard can only maintain one copied item at a time, so you must paste the current item before copying additional items." & vbNewLine & vbNewLine & _
                               "Would you like to email support now?", "Clipboard - Support Details", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) = Windows.Forms.DialogResult.Yes Then

                ' We must now create an email to support.
                Try

                    ' Build our email subject.
                    Dim sSubject As String = Me.Text & " Support Issue"

                    ' Open a mailing client with support's email address and subject already filled in.
                    Process.Start("mailto:support@support.example?subject=" & sSubject)

                Catch oEmailEx As Exception

                    ' Unable to launch the default email client.
                    MessageBox.Show("An error occurred attempting to launch your default email application." & vbNewLine & vbNewLine & _
                                    oEmailEx.Message, "Email Support", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

            End If

        Catch ex As Exception

            ' Display the exception message.
            MessageBox.Show("An error occurred attempting to place the screen shot onto the clipboard.", "Clipboard", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' This balances the SuspendLayout above when the failure happened inside the
            ' formatting loop.
            rtbSupport.ResumeLayout()

        Finally

            ' Restore cursor.
            Me.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Button 2 was clicked.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub cmdButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdButton2.Click
        ' Button 2 is hidden by the designer and has no DialogResult, so clicking it raises the
        ' event and leaves the dialog open.
        RaiseEvent Button2Click()
    End Sub

    ''' <summary>
    ''' Button 3 was clicked.
    ''' </summary>
    ''' <param name="sender">The object that invoked the event call.</param>
    ''' <param name="e">The arguments passed to the event.</param>
    ''' <remarks></remarks>
    Private Sub cmdButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdButton3.Click
        ' Button 3 is hidden by the designer and has no DialogResult, so clicking it raises the
        ' event and leaves the dialog open.
        RaiseEvent Button3Click()
    End Sub

#End Region

End Class
