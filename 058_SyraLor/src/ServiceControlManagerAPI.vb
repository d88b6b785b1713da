Option Strict On
Option Explicit On
#Region "Imports statements"
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
#End Region

Module ServiceControlManagerAPI

#Region "Enums"
    ' Service access rights
    Friend Enum AccessType As Integer
        QueryConfig = &H1
        ChangeConfig = &H2
        QueryStatus = &H4
        EnumerateDependents = &H8
        Start = &H10
        [Stop] = &H20
        PauseContinue = &H40
        Interrogate = &H80
        UserDefinedControl = &H100
        ''' <summary>
        ''' STANDARD_RIGHTS_REQUIRED Or all nine bits above: &amp;HF0000 Or &amp;H1FF = &amp;HF01FF.
        ''' </summary>
        AllAccess = &HF01FF
    End Enum

    ' Service types
    Friend Enum ServiceType As Integer
        KernelDriver = &H1
        FileSystemDriver = &H2
        Win32OwnProcess = &H10
        Win32SharedProcess = &H20
        InteractiveProcess = &H100
        ''' <summary>
        ''' Passed to ChangeServiceConfig to keep the current value. As an Integer, -1 has the same
        ''' bits as the native no-change value &amp;HFFFFFFFF.
        ''' </summary>
        NoChange = -1
    End Enum

    ' Start types
    Friend Enum ServiceStartType
        BootStart = &H0
        SystemStart = &H1
        AutoStart = &H2
        ManualStart = &H3
        Disabled = &H4
        NoChange = -1
    End Enum

    ' Error control flags
    Friend Enum ServiceErrorControl
        Ignore = &H0
        Normal = &H1
        Severe = &H2
        Critical = &H3
        NoChange = -1
    End Enum

    ' Service control requests
    Friend Enum ServiceControlType
        ''' <summary>
        ''' Control codes are single values, not flags. ServiceControlAccepted below differs: its
        ''' bits are combined in dwControlsAccepted.
        ''' </summary>
        [Stop] = &H1
        Pause = &H2
        [Continue] = &H3
        Interrogate = &H4
        Shutdown = &H5
        ParamChange = &H6
        NetBindAdd = &H7
        NetBindRemove = &H8
        NetBindEnable = &H9
        NetBindDisable = &HA
        DeviceEvent = &HB
        HardwareProfileChange = &HC
        PowerEvent = &HD
        SessionChange = &HE
    End Enum

    ' Service control accepted flags
    Friend Enum ServiceControlAccepted
        [Stop] = &H1
        PauseContinue = &H2
        Shutdown = &H4
        ParamChange = &H8
        NetBindChange = &H10
        HardwareProfileChange = &H20
        PowerEvent = &H40
        SessionChange = &H80
    End Enum

    ' SCM access rights
    Friend Enum ServiceControlManagerType As Integer
        Connect = &H1
        CreateService = &H2
        EnumerateService = &H4
        Lock = &H8
        QueryLockStatus = &H10
        ModifyBootConfig = &H20
        ''' <summary>
        ''' Connect through ModifyBootConfig is &amp;H3F, and adding STANDARD_RIGHTS_REQUIRED gives
        ''' &amp;HF003F.
        ''' </summary>
        AllAccess = &HF003F
    End Enum

    ' States used for service enumeration
    Friend Enum ServiceState
        ''' <summary>
        ''' Values reported in dwCurrentState of uServiceStatus.
        ''' </summary>
        Stopped = &H1
        StartPending = &H2
        StopPending = &H3
        Running = &H4
        ContinuePending = &H5
        PausePending = &H6
        Paused = &H7
    End Enum

    ' State selector used for service enumeration
    Friend Enum ServiceStateRequest
        Active = &H1
        Inactive = &H2
        All = &H3
    End Enum

    ''' <summary>
    ''' Action taken for one failure entry. Delay in uServiceControlAction is how long the service
    ''' manager waits before taking it.
    ''' </summary>
    Friend Enum ServiceControlActionType
        None = 0
        Restart = 1
        Reboot = 2
        RunCommand = 3
    End Enum
    ''' <summary>
    ''' Information levels selecting the description or failure-action configuration.
    ''' </summary>
    Friend Enum InfoLevel
        ServiceConfigDescription = &H1
        ServiceConfigFailureActions = &H2
    End Enum
#End Region

#Region "Constants"
    Friend Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    ''' <summary>
    ''' The top bit makes this Integer negative (-2147483648). What is passed is the bit pattern.
    ''' </summary>
    Friend Const GENERIC_READ As Integer = &H80000000
    ''' <summary>
    ''' Returned by QueryServiceConfig when the buffer is too small. pcbBytesNeeded then holds the
    ''' size to allocate before calling again.
    ''' </summary>
    Friend Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    ''' <summary>
    ''' Same value as the NoChange enum members, for parameters typed as Integer.
    ''' </summary>
    Friend Const NO_CHANGE As Integer = -1
#End Region

#Region "Structures"
    ' Service status structure
    Friend Structure uServiceStatus
        Friend dwServiceType As Integer
        Friend dwCurrentState As Integer
        Friend dwControlsAccepted As Integer
        Friend dwWin32ExitCode As Integer
        Friend dwServiceSpecificExitCode As Integer
        Friend dwCheckPoint As Integer
        Friend dwWaitHint As Integer
    End Structure

    Friend Structure uServiceControlAction
        Friend SCActionType As ServiceControlActionType
        Friend Delay As Integer ' milliseconds
    End Structure

    ''' <summary>
    ''' The string fields point into the buffer filled by QueryServiceConfig, so the buffer must
    ''' stay allocated until it is marshalled into this structure. lpDependencies is a list of names
    ''' separated by nulls, and marshalled as one string it holds only the first name.
    ''' </summary>
    Friend Structure uQueryServiceConfig
        Friend dwServiceType As Integer
        Friend dwStartType As Integer
        Friend dwErrorControl As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend lpBinaryPathName As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend lpLoadOrderGroup As String
        Friend dwTagId As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend lpDependencies As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend lpServiceStartName As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend lpDisplayName As String
    End Structure

    Friend Structure uServiceDescription
        Friend sDescription As String
    End Structure

    ''' <summary>
    ''' cActions counts the uServiceControlAction entries at the address held in lpsaActions, and
    ''' dwResetPeriod is in seconds.
    ''' </summary>
    Friend Structure uServiceFailureActions
        Friend dwResetPeriod As Integer
        Friend lpRebootMsg As String
        Friend lpCommand As String
        Friend cActions As Integer
        Friend lpsaActions As Integer
    End Structure

