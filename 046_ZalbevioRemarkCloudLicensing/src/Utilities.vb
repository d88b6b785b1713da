Imports Zalbevio.Remark.Crypto
Imports System.Web.HttpUtility
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Text
Imports Zalbevio.Remark.Cloud.Common
''' <summary>
''' The context which specifies how activation files should be processed/encoded.
''' </summary>
Public Enum ActivationFileVersion
    ''' <summary>
    ''' The activation file was encoded as a standard base 64 String.
    ''' </summary>
    None = 0
End Enum

Public Structure AeroMargins
    Public left As Integer
    Public right As Integer
    Public top As Integer
    Public bottom As Integer
End Structure

''' <summary>
''' Holds a series of common utility methods which are used throughout the application.
''' </summary>
Friend Module Utilities

#Region "Constants"

    Public Const RSA_KEY_SIZE As Integer = 2048
    Friend Const _FormBorderWidth As Integer = 1

#End Region

#Region "Declarations"

	''' <summary>
	''' Represents the underlying <see cref="RSA"/> to be used when encrypting/decrypting activation files.
	''' </summary>
	Friend oRSA As RSA = InstantiateRSA(My.Application.Info.AssemblyName, My.Settings.Containers)

#End Region

#Region "DllImports"

	Private Declare Auto Function GetVolumeInformation Lib "kernel32.dll" (ByVal drive As String, <Out> Optional ByVal volumeName As StringBuilder = Nothing, Optional ByVal volumeNameBufferLength As Integer = 0, <Out> Optional ByRef volumeSerialNumber As Integer = 0, <Out> Optional ByRef maxFileNameLength As Integer = 0, <Out> Optional ByRef fileSystemFlags As Integer = 0, <Out> Optional ByVal fileSystemName As StringBuilder = Nothing, Optional ByVal fileSystemNameBufferLength As Integer = 0) As Boolean

	Private Declare Unicode Function NetRemoteTOD Lib "netapi32" (<MarshalAs(UnmanagedType.LPWStr)> ByVal ServerName As String, ByRef BufferPtr As IntPtr) As Integer

	Private Declare Function NetApiBufferFree Lib "netapi32" (ByVal Buffer As IntPtr) As Integer

#End Region

