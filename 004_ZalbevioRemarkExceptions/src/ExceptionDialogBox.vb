Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions

''' <summary>
''' Modal error dialog over a list of exceptions, paged one at a time by iMessageCursor; form height
''' grows to fit the message.
''' </summary>
Public Class ExceptionDialogBox
#Region "Variables"
    Private oExceptions As List(Of ExceptionEx)
    Private oApplication As ConsumerDetails
    Private iMessageCursor As Integer
    Private _initialMessageHeight As Integer
    Private _initialPanelHeights As Integer
    Private _customFont As Boolean
#End Region

#Region "Windows Procedures"
    Public Sub New(Exceptions As List(Of ExceptionEx), ApplicationDetails As ConsumerDetails)
        InitializeComponent()

        oExceptions = Exceptions
        oApplication = ApplicationDetails

        ' Width is pinned and a height of 0 leaves it unlimited, so a long message wraps and grows
        ' downward instead of widening the form.
        lblMessage.MaximumSize = New Size(lblMessage.Width, 0)
        ' Baselines are taken before any text is loaded; CalculateFormSize measures growth against
        ' them, so they must stay after InitializeComponent and before Load.
        _initialMessageHeight = lblMessage.Height
        _initialPanelHeights = tlpHeader.Height + tlpBody.Height + tlpFooter.Height + tlpWindows.Height
    End Sub

    Private Sub ExceptionDialogBox_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = oApplication.AssemblyInfo.ProductName & " " & oApplication.AssemblyInfo.Version.ToString

            lblWindowsUser.Text = If(IsWindowsAdministrator(), My.Resources.LabelAdmin, My.Resources.LabelUser)

            lblOS.Text = String.Format(My.Resources.SystemInfo, My.Computer.Info.OSFullName.Trim() & " (" _
                                       & If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit") & ")", Environment.Version.ToString())

            ' Only Windows 8 swaps the icon; every other OS keeps the designer image.
            If My.Computer.Info.OSFullName.Contains("Windows 8") Then
                lblWindowsIcon.Image = Me.imlWindows.Images("WIN8")
            End If

            tipSupport.SetToolTip(cmdSupport, My.Resources.SupportTooltip)

            'If multiple exceptions occured, set up the navigation panel, and load the latest
            If Me.oExceptions.Count > 1 Then
                Me.lblMessageCursor.Visible = True
                Me.lblPrevious.Visible = True
                Me.lblNext.Visible = True
            End If
            ' iMessageCursor is still 0 here, so index 0 is shown first.
            LoadExceptionDetails(Me.iMessageCursor)

            'Adjust fonts for custom font cultures
            AdjustCustomFontControls(New Control() {lblTitle}, FontStyle.Regular, 3.25)
            AdjustCustomFontControls(New Control() {lblMessage}, FontStyle.Bold, 0.75)
            AdjustCustomFontControls(New Control() {lblMessageCursor}, FontStyle.Bold, 0)
            AdjustCustomFontControls(New Control() {lblSourceLabel, lblMethodLabel}, FontStyle.Bold, 0.75)
            AdjustCustomFontControls(New Control() {lblSource, lblMethod}, FontStyle.Regular, 0.75)

            'Set OK as the default button
            cmdOK.NotifyDefault(True)
        Catch ex As Exception
            ' Shows the first exception's message when there is one, and the load error only when
            ' the list is empty.
            MessageBox.Show(If(Me.oExceptions.Count > 0, Me.oExceptions(0).Message, ex.Message), Me.Text _
                            , MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' In Finally so the form is still sized and centred when loading fails partway.
            Me.CalculateFormSize() 'Set the position and size of the form dynamically
        End Try
    End Sub

    Private Sub ExceptionDialogBox_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.CalculateFormSize()
        Me.cmdOK.Focus()
    End Sub

    Private Sub LoadExceptionDetails(ByVal iIndex As Integer)
        Try
            'Number of exceptions, taken on the first call
            Static iCount As Integer = oExceptions.Count

            'Validate index
            If iIndex < 0 OrElse iIndex >= iCount Then
                ' Out-of-range indexes are ignored and the cursor is left unchanged, so Next on
                ' the last item or Previous on the first does nothing.
                Return
            End If

            Dim oEx As ExceptionEx = oExceptions(iIndex)

            'Update the global message cursor
            iMessageCursor = iIndex

            'Populate the UI with the exception details
            lblMessageCursor.Text = String.Format(My.Resources.LabelMessageCursor, CStr(iIndex + 1), CStr(iCount))
            lblNext.Enabled = (iMessageCursor + 1) < iCount
            lblPrevious.Enabled = iMessageCursor > 0

            lblMessage.Text = oEx.Message
            lblSource.Text = oEx.ClassName
            ' The line suffix appears only when LineNumber is positive.
            lblMethod.Text = oEx.Method & If(oEx.LineNumber > 0, " (" & My.Resources.LabelLine & ": " & oEx.LineNumber & ")", String.Empty)

            'If the exception is not for an internal class, open in IDE
            If oEx.IsInternal = False Then
                IDE.HighlightException(oEx)
                'Ensure the activation working on Windows 8
                Me.Activate()
            End If
        Catch 'Do not raise exceptions here to prevent reentry into this routine
        End Try
    End Sub

    Private Function IsWindowsAdministrator() As Boolean
        Try
            'Attempt user validation with windows account
            My.User.InitializeWithWindowsUser()

            'Check if the user belong in administrator role if authenticated
            Return My.User.IsAuthenticated AndAlso My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)
        Catch ex As Exception
            ' Any failure to query the account is reported as a standard user.
            Return False
        End Try
    End Function

    Private Sub InitiateSupportEmail()
        Try
            'Set the default position and location of the form
            Dim oPoint As New Point(Me.Left, Me.Top)

            'Declare a method-level variables
            Dim oHighlights As New Dictionary(Of String, Boolean)
            Dim oSize As New System.Drawing.Size(Me.Width, Me.Height)
            Dim oMatches As MatchCollection
            Dim oBuilder As New System.Text.StringBuilder

            'Change cursor to Indicate Wait
            Me.Cursor = Cursors.WaitCursor

            'Create the body of the email
            oBuilder.AppendLine(My.Resources.ExceptionDetailsTitle)
            ' Needs at least one exception; an empty list throws here and ends in the clipboard
            ' error box.
            oBuilder.AppendLine(Me.oExceptions(0).Message)
            oBuilder.AppendLine()
            For Each ex In Me.oExceptions
                oBuilder.AppendLine(ex.ToString(True))
                oBuilder.AppendLine()
            Next

            oBuilder.AppendLine(My.Resources.SoftwareDetailsTitle)
            oBuilder.AppendLine(Me.Text)
            oBuilder.AppendLine(String.Format(My.Resources.SerialNumberData, Me.oApplication.SoftwareLicense.SerialNumber))
            oBuilder.AppendLine(String.Format(My.Resources.AuthenticationCodeData, Me.oApplication.SoftwareLicense.AuthenticationCode))
            oBuilder.AppendLine()

            oBuilder.AppendLine(My.Resources.EnvironmentDetailsTitle)
            oBuilder.AppendLine(Me.lblWindowsUser.Text)
            oBuilder.AppendLine(Me.lblOS.Text)
            oBuilder.AppendLine()
            oBuilder.AppendLine(My.Resources.InstalledFrameworkTitle)
            oBuilder.AppendLine(SoftwareDetection.GetInstalledDotNetFrameworks())

            oBuilder.AppendLine(My.Resources.InstalledAntivirusTitle)
            oBuilder.AppendLine(SoftwareDetection.GetInstalledAntivirus())

            'Put the entire application dialog as an image inside the clipboard
            Dim bmpImage As New Bitmap(Me.Width, Me.Height)
            ' Copies screen pixels at the form's location, so any window overlapping the dialog is
            ' captured as well.
            Using g As Graphics = Graphics.FromImage(bmpImage)
                g.CopyFromScreen(Me.Location, New Point(0, 0), Me.Size)
            End Using
            My.Computer.Clipboard.Clear()
            ' Must come before the RichTextBox Paste, which reads this image back off the
            ' clipboard.
            My.Computer.Clipboard.SetImage(bmpImage)

            'Temporarily create a RichTextBox and paste the image into it, then append the text after it
            'This allows the content of the its Rtf to applied to the email body preserving the image size
            Using txt As New RichTextBox
                ' Puts the image first in the document, ahead of the report text appended below.
                txt.Paste()
                txt.AppendText(vbNewLine & vbNewLine)
                txt.AppendText(oBuilder.ToString())

                'Set the font to be consistent with the office email style to avoid spell check errors
                txt.Font = New Font("Calibri", 10)

                'Add highlights
                oHighlights(My.Resources.ExceptionDetailsTitle) = True
                oHighlights(My.Resources.SoftwareDetailsTitle) = True
                oHighlights(My.Resources.EnvironmentDetailsTitle) = True
                oHighlights(My.Resources.InstalledFrameworkTitle) = True
                oHighlights(My.Resources.InstalledAntivirusTitle) = True

                oHighlights(My.Resources.LabelSource) = False
                oHighlights(My.Resources.LabelMethod) = False
                oHighlights(My.Resources.LabelLine) = False
                ' Formatting with an empty value leaves just the label text, so only the label
                ' part is matched and bolded.
                oHighlights(String.Format(My.Resources.SerialNumberData, "")) = False
                oHighlights(String.Format(My.Resources.AuthenticationCodeData, "")) = False
                oHighlights(String.Format(My.Resources.LicenseKeyData, "")) = False

                For Each key As String In oHighlights.Keys
                    ' Keys are used as regex patterns, so resource text with regex metacharacters
                    ' is matched as a pattern, not literally.
                    oMatches = Regex.Matches(txt.Text, key)
                    For Each oMatch As Match In oMatches
                        'Adjust the text selection and formatting
                        txt.Select(oMatch.Index, oMatch.Length)
                        ' True keys are titles and get colour plus bold; False keys are bolded
                        ' only.
                        If oHighlights(key) Then txt.SelectionColor = Color.FromArgb(46, 117, 181)
                        txt.SelectionFont = New Font(txt.Font.Name, txt.Font.Size, System.Drawing.FontStyle.Bold)
                    Next
                Next

                'Select all and to put the image and text content to the clipboard
                txt.SelectAll()
                ' Replaces the screenshot on the clipboard with rich text holding both the image
                ' and the report.
                txt.Copy()
            End Using
            bmpImage.Dispose()

            If MessageBox.Show(String.Format(My.Resources.SupportPrompt, vbNewLine & vbNewLine, vbNewLine & vbNewLine) _
                               , My.Resources.SupportPromptTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                Try
                    ' Me.Text, set in Load to product name and version, becomes part of the
                    ' subject.
                    Process.Start("mailto:support@vendor.example?subject=" & String.Format(My.Resources.SupportSubject, Me.Text))
                Catch ex As Exception
                    ' Caught separately so a mail failure still leaves the report on the
                    ' clipboard.
                    MessageBox.Show(ex.Message, My.Resources.EmailErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.ClipboardErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            'Restore cursor back to the default
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "UI Manipulations"
    Private Sub CalculateFormSize()
        Dim iTotalPanelHeight As Integer = tlpHeader.Height + tlpBody.Height + tlpFooter.Height + tlpWindows.Height
        ' Example: message 20 to 68 (+48) and panels 400 to 410 (+10) give a delta of 58. A
        ' negative delta leaves the height as it is, so the form only ever grows.
        Dim iHeightDelta As Integer = lblMessage.Height - _initialMessageHeight + (iTotalPanelHeight - _initialPanelHeights)

        'This calculates the size of the form to make the label control dynamically grow or shrink to fit all the message
        If iHeightDelta > 0 Then
            Me.Height += iHeightDelta
            _initialMessageHeight = lblMessage.Height
            _initialPanelHeights = tlpHeader.Height + tlpBody.Height + tlpFooter.Height + tlpWindows.Height
        End If
        Me.CenterToScreen()
    End Sub

    Private Sub lblNext_Click(sender As Object, e As EventArgs) Handles lblNext.Click
        LoadExceptionDetails(iMessageCursor + 1)
    End Sub

    Private Sub lblPrevious_Click(sender As Object, e As EventArgs) Handles lblPrevious.Click
        LoadExceptionDetails(iMessageCursor - 1)
    End Sub

    Private Sub cmdSupport_Click(sender As Object, e As EventArgs) Handles cmdSupport.Click
        InitiateSupportEmail()
    End Sub

    Private Sub lblTranslate_Click(sender As Object, e As EventArgs) Handles lblTranslate.Click
        Try
            ' Newlines become spaces so the message stays on one query line.
            Diagnostics.Process.Start(New ProcessStartInfo With {
                                  .FileName = "http://translate.google.com/#auto/en/" & Uri.EscapeDataString(lblTitle.Text & Space(1) & lblMessage.Text.Replace(vbCrLf, Space(1))),
                                  .WindowStyle = ProcessWindowStyle.Normal
                              })
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ExceptionDialogBox_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        ' Any change to the form's Font, including one applied from resources during
        ' InitializeComponent, marks the culture as custom.
        _customFont = True
    End Sub

    ''' <summary>
    ''' Does nothing unless the form's font was changed. Any error is swallowed, which can leave
    ''' some controls adjusted and others not.
    ''' </summary>
    Public Sub AdjustCustomFontControls(ByRef controls() As Control, Optional fontStyle As FontStyle = FontStyle.Bold, Optional fontSizeDelta As Single = 0)
        Try
            'If culture is not custom, do nothing
            If _customFont = False Then Exit Sub

            'Replace custom font with the regular dialog font keeping the same font size and style
            'If the font size delta is specified, increment the font size accordingly to balance the larger Asian font.
            For Each ctrl As Control In controls
                ' Get the control's type
                Dim ctrlType As Type = ctrl.GetType()

                ' Look through its properties for those of type Font
                Dim CtrlProps() As Reflection.PropertyInfo = ctrlType.GetProperties()

                For Each curProp As Reflection.PropertyInfo In CtrlProps
                    ' Every Font-typed property on the control is replaced, not only Font.
                    If curProp.PropertyType Is GetType(Font) Then

                        If fontSizeDelta = 0 Then
                            ' When the combined style is not available in the family, the control
                            ' keeps its current font.
                            If Me.Font.FontFamily.IsStyleAvailable(fontStyle Or Me.Font.Style) Then
                                curProp.SetValue(ctrl, New Font(Me.Font, fontStyle Or Me.Font.Style), Nothing)
                            End If
                        Else
                            Try
                                'Apply the dialog font with the adjusted size
                                If Me.Font.FontFamily.IsStyleAvailable(fontStyle Or Me.Font.Style) Then
                                    ' Example: a 9pt dialog font with delta 3.25 gives the title
                                    ' 12.25pt.
                                    curProp.SetValue(ctrl, New Font(Me.Font.Name, Me.Font.Size + fontSizeDelta, fontStyle Or Me.Font.Style), Nothing)
                                End If
                            Catch ex As Exception
                                'Falls back to the same font size
                                If Me.Font.FontFamily.IsStyleAvailable(fontStyle Or Me.Font.Style) Then
                                    ' Falls back to the dialog font's size if the adjusted size
                                    ' could not be created.
                                    curProp.SetValue(ctrl, New Font(Me.Font, fontStyle Or Me.Font.Style), Nothing)
                                End If
                            End Try
                        End If
                    End If
                Next
            Next
        Catch
        End Try
    End Sub
#End Region
End Class
