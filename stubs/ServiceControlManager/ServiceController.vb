' Stand-in for System.ServiceProcess.ServiceController and the Windows service it controls, the FTP
' utility's upload service ("Remark FTP Utility"), which is not on this machine; Mono does not
' implement ServiceController. The service is a state file (Status, StartType, Account, Rights
' lines) beside the utility's settings: CommonApplicationData\Company\Product\Major of the
' program, the folder of FTPUtilityConfig.xml, or the file named by REMARK_SERVICE_STATE. The
' advapi32 half (advapi32.c) reads and writes the same file. The service is installed, starts
' stopped with the Manual start type under LocalSystem; Start runs nothing, it sets the status.
Imports System.IO

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class TimeoutException
        Inherits Global.System.SystemException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ServiceController

        Public Const ServiceNameOfUtility As String = "Remark FTP Utility"
        Private Const StateVariable As String = "REMARK_SERVICE_STATE"

        Private ReadOnly _name As String
        Private _status As ServiceControllerStatus

        Private Sub New(ByVal name As String)
            _name = name
            _status = CType(CInt(ReadState()("Status")), ServiceControllerStatus)
        End Sub

        ''' <summary>The state file; the advapi32 stand-in finds it through the environment.</summary>
        Public Shared ReadOnly Property StateFile As String
            Get
                Dim sFile As String = Environment.GetEnvironmentVariable(StateVariable)
                If String.IsNullOrEmpty(sFile) Then
                    Dim oInfo As New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetCallingAssembly()))
                    sFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), oInfo.CompanyName, oInfo.ProductName, oInfo.Version.Major.ToString(), "FTPUtilityService.state")
                    Environment.SetEnvironmentVariable(StateVariable, sFile)
                End If
                Return sFile
            End Get
        End Property

        Public Shared Function GetServices() As ServiceController()
            Return New ServiceController() {New ServiceController(ServiceNameOfUtility)}
        End Function

        Public ReadOnly Property ServiceName As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Return _status
            End Get
        End Property

        Public ReadOnly Property CanStop As Boolean
            Get
                Return _status = ServiceControllerStatus.Running OrElse _status = ServiceControllerStatus.Paused
            End Get
        End Property

        Public Sub Refresh()
            _status = CType(CInt(ReadState()("Status")), ServiceControllerStatus)
        End Sub

        ''' <summary>A disabled service does not start, as under Windows (error 1058).</summary>
        Public Sub Start()
            Dim oState As Dictionary(Of String, String) = ReadState()
            If oState("StartType") = "4" Then
                Throw New InvalidOperationException("Cannot start service " & _name & " on computer '.'.", New ComponentModel.Win32Exception(1058, "The service cannot be started, either because it is disabled or because it has no enabled devices associated with it"))
            End If
            oState("Status") = CInt(ServiceControllerStatus.Running).ToString()
            WriteState(oState)
        End Sub

        Public Sub [Stop]()
            Dim oState As Dictionary(Of String, String) = ReadState()
            oState("Status") = CInt(ServiceControllerStatus.Stopped).ToString()
            WriteState(oState)
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim dEnd As Date = Date.Now + timeout
            Refresh()
            While _status <> desiredStatus
                If Date.Now > dEnd Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
                Refresh()
            End While
        End Sub

        Private Shared Function ReadState() As Dictionary(Of String, String)
            Dim oState As New Dictionary(Of String, String) From {{"Status", "1"}, {"StartType", "3"}, {"Account", "LocalSystem"}, {"Rights", ""}}
            If File.Exists(StateFile) Then
                For Each sLine As String In File.ReadAllLines(StateFile)
                    Dim i As Integer = sLine.IndexOf("="c)
                    If i > 0 Then oState(sLine.Substring(0, i)) = sLine.Substring(i + 1)
                Next
            End If
            Return oState
        End Function

        Private Shared Sub WriteState(ByVal oState As Dictionary(Of String, String))
            Directory.CreateDirectory(Path.GetDirectoryName(StateFile))
            File.WriteAllLines(StateFile, oState.Select(Function(kv) kv.Key & "=" & kv.Value).ToArray())
        End Sub

    End Class

End Namespace