#Region "Structures"

	''' <summary>
	''' Sequential layout must match the field order of the buffer NetRemoteTOD returns; reordering
	''' or retyping these twelve 32-bit fields shifts every value read.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)>
	Private Structure TimeOfDayData
		Public ElapsedTime As Integer

		Public Milliseconds As Integer

		Public Hours As Integer

		Public Minutes As Integer

		Public Seconds As Integer

		Public Hundreds As Integer

		Public TimeZone As Integer

		Public Interval As Integer

		Public Day As Integer

		Public Month As Integer

		Public Year As Integer

		Public Weekday As Integer

	End Structure


#End Region

	''' <summary>
	''' Hides the thick button border for the provided <see cref="Button"/> control.
	''' </summary>
	''' <param name="button">The button to hide the thick border for.</param>
	''' <param name="e">The <see cref="PaintEventArgs"/> to used to modify the visibility of the thick border.</param>
	Friend Sub HideThickButtonBorder(ByVal button As Button, ByVal e As PaintEventArgs)
        If button Is Nothing Then
            Return
        End If

        Using p As New Pen(button.BackColor)
            ' Inset by one pixel and three pixels narrower and shorter than the button, drawn in
            ' the back color to cover the border.
            e.Graphics.DrawRectangle(p, _FormBorderWidth, _FormBorderWidth, button.Width - (_FormBorderWidth * 3), button.Height - (_FormBorderWidth * 3))
        End Using
    End Sub
    Friend _FormBorderColor As Color = Color.DarkGray
    Friend Sub RenderButtonText(button As Button, e As PaintEventArgs)
        Dim Original As String = String.Empty
        Try

            If button Is Nothing Then
                Return
            End If
            ' Static, so one StringFormat is shared by all buttons and calls.
            Static oFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

            ' The first paint stores the text in Tag; from then on Tag, not Text, is the source,
            ' so later text changes must update Tag.
            If button.Tag Is Nothing Then
                button.Tag = button.Text
            End If

            Original = CType(button.Tag, String)
            If button.Enabled Then
                button.Text = Original
                Return
            End If

            ' Text is cleared so the default painting draws nothing, and the stored text is drawn
            ' in the theme's disabled color, with Common.ClipboardData removed.
            button.Text = String.Empty
            Using sb As New SolidBrush(GetDisabledButtonTextColor(Theme))
                e.Graphics.DrawString(Original.Replace(Common.ClipboardData, String.Empty), button.Font, sb, button.ClientRectangle, oFormat)
            End Using
        Catch ex As Exception
            ' Restores the stored text if drawing failed after Text was cleared.
            If Not String.IsNullOrWhiteSpace(Original) Then
                button.Text = Original
            End If
        End Try
    End Sub

	''' <summary>
	''' Instantiates a new <see cref="RSA"/> instance using the required (previously generated) container name.
	''' </summary>
	''' <param name="baseKeyContainerName">The key container name to set as the base.</param>
	''' <param name="attempt">The attempt number to include as a suffix to the base key container name.</param>
	Friend Function InstantiateRSA(ByVal baseKeyContainerName As String, ByVal attempt As Integer) As RSA
        ' Static counter shared by every call for the whole process and never reset, so the limit
        ' of 100 counts all failures, not just those in one call chain.
        Static containerAttempts As Integer
        If String.IsNullOrWhiteSpace(baseKeyContainerName) Then
            Throw New ArgumentNullException("baseKeyContainerName")
        End If

        Try
            ' Attempt 0 adds no suffix; any other attempt appends FingerprintSeparator and the
            ' number to the base name.
            Dim keyContainerName As String = String.Format(Common.RsaKeyContainerName, baseKeyContainerName, If(attempt = 0, String.Empty, Common.FingerprintSeparator & CStr(attempt)))
            Return New RSA(RSA_KEY_SIZE, keyContainerName, Nothing)
        Catch ex As System.Security.Cryptography.CryptographicException
            containerAttempts = containerAttempts + 1
            If containerAttempts > 100 Then
                AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
                Return Nothing
            End If
            ' The next attempt number is saved before retrying, so a later start opens that
            ' container directly instead of repeating the failures.
            My.Settings.Containers = attempt + 1
            My.Settings.Save()
            Return InstantiateRSA(baseKeyContainerName, My.Settings.Containers)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Return Nothing
        End Try
    End Function
	''' <summary>
	''' Draws a custom <see cref="Form"/> border using the provided <see cref="PaintEventArgs"/>.
	''' </summary>
	''' <param name="e">The <see cref="PaintEventArgs"/> to be used to draw the border.</param>
	''' <param name="headerLabel">The header <see cref="Label"/> which is located at the top of the current <see cref="Form"/>.</param>
	''' <param name="mainForm">The current <see cref="Form"/>.</param>
	Friend Sub DrawFormBorder(ByVal e As PaintEventArgs, ByVal headerLabel As Label, ByVal mainForm As Form)
        Try
            Dim headerRectangle As New Rectangle(0, 0, mainForm.Width, headerLabel.Height)
            Dim mainRectangle As New Rectangle(0, headerLabel.Height, mainForm.Width, mainForm.Height - headerLabel.Height)

            ControlPaint.DrawBorder(e.Graphics, mainRectangle, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid)
            ControlPaint.DrawBorder(e.Graphics, headerRectangle, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid)
        Catch
        End Try
    End Sub
    Friend Function ShowMessage(owner As IWin32Window, message As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Try
            ' A failed registration is ignored so the message box still shows.
            Windows.Dialog.StringManager.Register()
        Catch
        End Try
        Return MessageBox.Show(owner, message, title, buttons, icon)
    End Function
    Friend Function DateToIsoString(value As Date) As String
        If Not IsDate(value) Then Return String.Empty
        Return value.ToString(Common.DateFormatString)
    End Function
    Friend Function DateFromIsoString(value As String) As Date?
        Dim d As Date
        ' RoundtripKind keeps the Kind encoded in the string; unparsable input gives Nothing.
        If Not Date.TryParse(value, Nothing, System.Globalization.DateTimeStyles.RoundtripKind, d) Then Return Nothing
        Return d
    End Function
    ''' <summary>
    ''' Adds the given <see cref="Control" /> to the (first visible) cell in the provided <see cref="TableLayoutPanel" />.
    ''' </summary>
    ''' <param name="layoutPanel">The <see cref="TableLayoutPanel" /> to which the <see cref="Control" /> should be added.</param>
    ''' <param name="control">The <see cref="Control" /> to add to the <see cref="TableLayoutPanel" />.</param>
    ''' <param name="targetCell">The desired <see cref="TableLayoutPanelCellPosition" />.</param>
    Friend Sub MoveControlIntoTableLayoutCell(ByRef layoutPanel As TableLayoutPanel, control As Control, targetCell As TableLayoutPanelCellPosition)
        Try
            If layoutPanel Is Nothing Then Return
            If control Is Nothing Then Return

            ' The control is reparented only when it is not already in the panel.
            If control.Parent Is Nothing OrElse Not control.Parent.Equals(layoutPanel) Then
                control.Parent = layoutPanel
            End If

            layoutPanel.SetCellPosition(control, targetCell)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns a value indicating whether the given <paramref name="dValue" /> has expired or not.
    ''' </summary>
    ''' <param name="dValue">The <see cref="Date" /> value.</param>
    ''' <returns>
    ''' True if the value has expired; False otherwise.
    ''' </returns>
    Friend Function IsDateExpired(dValue As Date?) As Boolean
        Try
            If dValue.HasValue Then
                ' Expired only when the value is earlier than now to the second. DateNowEx is UTC
                ' and DateDiff ignores Kind, so dValue should be UTC. Nothing falls through and
                ' returns False.
                Return DateDiff(DateInterval.Second, DateNowEx, dValue.Value) < 0
            End If
        Catch
            Return False
        End Try
    End Function
	''' <summary>
	''' Returns the remote system "now" time as a <see cref="Date"/>.  The procedures executed by this idle cycle should
	''' use this method to determine "now" time so that we do not have an issue with running on virtual machines and
	''' resetting their time at regular startup intervals, so that they start the VM at year 2000 (for example),
	''' resulting in the issue where we would accidentally consider a 1-day license as a 30 or 60 day license.
	''' </summary>
	''' <returns>The remote "now" system time as a <see cref="Date"/>.</returns>
	''' <remarks>Here we try to use an absolute independent way to determine "now" time.  We first try to get it
	''' via NetAPI.  If that fails, we use the local UTC time.</remarks>
	Friend Function DateNowEx() As Date
		Try
			Dim remoteTime = GetRemoteSystemTime()
			' Local UTC time is used only when the remote call returns Nothing or throws.
			Return If(remoteTime, Date.UtcNow)
		Catch
			Return Date.UtcNow
		End Try
	End Function
	''' <summary>
	''' Returns the remote system date and time.
	''' </summary>
	''' <returns>The remote system <see cref="Date"/> or Nothing.</returns>
	Friend Function GetRemoteSystemTime() As Date?
        Return GetRemoteSystemTime(String.Empty)
    End Function
	''' <summary>
	''' Returns the (remote) system date and time.
	''' </summary>
	''' <param name="sServerName">The remote server name.</param>
	''' <returns>The system <see cref="Date"/> or Nothing.</returns>
	Friend Function GetRemoteSystemTime(ByVal sServerName As String) As Date?
		Try
			Dim ret As Date = Date.MinValue
			Dim ptr As IntPtr

			' A nonzero status skips the block and still returns a value, Date.MinValue, not
			' Nothing, so DateNowEx's fallback to Date.UtcNow is not taken in that case.
			If NetRemoteTOD(sServerName & "\\", ptr) = 0 Then

				Dim timeofday As TimeOfDayData = CType(Marshal.PtrToStructure(ptr, GetType(TimeOfDayData)), TimeOfDayData)
				' The buffer is freed only after PtrToStructure has copied it, so nothing below
				' may read through ptr.
				Dim rc As Integer = NetApiBufferFree(ptr)
				' TimeSerial carries minutes outside 0-59 into the hour, e.g. Hours 10, Minutes
				' 30, TimeZone -60 gives 11:30; only the time of day of w is used below.
				Dim w As Date = TimeSerial(timeofday.Hours, timeofday.Minutes - timeofday.TimeZone, timeofday.Seconds)
				ret = New Date(timeofday.Year, timeofday.Month, timeofday.Day, w.Hour, w.Minute, w.Second, w.Millisecond).ToUniversalTime()
			End If
			Return New Date?(ret)
		Catch ex As Exception
			AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
			Return Nothing
		End Try

	End Function
    ''' <summary>
    ''' Returns a value indicating whether the current machine appears to be running in a Virtual Environment
    ''' (for example MS Hypervisior, VmWare, etc.) or not.  None of the metrics provided guarantee a true answer.
    ''' </summary>
    ''' <returns><see cref="Boolean"/></returns>
    Friend Function IsRunningInVirtualEnvironment() As Boolean
		Try
			Dim bVirtual As Boolean
			Dim sManufacturer As String = Nothing, sModel As String = Nothing

			' Errors here are only logged, so the second test below still runs.
			Try
				'Detect Type 2 Hypervisor
				Using mos As New ManagementObjectSearcher("SELECT * FROM Msvm_ComputerSystem")
					Using moc As ManagementObjectCollection = mos.Get
						For Each mo As ManagementObject In moc
							Try
								sManufacturer = mo.Item("Manufacturer").ToString.ToLower

								If sManufacturer.Equals("microsoft corporation") Then
									bVirtual = True
									Exit For
								End If
							Catch
							End Try
						Next
					End Using
				End Using
			Catch ex As Exception
				AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
			End Try

			'Detect not Type 2 Hypervisor (Hyper-V, VMware or Virtual PC), etc
			If Not bVirtual Then
				Using mos As New ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
					Using moc As ManagementObjectCollection = mos.Get
						For Each mo As ManagementObject In moc
							Try
								sManufacturer = mo.Item("Manufacturer").ToString.ToLower
								sModel = mo.Item("Model").ToString.ToLower

								' Matches Microsoft with a model containing "virtual", any VMware
								' manufacturer, or a model of exactly "virtualbox".
								If (sManufacturer.Equals("microsoft corporation") AndAlso sModel.Contains("virtual")) OrElse _
										(sManufacturer.Contains("vmware") OrElse sModel.Equals("virtualbox")) Then
									bVirtual = True
									Exit For
								End If
							Catch
							End Try
						Next
					End Using
				End Using
			End If

			'Done the tests!
			Return bVirtual
		Catch ex As Exception
			AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
			'Just return false in the event of any errors
			Return False
		End Try
	End Function

    Friend Function TakeScreenShot(fForm As Form) As Boolean
        Return TakeScreenShot(fForm, Nothing)
    End Function
    Friend Function TakeScreenShot(form As Form, systemNameLabel As Label) As Boolean
        Try
            If form Is Nothing Then Return False
            form.Cursor = Cursors.AppStarting

            Using bitmap As New Bitmap(form.Width, form.Height)
                Using canvas = Graphics.FromImage(bitmap)
                    ' Copies what is on screen at the form's location, so any window covering the
                    ' form is captured too.
                    canvas.CopyFromScreen(form.Location, New Point(0, 0), form.Size)
                    If systemNameLabel IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(sourceRequester.FingerPrint) Then
                        Using f = New Font(form.Font.Name, 8)
                            Dim sz As SizeF = canvas.MeasureString(sourceRequester.FingerPrint.ToUpper, f)
                            ' Fingerprint text is right-aligned 4 pixels inside the label's right
                            ' edge and placed 1 pixel below it.
                            Dim x As Int32 = CInt(systemNameLabel.Right - sz.Width - 4)
                            Dim y As Int32 = systemNameLabel.Top + systemNameLabel.Height + 1

                            Using brush As New SolidBrush(Color.DarkGray)
                                canvas.DrawString(sourceRequester.FingerPrint.ToUpper, f, brush, New Point(x, y))
                            End Using
                        End Using
                    End If

                    ' Clipboard calls need an STA thread; a failure lands in the catch and is
                    ' shown to the user.
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetImage(bitmap)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            ShowMessage(form, ex.Message, form.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            Return False
        Finally
            ' The cursor is reset even after an error.
            If form IsNot Nothing Then form.Cursor = Cursors.Default
        End Try
    End Function

    Friend Sub AutoAdjustLabelHeight(ByRef oLabel As Label)
		Try
			Using labelGraphics As Graphics = oLabel.CreateGraphics
				Dim s As SizeF = labelGraphics.MeasureString(oLabel.Text, oLabel.Font, oLabel.Width)
				' Height is the wrapped text height at the label's width, rounded up, plus top and
				' bottom padding.
				oLabel.Height = CInt(Math.Ceiling(s.Height)) + oLabel.Padding.Top + oLabel.Padding.Bottom
			End Using
		Catch oEx As Exception
		End Try
	End Sub

	Friend Function GenerateFingerprint() As String
		' Order matters: volume serial, then BIOS data, then UUID. Changing any part or its
		' formatting changes every fingerprint.
		Return MD5Hash(GetSystemVolumeSerialNumber() & GetFingerPrintBiosData() & GetSystemUUID())
	End Function

	Private Function GetSystemVolumeSerialNumber() As String
		Dim volume As String = System.IO.Path.GetPathRoot(Environment.SystemDirectory)
		Dim vsn As Integer = 0
		If Not GetVolumeInformation(drive:=volume, volumeSerialNumber:=vsn) Then Throw New Exception(String.Format(My.Resources.ExceptionReadDriveSerial, volume))
		' Uppercase hex with no padding, e.g. 0x0A1B2C3D gives "A1B2C3D"; a negative value gives
		' eight digits.
		Return vsn.ToString("X")
	End Function

	Private Function GetFingerPrintBiosData() As String
		Using mos = New ManagementObjectSearcher(New SelectQuery("Win32_BIOS"))
			' ToString of the first BIOS object is its WMI path; the text up to the first ':' is
			' dropped and the remaining pieces are joined without colons. With no BIOS object this
			' throws.
			Dim tokens As List(Of String) = mos.Get.Cast(Of Object).ElementAtOrDefault(0).ToString().Split(":"c).ToList
			tokens.RemoveAt(0)

			Return String.Join("", tokens)
		End Using
	End Function

	Private Function GetSystemUUID() As String
		Using managementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_ComputerSystemProduct"))
			For Each managementBaseObject In managementObjectSearcher.Get()
				For Each propertyData In managementBaseObject.Properties
					If propertyData.Name.Equals("UUID", StringComparison.OrdinalIgnoreCase) Then
						Return CStr(propertyData.Value)
					End If
				Next
			Next
		End Using

		Return String.Empty
	End Function

    Friend Function MD5Hash(value As String) As String
        Try
            Dim builder As New StringBuilder
            Dim source As Byte()

            Using hash = System.Security.Cryptography.MD5.Create()
                source = hash.ComputeHash(Encoding.UTF8.GetBytes(value))
            End Using

            For Each characters As Byte In source
                ' Two lowercase hex digits per byte, so the result is always 32 characters.
                builder.Append(characters.ToString("x2"))
            Next

            Return builder.ToString
        Catch ex As Exception
            AddEventLogEntry(ex.Message, EventLogEntryType.Error)

            Dim custommd5 As New CustomMD5
            Return custommd5.ComputeHash(value)
        End Try
    End Function
    Friend Function Encode(sValue As String, eEncoding As Encoding) As String
        If Not String.IsNullOrWhiteSpace(sValue) Then
            ' Whitespace-only input gives an empty string rather than encoded spaces.
            Return UrlEncode(sValue, eEncoding)
        Else
            Return String.Empty
        End If
    End Function
    Friend Function Encode(sValue As String) As String
        Return Encode(sValue, Encoding.UTF8)
    End Function
    Friend Sub AddEventLogEntry(sMessage As String, eType As EventLogEntryType)
        Try
            If String.IsNullOrWhiteSpace(sMessage) Then Return
            ' Every error is swallowed, because this is called from catch blocks and must not
            ' throw back into them.
            EventLog.WriteEntry(If(String.IsNullOrWhiteSpace(sourceRequester.ProductName), My.Application.Info.ProductName, sourceRequester.ProductName), sMessage, eType)
        Catch ex As Exception
        End Try
    End Sub
End Module
