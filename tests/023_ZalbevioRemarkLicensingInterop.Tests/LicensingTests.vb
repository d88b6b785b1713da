Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The licence jobs of 023 through 011 against the refusing licence-server stand-in. The jobs
''' begin behind the licence checks: a test sets the state a passed check leaves (the request
''' engine's authenticated flag, the activation feature, a stored activation) and then runs the job.
''' </summary>
Public Class LicensingTests

    ''' <summary>
    ''' The credentials that Initialize receives, that the manual-activation token carries and that
    ''' ValidateCredentials is checked against.
    ''' </summary>
    Private Const Serial As String = "AB12345678"
    Private Const Code As String = "0123456789ABCDEF0123456789ABCDEF"
    ''' <summary>
    ''' Reaches private members, public members, instance members and static members through the
    ''' same reflection calls.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>
    ''' The licensing assembly, used to look up its internal types by full name.
    ''' </summary>
    Private Shared ReadOnly LicensingAssembly As Assembly = GetType(Request).Assembly

    ''' <summary>Sets up licensing as the host does, with the request engine's check passed.</summary>
    Private Shared Function NewLicensing(server As RefusingLicenseServer) As SoftwareLicensing
        ' The activation feature lives in a static field shared by every test, so each licensing
        ' starts with it off and a test turns it on itself.
        SetSoftwareActivation(False)
        Dim licensing As New SoftwareLicensing()
        ' The request engine is reached through its private _request property; marking it
        ' authenticated skips the check that the jobs sit behind.
        Dim request = CType(GetType(SoftwareLicensing).GetProperty("_request", Flags).GetValue(licensing), Request)
        GetType(Request).GetField("_isAuthenticated", Flags).SetValue(request, True)
        ' A new temp file is handed to Initialize, so no test reuses another test's file.
        Assert.True(licensing.Initialize("Remark", "11.0", "REMARK", "AB", Serial, Code, server.Address, Path.GetTempFileName()))
        ' Cancelling every shutdown request keeps the test host alive; ShutdownRequested adds a
        ' second handler that only records the request.
        AddHandler licensing.BeforeSoftwareShutdown, Sub(ByRef cancel As Boolean) cancel = True
        Return licensing
    End Function

    Private Shared Function ActivationOf(licensing As SoftwareLicensing) As SoftwareAuthentication
        Return CType(GetType(SoftwareLicensing).GetProperty("_request", Flags).GetValue(licensing), Request).Activation
    End Function

    ''' <summary>Sets the activation feature, as a licence that allows activation leaves it on.</summary>
    Private Shared Sub SetSoftwareActivation(enabled As Boolean)
        Dim field = LicensingAssembly.GetType("Zalbevio.Remark.Cloud.Licensing.Cloud").GetField("sourceRequester", Flags)
        ' Held as ValueType: an Object variable would hand SetValue a copy of the boxed structure.
        Dim requester As ValueType = CType(field.GetValue(Nothing), ValueType)
        ' SetValue on a ValueType variable changes the boxed structure in place.
        requester.GetType().GetField("IsSoftwareActivationEnabled", Flags).SetValue(requester, enabled)
        ' Writing the box back into the static field is what makes the change visible to the
        ' licensing code.
        field.SetValue(Nothing, requester)
    End Sub

    ''' <summary>Hands the job the activation data an earlier authentication pass leaves.</summary>
    Private Shared Function UseActivationData(licensing As SoftwareLicensing) As ActivationIO
        ' The activation data starts from an empty temp file and is set into the authentication's
        ' private _ActivationIO property.
        Dim activationIO As New ActivationIO(Path.GetTempFileName())
        GetType(SoftwareAuthentication).GetProperty("_ActivationIO", Flags).SetValue(ActivationOf(licensing), activationIO)
        Return activationIO
    End Function

    Private Shared Function ShutdownRequested(licensing As SoftwareLicensing) As Func(Of Boolean)
        Dim asked As Boolean
        ' The closure captures asked, so the returned function reports a shutdown request that
        ' came at any time after this call.
        AddHandler licensing.BeforeSoftwareShutdown, Sub(ByRef cancel As Boolean) asked = True
        Return Function() asked
    End Function

    Private Shared Sub ClickLink(form As Form, name As String)
        ' Single requires exactly one LinkLabel with this name anywhere in the form; the protected
        ' OnLinkClicked is invoked with its first link, as a click would do.
        Dim link = CType(form.Controls.Find(name, True).Single(), LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", Flags).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    ''' <summary>The control a click at the middle of the given one reaches.</summary>
    Private Shared Function ControlAt(control As Control) As Control
        ' The centre is taken in screen coordinates, e.g. (37, 11) for a 75×23 button, so it can
        ' be mapped into each parent's client coordinates in turn.
        Dim point = control.PointToScreen(New Drawing.Point(control.Width \ 2, control.Height \ 2))
        Dim target As Control = control.FindForm()
        Dim child = target.GetChildAtPoint(target.PointToClient(point), GetChildAtPointSkip.Invisible)
        ' Descends through visible children until none lies under the point; the deepest control
        ' found is the one a click would reach, so an overlapping control is returned instead of
        ' the given one.
        While child IsNot Nothing
            target = child
            child = target.GetChildAtPoint(target.PointToClient(point), GetChildAtPointSkip.Invisible)
        End While
        Return target
    End Function

    Private Shared Sub WaitUntil(condition As Func(Of Boolean))
        ' The wait ends after 20 seconds without an error, so a condition that never holds fails
        ' in the caller's assertions.
        Dim until = DateTime.Now.AddSeconds(20)
        While Not condition() AndAlso DateTime.Now < until
            ' DoEvents pumps this thread's message queue, so work posted to the UI thread, such as
            ' completion events, can run while the test waits.
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Keeps the type and texts of every window that opens. The topmost dialog is handed to
    ''' Respond, which may act on it (click a button) and return True to keep it open; otherwise
    ''' it is closed with Cancel, as a user would.
    ''' </summary>
    Private NotInheritable Class DialogCloser
        Implements IDisposable
        Public ReadOnly Shown As New List(Of String)
        Public Respond As Func(Of Form, Boolean) = Function(f) False
        Private ReadOnly _Seen As New HashSet(Of Form)
        ''' <summary>
        ''' The callbacks run on a thread-pool thread every 300 ms, starting 300 ms after the closer
        ''' is created.
        ''' </summary>
        Private ReadOnly _Timer As New Threading.Timer(AddressOf CloseTopForm, Nothing, 300, 300)

        Private Sub CloseTopForm(state As Object)
            ' The last visible form with a handle in OpenForms is taken as the topmost one.
            Dim top = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.IsHandleCreated AndAlso f.Visible)
            If top Is Nothing Then Return
            ' BeginInvoke moves the work to the form's own thread; the form may have closed by the
            ' time it runs, so IsDisposed and Visible are checked again.
            top.BeginInvoke(Sub()
                                If top.IsDisposed OrElse Not top.Visible Then Return
                                ' The lock guards Shown against Saw on the test thread; _Seen
                                ' makes sure a form is recorded once, although the timer visits it
                                ' again on each tick.
                                SyncLock Shown
                                    If _Seen.Add(top) Then Shown.Add(Describe(top))
                                End SyncLock
                                ' Only modal forms are closed. Respond is asked again on every
                                ' tick while the form stays on top, so responders track which
                                ' forms they have already handled.
                                If top.Modal AndAlso Not Respond(top) Then
                                    top.DialogResult = DialogResult.Cancel
                                    top.Close()
                                End If
                            End Sub)
        End Sub

        Private Shared Function Describe(form As Form) As String
            ' Forms with a msgbox_text field are described by its value; any other form is
            ' described by its label texts joined with spaces.
            Dim message = form.GetType().GetField("msgbox_text", Flags)
            Return form.GetType().Name & ": " & If(message IsNot Nothing, CStr(message.GetValue(form)), String.Join(" ", Texts(form)))
        End Function

        Private Shared Function Texts(parent As Control) As IEnumerable(Of String)
            ' A non-empty Label gives its own text, and any other control gives its children's
            ' texts, in depth-first order.
            Return parent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is Label AndAlso c.Text <> "", {c.Text}, Texts(c)))
        End Function

        Public Function Saw(formType As String, Optional text As String = "") As Boolean
            SyncLock Shown
                ' A match needs the "Type:" prefix and the text; the default empty text matches
                ' any window of that type.
                Return Shown.Any(Function(s) s.StartsWith(formType & ":") AndAlso s.Contains(text))
            End SyncLock
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub ActivationIsRefusedByTheServerShownAndNothingIsActivated()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            Dim shutdown = ShutdownRequested(licensing)
            SetSoftwareActivation(True)

            ' With the feature on, authentication must contact the server, and the refusal makes
            ' it return False.
            Assert.False(licensing.Authenticate(False))

            Assert.Contains("RequestActivation", server.Requests)
            ' The activation file lives in NTFS alternate streams; elsewhere saving the server's
            ' answer fails, and the client's own no-answer refusal is what the dialog shows.
            Assert.True(closer.Saw("ResponseActivations", "Activation of Remark is required"), String.Join(" / ", closer.Shown))
            ' The refusal asked the host to shut down, although NewLicensing's handler cancelled
            ' it.
            Assert.True(shutdown())
            Assert.Equal(SoftwareLicensing.AuthenticationStatus.Invalid, licensing.Status)
            ' The ActivationID read through reflection must stay empty, so the refusal stored no
            ' activation.
            Assert.Equal(String.Empty, GetType(SoftwareAuthentication).GetProperty("ActivationID", Flags).GetValue(ActivationOf(licensing)))
        End Using
    End Sub

    <Fact>
    Public Sub HeartbeatThatIsRefusedClosesTheHostAndRestartsTheTimer()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            Dim shutdown = ShutdownRequested(licensing)
            SetSoftwareActivation(True)
            Dim activation = ActivationOf(licensing)

            ' The heartbeat is called directly through reflection instead of waiting for its
            ' timer.
            GetType(SoftwareAuthentication).GetMethod("PerformActivationHeartBeat", Flags).Invoke(activation, {Nothing})

            Assert.Contains("RequestActivation", server.Requests)
            Assert.True(closer.Saw("ResponseActivations"), String.Join(" / ", closer.Shown))
            Assert.True(shutdown())
            Dim timer = CType(GetType(SoftwareAuthentication).GetProperty("_ActivationTimer", Flags).GetValue(activation), Timers.Timer)
            ' The activation timer must be running again after the refused heartbeat.
            Assert.True(timer.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedProductCredentialsEndAuthenticationWithoutServerContact()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            ' With the product credentials refused, authentication ends with SilentExit, and the
            ' later calls also return False without sending an activation request.
            Assert.False(licensing.AuthenticateLicense())
            Assert.Equal(SoftwareLicensing.AuthenticationStatus.SilentExit, licensing.Status)
            Assert.False(licensing.Authenticate(True))
            Assert.False(licensing.ValidateCredentials(Serial, Code))
            Assert.DoesNotContain("RequestActivation", server.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub ChangedCredentialsFromTheActivationDialogAreRefused()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            SetSoftwareActivation(True)
            Dim answered As New HashSet(Of Form)
            ' answered lets each dialog be acted on only once; on later ticks False is returned
            ' and the closer cancels it.
            closer.Respond = Function(form)
                                 If Not answered.Add(form) Then Return False
                                 If TypeOf form Is ResponseActivations Then
                                     ClickLink(form, "lnkChangeCredentials")
                                     Return True
                                 ElseIf TypeOf form Is ChangeCredentials Then
                                     ' Only the serial number changes, to a different value with
                                     ' the same prefix; the code stays the same.
                                     form.Controls.Find("txtSerialNumber", True).Single().Text = "AB87654321"
                                     form.Controls.Find("txtAuthCode", True).Single().Text = Code
                                     CType(form.Controls.Find("cmdUpdate", True).Single(), Button).PerformClick()
                                     Return True
                                 End If
                                 Return False
                             End Function

            Assert.False(licensing.Authenticate(False))

            Assert.True(closer.Saw("MessageBoxForm", "The serial number or authentication code is not valid."), String.Join(" / ", closer.Shown))
            ' After the refusal, neither the licensing nor its request engine took the new serial
            ' number.
            Assert.Equal(Serial, licensing.SerialNumber)
            Assert.Equal(Serial, CType(GetType(SoftwareLicensing).GetProperty("_request", Flags).GetValue(licensing), Request).SerialNumber)
        End Using
    End Sub

    <Fact>
    Public Sub ButtonsOfTheActivationWindowsAreReachedByAClick()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            SetSoftwareActivation(True)
            Dim windows As New HashSet(Of String), covered As New List(Of String)
            closer.Respond = Function(form)
                                 ' Each window name is handled only on its first visit; a visible
                                 ' footer button whose centre reaches another control is recorded
                                 ' as "Form.Button", so covered must stay empty.
                                 If Not windows.Add(form.Name) Then Return False
                                 covered.AddRange(form.Controls.Find("tlpFooter", True).Single().Controls.OfType(Of Button)() _
                                     .Where(Function(b) b.Visible AndAlso ControlAt(b) IsNot b).Select(Function(b) form.Name & "." & b.Name))
                                 ' Only the response window opens the manual-token window, so all
                                 ' three activation windows get shown.
                                 If TypeOf form IsNot ResponseActivations Then Return False
                                 ClickLink(form, "lnkManualToken")
                                 Return True
                             End Function

            licensing.Authenticate(False)
            licensing.Deactivate()

            Assert.Equal({"DeactivateSoftware", "ManualActivation", "ResponseActivations"}, windows.OrderBy(Function(n) n))
            Assert.Empty(covered)
        End Using
    End Sub

    <Fact>
    Public Sub DeactivationIsRefusedAndTheActivationIsKept()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            ' An earlier activation leaves its ID in the activation data.
            Dim activationIO = UseActivationData(licensing)
            ' A stored ActivationID gives deactivation an activation to send.
            activationIO.MetaData.ActivationID = "A-1"
            Dim answered As New HashSet(Of Form)
            closer.Respond = Function(form)
                                 If TypeOf form IsNot DeactivateSoftware Then Return False
                                 ' On later visits the dialog is kept open until a message box has
                                 ' been seen, then closed; on the first visit the agreement box is
                                 ' ticked and Deactivate is clicked.
                                 If Not answered.Add(form) Then Return Not closer.Saw("MessageBoxForm")
                                 CType(form.Controls.Find("chkAgree", True).Single(), CheckBox).Checked = True
                                 CType(form.Controls.Find("cmdDeactivate", True).Single(), Button).PerformClick()
                                 Return True
                             End Function

            licensing.Deactivate()

            Assert.True(server.Requests.Contains("RequestDeactivation"), String.Join(" / ", closer.Shown))
            Assert.True(closer.Saw("MessageBoxForm", "The activation could not be transferred."), String.Join(" / ", closer.Shown))
            ' The refused deactivation left the stored ID unchanged.
            Assert.Equal("A-1", activationIO.MetaData.ActivationID)
        End Using
    End Sub

    <Fact>
    Public Sub ManualActivationDialogOffersTheRequestAndActivatesNothing()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            SetSoftwareActivation(True)
            Dim shutdown = ShutdownRequested(licensing)
            closer.Respond = Function(form)
                                 ' The manual link is clicked only until the manual window has
                                 ' been seen; after that the response window is cancelled.
                                 If TypeOf form IsNot ResponseActivations OrElse closer.Saw("ManualActivation") Then Return False
                                 ClickLink(form, "lnkManualToken")
                                 Return True
                             End Function

            licensing.ShowManualActivationDialog()

            Assert.True(closer.Saw("ManualActivation", "Remark can be activated from another computer"), String.Join(" / ", closer.Shown))
            Assert.DoesNotContain("RequestActivation", server.Requests)
            ' Opening the manual dialog must not ask the host to shut down.
            Assert.False(shutdown())
        End Using
    End Sub

    ''' <summary>
    ''' A manual activation key made for this machine (not activated) whose request time is in the
    ''' future is refused and deleted; one issued more than seven days ago is refused and kept.
    ''' </summary>
    <Theory>
    <InlineData(1, False)>
    <InlineData(-8, True)>
    Public Sub ManualActivationKeyDatesAreChecked(days As Integer, isKept As Boolean)
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            Dim shutdown = ShutdownRequested(licensing)
            UseActivationData(licensing)
            ' The token is encrypted with a new AES, and that AES key and IV are encrypted with
            ' the public key of the static oRSA, which is how the key file is built.
            Dim rsa = CType(LicensingAssembly.GetType("Zalbevio.Remark.Cloud.Licensing.Utilities").GetField("oRSA", Flags).GetValue(Nothing), RSA)
            Dim aes As New AES()
            ' Both timestamps move by days: +1 puts the request one day ahead, so the file must be
            ' deleted; -8 puts it eight days back, so the file must stay.
            Dim token As New APIActivationResponseToken With {.ServerTimestamp = DateTime.Now.AddDays(days), .RequestTimeStamp = DateTime.Now.AddDays(days), .SerialNumber = Serial, .AuthenticationCode = Code}
            Dim keyFile = Path.GetTempFileName()
            File.WriteAllText(keyFile, Newtonsoft.Json.JsonConvert.SerializeObject(New APIActivationResponse With {
                .Token = token.Encrypt(aes), .Key = rsa.Encrypt(aes.Key, rsa.PublicKey), .IV = rsa.Encrypt(aes.IV, rsa.PublicKey)}))

            ' The manual activation is called directly through reflection, with the path of the
            ' key file.
            GetType(SoftwareAuthentication).GetMethod("RequestManualActivation", Flags).Invoke(ActivationOf(licensing), {keyFile})

            Assert.Equal(isKept, File.Exists(keyFile))
            Assert.True(closer.Saw("ResponseActivations", "Thank you for choosing Remark."), String.Join(" / ", closer.Shown))
            Assert.True(shutdown())
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckAndAlertsAreRefused()
        Using server As New RefusingLicenseServer(), closer As New DialogCloser(), licensing = NewLicensing(server)
            ' Nullable values stay Nothing until their event fires, so HasValue marks that the
            ' request has finished.
            Dim updates As Boolean? = Nothing, alerts As Boolean? = Nothing
            AddHandler licensing.RequestUpdatesCompleted, Sub(found) updates = found
            AddHandler licensing.RequestAlertsCompleted, Sub(found) alerts = found

            ' One request runs at a time, so the alerts wait for the update check to end.
            Assert.True(licensing.RequestLatestVersion(True))
            ' The event can complete on the UI thread, so WaitUntil pumps messages instead of
            ' blocking.
            WaitUntil(Function() updates.HasValue)
            Assert.True(licensing.RequestAlerts(True))
            WaitUntil(Function() alerts.HasValue)

            ' StartsWith allows the recorded request path to go on past its base name.
            Assert.Contains(server.Requests, Function(r) r.StartsWith("updates/check"))
            Assert.Contains(server.Requests, Function(r) r.StartsWith("customeralerts"))
            ' No updates or alerts window is shown for the refused requests, and the alerts event
            ' reports False.
            Assert.False(closer.Saw("ResponseUpdatesAlerts"))
            Assert.False(alerts.Value)
        End Using
    End Sub

    <Fact>
    Public Sub RequestTokenRoundTripsThroughAes()
        Dim aes As New AES()
        Dim token As New APIActivationRequestToken With {.ProductName = "Remark", .ProductVersion = New Version(11, 0), .SerialNumber = Serial,
            .AuthenticationCode = Code, .Fingerprint = "f", .OperatingSystem = "os", .SystemName = "pc", .SystemDomain = "d", .RequestTimeStamp = New DateTime(2024, 5, 1, 10, 0, 0)}
        Dim request As New APIActivationRequest With {.Token = token.Encrypt(aes)}
        ' The copy goes through JSON from ToString and is decrypted with a second AES built from
        ' the same key and IV, so the values it reads prove the round trip.
        Dim copy As New APIActivationRequestToken(Newtonsoft.Json.JsonConvert.DeserializeObject(Of APIActivationRequest)(request.ToString()), New AES(aes.Key, aes.IV))
        Assert.Equal(Serial, copy.SerialNumber)
        Assert.Equal(token.RequestTimeStamp, copy.RequestTimeStamp)
        ' Decrypting with a separately built AES, not the one that encrypted, must throw.
        Assert.ThrowsAny(Of Exception)(Function() New APIActivationRequestToken(request, New AES()))
    End Sub

End Class
