Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Text

Imports System.IO

Imports System.Runtime.InteropServices

Imports System.Diagnostics
Imports System.Web
Imports System.Reflection
Imports System.Management
Imports Zalbevio.Remark.Crypto
Imports System.Globalization

Friend Module Utilities

    ''' <summary>
    ''' Key size in bits for every container this module creates.
    ''' </summary>
    Public Const RSA_KEY_SIZE As Integer = 2048

    Friend _FormBorderColor As Color = Color.DarkGray
    Friend Const _FormBorderWidth As Integer = 1

    Friend Sub HideThickButtonBorder(ByVal button As Button, ByVal e As PaintEventArgs)
        If button IsNot Nothing Then
            Using p As New Pen(button.BackColor)
                ' Paints over the default thick border in the button's own colour, inset by the
                ' border width. For a 100 x 30 button this gives a rectangle at (1,1) sized 97 x
                ' 27.
                e.Graphics.DrawRectangle(p, _FormBorderWidth, _FormBorderWidth, button.Width - (2 + _FormBorderWidth), button.Height - (2 + _FormBorderWidth))
            End Using
        End If
    End Sub

    Friend Sub RenderButtonText(ByVal button As Button, ByVal e As PaintEventArgs)
        Dim strButtonText As String = String.Empty
        Try
            If button Is Nothing Then
                Exit Sub
            End If

            ' Static, so one StringFormat is created once and shared by all buttons.
            Static objStringFormat As StringFormat = New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}

            ' The first call caches the caption in Tag. From then on Tag is the source of the
            ' text, because Text is blanked while the button is disabled, so a new caption has to
            ' be written to Tag.
            If button.Tag Is Nothing Then button.Tag = button.Text
            strButtonText = CType(button.Tag, String)
            If button.Enabled Then
                button.Text = strButtonText
            Else
                button.Text = String.Empty
                Using disabledButtonTextBrush As New SolidBrush(Themes.GetDisabledButtonTextColor(Themes.Theme))
                    ' Ampersands are removed because DrawString would otherwise show the mnemonic
                    ' marker literally.
                    e.Graphics.DrawString(strButtonText.Replace("&", String.Empty), button.Font, disabledButtonTextBrush, button.ClientRectangle, objStringFormat)
                End Using
            End If

        Catch
            ' Restores the caption if drawing failed after Text was blanked.
            If Not (String.IsNullOrWhiteSpace(strButtonText)) Then button.Text = strButtonText
        End Try
    End Sub

    ''' <summary>
    ''' Created when the module is first used, from the container number stored in settings. It is
    ''' Nothing if no container could be opened.
    ''' </summary>
    Friend oRSA As Crypto.RSA = InstantiateRSA(My.Application.Info.AssemblyName, My.Settings.Containers)

    Friend Function InstantiateRSA(ByVal baseKeyContainerName As String, ByVal attempt As Integer) As Crypto.RSA

        If String.IsNullOrWhiteSpace(baseKeyContainerName) Then Throw New ArgumentNullException("baseKeyContainerName")

        Try
            ' Container name is the base name plus an "_n" suffix when the attempt is above zero:
            ' base "Requester" with attempt 0 gives "Requester", attempt 3 gives "Requester_3".
            Dim keyContainerName As String = $"{baseKeyContainerName}{If(attempt = 0, String.Empty, "_" & CStr(attempt))}"
            Return New Crypto.RSA(RSA_KEY_SIZE, keyContainerName)
        Catch ex As CryptographicException
            ' Static, so this counts CryptographicException failures across every call in the
            ' process, not per call. After 101 failures it logs and returns Nothing, which also
            ' bounds the recursion depth.
            Static previousAttempts As Integer
            previousAttempts += 1
            If previousAttempts > 100 Then
                AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
                Return Nothing
            End If

            ' The next suffix is saved before retrying, so later runs start with the container
            ' number last tried here.
            My.Settings.Containers = attempt + 1
            My.Settings.Save()
            Return InstantiateRSA(baseKeyContainerName, My.Settings.Containers)
        Catch ex As Exception
            AddEventLogEntry(ex.ToString(), EventLogEntryType.Error)
            Return Nothing
        End Try

    End Function

    Friend Sub DrawFormBorder(ByVal e As PaintEventArgs, ByVal headerLabel As Label, ByVal mainForm As Form)
        Try
            Dim cMainRectangle As New Rectangle(0, 0, mainForm.Width, headerLabel.Height)
            Dim cMainBodyRectangle As New Rectangle(0, headerLabel.Height, mainForm.Width, (mainForm.Height - headerLabel.Height))

            ' The body is drawn first and the header second, so the header colour wins where the
            ' two rectangles meet.
            ControlPaint.DrawBorder(e.Graphics, cMainBodyRectangle, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, mainForm.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid)
            ControlPaint.DrawBorder(e.Graphics, cMainRectangle, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid, headerLabel.BackColor, _FormBorderWidth, ButtonBorderStyle.Solid)
        Catch
        End Try
    End Sub

    Friend Function ShowMessage(ByVal owner As IWin32Window, ByVal message As String, ByVal title As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
        Try
            ' Registration is attempted before every message box. If it fails, the box is still
            ' shown.
            Zalbevio.Windows.Dialog.StringManager.Register()
        Catch
            ' Proceed resource-less...
        End Try
        Dim result As DialogResult = MessageBox.Show(owner, message, title, buttons, icon)
        Return result
    End Function

    Friend Function DateToIsoString(ByVal value As DateTime) As String
        If Not IsDate(value) Then Return String.Empty

        Return value.ToString("o")
    End Function

    Friend Function DateFromIsoString(ByVal value As String) As Nullable(Of DateTime)
        Dim parsedDate As DateTime
        ' RoundtripKind keeps the Kind written by the "o" format, so values from DateToIsoString
        ' parse back with the same Kind. Unparsable input yields Nothing.
        If Not DateTime.TryParse(value, Nothing, DateTimeStyles.RoundtripKind, parsedDate) Then Return Nothing

        Return parsedDate
    End Function

    Friend Sub MoveControlIntoTableLayoutCell(ByRef layoutPanel As TableLayoutPanel, ByVal control As Control, ByVal targetCell As TableLayoutPanelCellPosition)
        Try
            If layoutPanel Is Nothing OrElse control Is Nothing Then Exit Sub
            If Not control.Parent.Equals(layoutPanel) Then control.Parent = layoutPanel
            layoutPanel.SetCellPosition(control, targetCell)

        Catch ex As Exception

        End Try
    End Sub

    Friend Function IsDateExpired(ByVal dValue As Nullable(Of Date)) As Boolean
        Try
            ' Expired only when the date lies at least one whole second before the current time.
            ' Nothing and any error both count as not expired.
            Return If(dValue.HasValue, (DateDiff(DateInterval.Second, DateNowEx(), dValue.Value) < 0), False)
        Catch
            Return False
        End Try
    End Function

    Friend Function DateNowEx() As Date
        Try
            ' Get common remote date
            ' Going straight to UTC stamp here now to minimize any conversion mess
            Return GetRemoteSystemTime().GetValueOrDefault(DateTime.UtcNow)
        Catch
            Return DateTime.UtcNow
        End Try
    End Function

    <StructLayout(LayoutKind.Sequential)>
    Private Structure TimeOfDayData
        Public ElapsedTime As Int32
        Public Milliseconds As Int32
        Public Hours As Int32
        Public Minutes As Int32
        Public Seconds As Int32
        Public Hundreds As Int32
        Public TimeZone As Int32
        Public Interval As Int32
        Public Day As Int32
        Public Month As Int32
        Public Year As Int32
        Public Weekday As Int32
    End Structure

    <DllImport("netapi32", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function NetRemoteTOD(<MarshalAs(UnmanagedType.LPWStr)> ByVal ServerName As String, ByRef BufferPtr As IntPtr) As Int32
    End Function

    <DllImport("netapi32", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Function NetApiBufferFree(ByVal Buffer As IntPtr) As Int32
    End Function

    Friend Function GetRemoteSystemTime() As Nullable(Of DateTime)
        Return GetRemoteSystemTime(String.Empty)
    End Function

    Friend Function GetRemoteSystemTime(ByVal sServerName As String) As Nullable(Of DateTime)
        Try
            Dim bufferPtr As IntPtr
            ' A nonzero status returns Nothing before any buffer is read or freed.
            If NetRemoteTOD((sServerName & Chr(0)), bufferPtr) <> 0 Then Return Nothing

            ' The structure has to be copied out before the buffer is freed on the next line.
            Dim tod As TimeOfDayData = CType(Marshal.PtrToStructure(bufferPtr, GetType(TimeOfDayData)), TimeOfDayData)
            NetApiBufferFree(bufferPtr)
            With tod
                ' TimeSerial carries minutes outside 0 to 59 into the hour, e.g. 9:10 with
                ' TimeZone 60 gives 8:10. Only the time of day is taken from it; the date parts
                ' come straight from the structure.
                Dim tmTime2 As Date = TimeSerial(.Hours, (.Minutes - .TimeZone), .Seconds)
                Return New DateTime(.Year, .Month, .Day, tmTime2.Hour, tmTime2.Minute, tmTime2.Second, tmTime2.Millisecond).ToUniversalTime()
            End With
        Catch ex As Exception
            AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
            ' Ignore error and simply return null
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks if this requester is currently running inside a virtual machine.
    ''' </summary>
    ''' <returns>Returns True if the system is virtual, otherwise returns False.</returns>
    ''' <remarks>
    ''' This implementation tries, in case of Microsoft and VMware, to look up the model as well,
    ''' this doesn't work for VirtualBox as the model doesn't equal virtualbox. A short google
    ''' search shows that virtualbox is detected in that way.
    ''' </remarks>
    Friend Function IsRunningInVirtualEnvironment() As Boolean
        Try

            Using mgtSearcher As New ManagementObjectSearcher("Select * from Win32_ComputerSystem")

                Using Collection As ManagementObjectCollection = mgtSearcher.Get()

                    For Each obj As ManagementObject In Collection

                        Try
                            ' Values are lower-cased so the comparisons below ignore case. A
                            ' missing property throws inside this per-object Try, and the
                            ' remaining objects are still checked.
                            Dim manufacturer As String = obj("Manufacturer").ToString().ToLower()
                            Dim model As String = obj("Model").ToString().ToLower()

                            ' is running in a Microsoft Virtual PC virtual machine
                            If manufacturer.Equals("microsoft corporation") AndAlso model.Contains("virtual") Then Return True
                            ' is running in a VMware virtual machine
                            If manufacturer.Contains("vmware") Then Return True
                            ' is running in a Virtual Box virtual machine
                            If model.Equals("virtualbox") Then Return True
                        Catch

                        End Try

                    Next

                End Using

            End Using
            Return False

        Catch ex As Exception
            AddEventLogEntry(ex.ToString, EventLogEntryType.Warning)
            ' Ignore error and simply return false
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies a screenshot of the current form to the clipboard, if possible.
    ''' </summary>
    Friend Function TakeScreenShot(ByVal fForm As Form) As Boolean
        Return TakeScreenShot(fForm, Nothing)
    End Function

    ''' <summary>
    ''' Copies a screenshot of the current form (with the operating system name if possible) to the clipboard, if possible.
    ''' </summary>
    Friend Function TakeScreenShot(ByVal form As Form, ByVal systemNameLabel As Label) As Boolean
        Try
            If form Is Nothing Then Return False
            form.Cursor = Cursors.AppStarting

            Using screenShotBitmap As New Bitmap(form.Width, form.Height)
                Using screenShotGraphics As Graphics = Graphics.FromImage(screenShotBitmap)
                    ' Important: Use multiple overloaded CopyFromScreen to avoid missing the form's border(s)
                    screenShotGraphics.CopyFromScreen(form.Location, Point.Empty, form.Size)

                    ' Draw the system name to the lower right hand corner of the screenshot if enabled and available
                    If systemNameLabel IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Cloud.sourceRequester.FingerPrint) Then
                        Using stringFont As New Font(form.Font.Name, 8)
                            Dim stringMeasurement As SizeF = screenShotGraphics.MeasureString(Cloud.sourceRequester.FingerPrint.ToUpper(), stringFont)
                            ' Right-aligned 4 pixels inside the label's right edge, 1 pixel below
                            ' the label.
                            Dim coordX As Integer = CInt(systemNameLabel.Right - stringMeasurement.Width - 4)
                            Dim coordY As Integer = systemNameLabel.Top + systemNameLabel.Height + 1
                            screenShotGraphics.DrawString(Cloud.sourceRequester.FingerPrint.ToUpper(), stringFont, Brushes.DarkGray, New Point(coordX, coordY))
                        End Using
                    End If

                    ' The clipboard is cleared first so only the bitmap remains on it.
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetImage(screenShotBitmap)
                    Return True
                End Using
            End Using

        Catch ex As Exception
            ShowMessage(form, ex.Message, form.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            AddEventLogEntry(ex.ToString, EventLogEntryType.Error)
            ' Ignore error and simply return false
            Return False
        Finally
            ' The cursor is restored on every path, including errors.
            If form IsNot Nothing Then form.Cursor = Cursors.Default
        End Try
    End Function

    Friend Sub AutoAdjustLabelHeight(ByRef oLabel As Label)
        Try

            Using g As Graphics = oLabel.CreateGraphics
                Dim oSizeF As SizeF = g.MeasureString(oLabel.Text, oLabel.Font, oLabel.Width)
                ' Height is the measured text height at the label's current width plus vertical
                ' padding: 30.2 px of text with padding 3 and 3 gives 31 + 6 = 37.
                oLabel.Height = CInt(Math.Ceiling(oSizeF.Height)) + oLabel.Padding.Top + oLabel.Padding.Bottom
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Friend Function GenerateFingerprint() As String
        Dim sPhysicalHarddiskDriveHWSerialNumber As String = GetSystemVolumeSerialNumber()
        ' WMI exists only on Windows (Mono throws NotImplementedException); elsewhere the volume
        ' part alone identifies the system.
        Dim bIsWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
        Dim sBiosSerialNumber As String = If(bIsWindows, GetFingerPrintBiosData(), String.Empty)
        Dim sSystemUUID As String = If(bIsWindows, GetSystemUUID(), String.Empty)
        ' The three values are concatenated without separators before hashing. Changing any source
        ' or their order changes every fingerprint.
        Return MD5Hash(sPhysicalHarddiskDriveHWSerialNumber & sBiosSerialNumber & sSystemUUID)
    End Function

    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Function GetVolumeInformation(
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef drive As String _
          , <Out> Optional ByVal volumeName As System.Text.StringBuilder = Nothing _
          , Optional ByVal volumeNameBufferLength As Integer = 0 _
          , <Out> Optional ByRef volumeSerialNumber As Integer = 0 _
          , <Out> Optional ByRef maxFileNameLength As Integer = 0 _
          , <Out> Optional ByRef fileSystemFlags As Integer = 0 _
          , <Out> Optional ByVal fileSystemName As System.Text.StringBuilder = Nothing _
          , Optional ByVal fileSystemNameBufferLength As Integer = 0) As Boolean
    End Function

    ''' <summary>
    ''' Retrieves a number that represents the volume serial of the volume holding the system directory.
    ''' </summary>
    ''' <returns>The volume serial number as a hexadecimal string.</returns>
    ''' <remarks>
    ''' The implementation below doesn't use the typical WMI approach, instead it uses a directly PInvoke'd API call.
    ''' </remarks>
    Private Function GetSystemVolumeSerialNumber() As String

        ' Outside Windows there is no system volume serial to read; the system's machine id
        ' (systemd/D-Bus) stands for it.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return File.ReadAllText("/etc/machine-id").Trim()

        Dim sVolumeName As String = Path.GetPathRoot(Environment.SystemDirectory)
        Dim volumeSerialNumber As Integer
        Dim maxFileNameLen As Integer
        Dim fileSystemFlags As Integer
        If Not GetVolumeInformation(sVolumeName, volumeNameBufferLength:=0, volumeSerialNumber:=volumeSerialNumber, maxFileNameLength:=maxFileNameLen, fileSystemFlags:=fileSystemFlags, fileSystemNameBufferLength:=0) Then
            Throw New Exception(String.Format(My.Resources.ExceptionReadDriveSerial, sVolumeName))
        End If

        ' Hex without padding. A negative serial gives the 32-bit two's complement, e.g. -1
        ' becomes "FFFFFFFF".
        Return volumeSerialNumber.ToString("X")
    End Function

    ''' <summary>
    ''' Retrieves data of the BIOS (producer id, serial, ...), excluding the name (as this is always appended with a id) and excluding the version.
    ''' </summary>
    ''' <returns>A string containing information, separated by : in which is present in the BIOS (excluding name and version).</returns>
    Private Function GetFingerPrintBiosData() As String
        Using searcher As ManagementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_BIOS"))
            ' ToString of a management object gives its object path. The text before the first
            ' colon is dropped and the rest is joined again with colons.
            Dim biosInfo As List(Of String) = searcher.Get().Cast(Of Object)().ElementAtOrDefault(0).ToString().Split(":"c).ToList()
            If Not biosInfo.Any() Then Return String.Empty
            biosInfo.RemoveAt(0)
            Return String.Join(":", biosInfo)
        End Using
    End Function

    Private Function GetSystemUUID() As String
        Using searcher As ManagementObjectSearcher = New ManagementObjectSearcher(New SelectQuery("Win32_ComputerSystemProduct"))
            For Each baseObject As ManagementBaseObject In searcher.Get()
                For Each propertyData As PropertyData In baseObject.Properties
                    If propertyData.Name.Equals("UUID", StringComparison.OrdinalIgnoreCase) Then Return CType(propertyData.Value, String)
                Next
            Next
            Return String.Empty
        End Using
    End Function

    ''' <summary>
    ''' Returns a string containing the md5 hash of the specified parameter, or returns a backup custom MD5 hash implementation if the default system one fails.
    ''' </summary>
    ''' <param name="value">The string to hash.</param>
    ''' <returns>The hash of the provided text.</returns>
    ''' <assumptions>The MD5 crypto service exists, and the CustomMD5 hash implementation is valid.</assumptions>
    Friend Function MD5Hash(ByVal value As String) As String

        Try

            Dim oStringBuilder As New StringBuilder()
            Dim baHashBytes() As Byte
            Using oDefaultMD5 As MD5 = System.Security.Cryptography.MD5.Create()
                baHashBytes = oDefaultMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(value))
            End Using

            For Each b As Byte In baHashBytes
                ' Two lowercase hex digits per byte, so the result is always 32 characters.
                oStringBuilder.Append(b.ToString("x2"))
            Next
            Return oStringBuilder.ToString()

        Catch ex As Exception

            'some platforms don't implement the MD5 crypto service (i.e. some versions of Windows XP embedded)
            AddEventLogEntry(ex.Message, EventLogEntryType.Error)

            'use the custom implementation of MD5
            Dim oCustomMD5 As New CustomMD5()
            Return oCustomMD5.ComputeHash(value)
        End Try

    End Function

    Friend Function Encode(ByVal sValue As String, ByVal eEncoding As Encoding) As String
        If Not (String.IsNullOrWhiteSpace(sValue)) Then
            ' Empty or whitespace input gives an empty string rather than encoded blanks.
            Return System.Web.HttpUtility.UrlEncode(sValue, eEncoding)
        Else
            Return String.Empty
        End If
    End Function

    Friend Function Encode(ByVal sValue As String) As String
        Return Encode(sValue, System.Text.Encoding.UTF8)
    End Function

    Friend Sub AddEventLogEntry(ByVal sMessage As String, ByVal eType As EventLogEntryType)
        Try
            ' Empty messages are skipped so no blank entries are written.
            If (String.IsNullOrWhiteSpace(sMessage)) Then Exit Sub
            ' The event source is the requester's product name, or the assembly's product name
            ' when that is blank. Any failure to write is ignored.
            System.Diagnostics.EventLog.WriteEntry(If(String.IsNullOrWhiteSpace(Cloud.sourceRequester.ProductName), My.Application.Info.ProductName, Cloud.sourceRequester.ProductName), sMessage, eType)
        Catch ex As Exception

        End Try
    End Sub

End Module

' Enums
Public Enum ActivationFileVersion
    None = 0
End Enum

Public Structure AeroMargins
    Public left As Integer
    Public right As Integer
    Public top As Integer
    Public bottom As Integer
End Structure
