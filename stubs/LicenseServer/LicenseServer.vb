' Stand-in for the licence web service that the activation client (011) talks to. The service is
' not in the repository. This one listens on 127.0.0.1 only and refuses every request it is sent:
' activation, deactivation, transfer, update check and customer alerts. It answers only what a
' client needs to read the refusal: the health ping and its own public key, which the client uses
' to encrypt the activation request. An activation is refused the way the service reports it, as
' an APIActivationError whose token says the system is not activated, encrypted for the client.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI.Models
Imports Zalbevio.Remark.Crypto

Namespace Zalbevio.Remark.LicenseServer

    Public NotInheritable Class RefusingLicenseServer
        Implements IDisposable

        Public Const RefusalMessage As String = "The licence server refused the request: no licence is issued for these credentials."

        Private ReadOnly _Listener As New HttpListener()
        Private ReadOnly _Rsa As New RSA(2048, "RefusingLicenseServer")
        Private ReadOnly _Thread As Thread

        ''' <summary>
        ''' Base address of the service, e.g. http://127.0.0.1:5123/; hand it to the client as its
        ''' licensing URL.
        ''' </summary>
        Public ReadOnly Property Address As String

        ''' <summary>
        ''' Routes of every request received, in order.
        ''' </summary>
        Public ReadOnly Property Requests As New List(Of String)

        ''' <summary>
        ''' Starts listening on 127.0.0.1 at port (0: a free port).
        ''' </summary>
        Public Sub New(Optional port As Integer = 0)
            If port = 0 Then
                Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
                probe.Start()
                port = CType(probe.LocalEndpoint, IPEndPoint).Port
                probe.Stop()
            End If
            Address = $"http://127.0.0.1:{port}/"
            _Listener.Prefixes.Add(Address)
            _Listener.Start()
            _Thread = New Thread(AddressOf Serve) With {.IsBackground = True}
            _Thread.Start()
        End Sub

        Private Sub Serve()
            While _Listener.IsListening
                Dim context As HttpListenerContext
                Try
                    context = _Listener.GetContext()
                Catch ex As Exception
                    Exit While
                End Try
                Try
                    Answer(context)
                Catch ex As Exception
                    Send(context, HttpStatusCode.InternalServerError, New APIErrorMessage(ex.Message))
                End Try
            End While
        End Sub

        Private Sub Answer(context As HttpListenerContext)
            Dim route As String = context.Request.Url.AbsolutePath.Trim("/"c)
            SyncLock Requests
                Requests.Add(route)
            End SyncLock

            Select Case route.ToLowerInvariant()
                Case "health"
                    Send(context, HttpStatusCode.OK, Nothing)
                Case "requestpublickey"
                    Send(context, HttpStatusCode.OK, New APIStringItem(_Rsa.PublicKey))
                Case "requestactivation"
                    Dim body As String
                    Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                        body = reader.ReadToEnd()
                    End Using
                    Send(context, HttpStatusCode.Unauthorized, RefuseActivation(JsonConvert.DeserializeObject(Of APIActivationRequest)(body)))
                Case Else
                    Send(context, HttpStatusCode.Forbidden, New APIErrorMessage(RefusalMessage))
            End Select
        End Sub

        ''' <summary>
        ''' Reads the request token with this server's key, and answers with a token for the same
        ''' serial number that is not activated, encrypted with the client's public key.
        ''' </summary>
        Private Function RefuseActivation(request As APIActivationRequest) As APIActivationError
            Dim requestToken As New APIActivationRequestToken(request, New AES(_Rsa.Decrypt(request.Key), _Rsa.Decrypt(request.IV)))
            Dim responseToken As New APIActivationResponseToken With {
                .ServerTimestamp = DateTime.Now,
                .RequestTimeStamp = requestToken.RequestTimeStamp,
                .SerialNumber = requestToken.SerialNumber,
                .AuthenticationCode = requestToken.AuthenticationCode,
                .Fingerprint = requestToken.Fingerprint,
                .IsActivated = False}
            Dim aes As New AES()
            Return New APIActivationError With {
                .ErrorCode = ActivationError.LicenseNotFound,
                .Message = RefusalMessage,
                .Token = responseToken.Encrypt(aes),
                .Key = _Rsa.Encrypt(aes.Key, request.PublicKey),
                .IV = _Rsa.Encrypt(aes.IV, request.PublicKey)}
        End Function

        Private Shared Sub Send(context As HttpListenerContext, status As HttpStatusCode, content As Object)
            Dim data() As Byte = Encoding.UTF8.GetBytes(If(content Is Nothing, String.Empty, JsonConvert.SerializeObject(content)))
            context.Response.StatusCode = CInt(status)
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = data.Length
            context.Response.OutputStream.Write(data, 0, data.Length)
            context.Response.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _Listener.Close()
        End Sub

    End Class

End Namespace