#End Region

#Region "Function Declarations"


    ' OpenSCManager
    ' Establishes a connection to the service control manager (SCM) on the
    ' specified computer and opens the specified SCM database. This function
    ' must be called before any other service function calls.
    ' A DllImport, not a Declare: Mono cannot marshal a Nothing string through a Declare.
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> Friend Function OpenSCManager( _
        ByVal sMachineName As String, _
        ByVal sDatabaseName As String, _
        ByVal eDesiredAccess As ServiceControlManagerType) As Integer
    End Function


    ' LockServiceDatabase
    ' Locks the service control database of the specified service control manager
    Friend Declare Auto Function LockServiceDatabase Lib "advapi32.dll" ( _
        ByVal hSCManager As Integer) _
        As Integer

    ' UnlockServiceDatabase
    ' Unlocks the service control database of the specified service control
    ' manager. Returns True if the service control manager has been unlocked.
    Friend Declare Auto Function UnlockServiceDatabase Lib "advapi32.dll" ( _
        ByVal hSCManager As Integer) _
        As Boolean

    ' OpenService
    ' Opens an existing service and returns its service handle.
    ' Note that eDesiredAccess can be combination of accesstype enums.
    Friend Declare Auto Function OpenService Lib "advapi32.dll" ( _
                     ByVal iServiceControlManagerHandle As Integer, _
                     ByVal sServiceName As String, _
                     ByVal eDesiredAccess As AccessType) _
                     As Integer

    ' ChangeServiceConfig
    <DllImport("advapi32.dll", EntryPoint:="ChangeServiceConfigA", CharSet:=CharSet.Ansi, SetLastError:=True)> Friend Function ChangeServiceConfig( _
                     ByVal iServiceHandle As Integer, _
                     ByVal eServiceType As ServiceType, _
                     ByVal eStartType As ServiceStartType, _
                     ByVal eErrorControl As ServiceErrorControl, _
                     ByVal sBinaryPathName As String, _
                     ByVal sLoadOrderGroup As String, _
                     ByVal lpdwTagId As Integer, _
                     ByVal sDependencies As String, _
                     ByVal sServiceStartName As String, _
                     ByVal sPassword As String, _
                     ByVal sDisplayName As String) _
                     As Boolean
    End Function
    ' CloseServiceHandle
    'Closes a handle to the specified service control manager or service.
    'Call this function when you are finished using the service control manager
    ' or service.Note that successive calls to OpenSCManager and OpenService
    ' generate new handles that must be closed separately.
    Friend Declare Auto Function CloseServiceHandle Lib "advapi32.dll" ( _
                     ByVal iServiceControlObject As Integer) _
                     As Boolean

    ' QueryServiceConfig
    Friend Declare Unicode Function QueryServiceConfig Lib "advapi32.dll" Alias _
        "QueryServiceConfigW" ( _
        ByVal hService As IntPtr, _
        ByVal pBuffer As IntPtr, _
        ByVal cbBufSize As Integer, _
        ByRef pcbBytesNeeded As Integer) _
        As Boolean

#End Region
End Module
