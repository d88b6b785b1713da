Imports System.Windows.Forms
Imports Zalbevio.Remark.LicensingInterop

''' <summary>
''' 023 (with 011, 006, 013): the licence jobs the main program asks of SoftwareLicensing, run
''' against the refusing licence-server stand-in, which each command starts on 127.0.0.1 and hands
''' over as the licensing URL. Every dialog that opens is printed and closed, as a user would.
''' </summary>
Module LicensingCommands

    Sub Register()
        Add("licence-authenticate", Function(a) RunJob(Function(l) l.AuthenticateLicense()))
        Add("licence-activate", Function(a) RunJob(Function(l) l.Authenticate(False)))
        Add("licence-manual-activation", Function(a) RunJob(Function(l)
                                                                 l.Authenticate(False)
                                                                 l.ShowManualActivationDialog()
                                                                 Return Nothing
                                                             End Function))
        Add("licence-deactivate", Function(a) RunJob(Function(l)
                                                         l.Deactivate()
                                                         Return Nothing
                                                     End Function))
        Add("licence-change-credentials", Function(a) RunJob(Function(l) l.ValidateCredentials(a(0), a(1))))
        Add("licence-check-updates", Function(a) RunJob(Function(l)
                                                             Dim found As Boolean? = Nothing
                                                             AddHandler l.RequestUpdatesCompleted, Sub(exists) found = exists
                                                             Return If(l.RequestLatestVersion(False), WaitFor(Function() found), False)
                                                         End Function))
        Add("licence-alerts", Function(a) RunJob(Function(l)
                                                      Dim found As Boolean? = Nothing
                                                      AddHandler l.RequestAlertsCompleted, Sub(exists) found = exists
                                                      Return If(l.RequestAlerts(False), WaitFor(Function() found), False)
                                                  End Function))
    End Sub

    ''' <summary>
    ''' The update check and the alerts run in the background: pumps events until the request
    ''' reports (at most 30 seconds) and returns what it reported, Nothing when it did not.
    ''' </summary>
    Private Function WaitFor(found As Func(Of Boolean?)) As Object
        Dim until As DateTime = DateTime.Now.AddSeconds(30)
        While Not found().HasValue AndAlso DateTime.Now < until
            Application.DoEvents()
        End While
        Return found()
    End Function

    ''' <summary>
    ''' Sets up licensing as the main program does, with the serial number and code of the command
    ''' line, runs the job and prints its result, the status and the dialogs shown.
    ''' </summary>
    Private Function RunJob(job As Func(Of SoftwareLicensing, Object)) As Integer
        Using server As New Zalbevio.Remark.LicenseServer.RefusingLicenseServer(), watcher As New DialogCloser()
            Dim activationFile As String = Path.Combine(Path.GetTempPath(), "remark-host-activation.dat")
            Using licensing As New SoftwareLicensing()
                AddHandler licensing.BeforeSoftwareShutdown, Sub(ByRef cancel As Boolean) Console.WriteLine("Shutdown requested by the licence check.")
                Dim initialized As Boolean = licensing.Initialize("Remark", "11.0", "REMARK", "", Program.Serial, Program.Code, server.Address, activationFile)
                Console.WriteLine("Initialize: " & initialized.ToString())
                ' A refused licence check ends the job here, as it ends the main program.
                Dim result As Object = If(initialized, job(licensing), False)
                Console.WriteLine("Result: " & If(result, "(none)").ToString() & ", status: " & licensing.Status.ToString())
                Console.WriteLine("Server requests: " & If(server.Requests.Count = 0, "(none)", String.Join(", ", server.Requests)))
                Return If(TypeOf result Is Boolean AndAlso CBool(result), 0, 1)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Prints the title and text of every window that opens and closes it with Cancel.
    ''' </summary>
    Private NotInheritable Class DialogCloser
        Implements IDisposable

        Private ReadOnly _Timer As New Threading.Timer(AddressOf CloseOpenForms, Nothing, 500, 500)

        Private Sub CloseOpenForms(state As Object)
            For Each form As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If form.IsHandleCreated AndAlso form.Visible Then
                    form.BeginInvoke(Sub()
                                         Console.WriteLine("Dialog: " & form.Text & " | " & String.Join(" | ", Texts(form)))
                                         form.DialogResult = DialogResult.Cancel
                                         form.Close()
                                     End Sub)
                End If
            Next
        End Sub

        Private Shared Function Texts(parent As Control) As IEnumerable(Of String)
            Return parent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is Label AndAlso c.Visible AndAlso c.Text <> "", {c.Text}, Texts(c)))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _Timer.Dispose()
        End Sub
    End Class

End Module
