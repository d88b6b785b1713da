Imports System.Net.Sockets

''' <summary>
''' A test server on a free 127.0.0.1 port: Debian's python3-pyftpdlib with a user "tester"/"secret"
''' writing to a given folder, or any other python3 server the test names. Disposing stops it.
''' </summary>
Public NotInheritable Class LocalFtpServer
    Implements IDisposable

    Public ReadOnly Process As Process
    Public ReadOnly Port As Integer

    Private Sub New(process As Process, port As Integer)
        Me.Process = process
        Me.Port = port
    End Sub

    ''' <summary>Starts pyftpdlib with a user "tester"/"secret" writing to root.</summary>
    Public Shared Function Start(root As String) As LocalFtpServer
        Dim port As Integer = FreePort()
        Dim script As String = "from pyftpdlib.authorizers import DummyAuthorizer;from pyftpdlib.handlers import FTPHandler;" &
            "from pyftpdlib.servers import FTPServer;a=DummyAuthorizer();a.add_user('tester','secret',r'" & root &
            "',perm='elradfmw');h=FTPHandler;h.authorizer=a;FTPServer(('127.0.0.1'," & port & "),h).serve_forever()"
        Return New LocalFtpServer(StartPython("-c """ & script & """", port), port)
    End Function

    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Runs python3 with the arguments and waits until the port answers.</summary>
    Public Shared Function StartPython(arguments As String, port As Integer) As Process
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", arguments) With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return server
                End Using
            Catch
                Threading.Thread.Sleep(100)
            End Try
        Next
        If Not server.HasExited Then server.Kill()
        Throw New Exception("Server did not start: " & arguments)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Process.HasExited Then Process.Kill()
    End Sub

End Class
