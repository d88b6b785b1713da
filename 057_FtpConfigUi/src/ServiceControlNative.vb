' Declares the advapi32 service-control-manager calls and the enums and structures passed to them.
' A session starts with OpenSCManager, whose handle feeds OpenService or LockServiceDatabase. The
' service handle then goes to ChangeServiceConfigA or QueryServiceConfigW, and every opened handle
' is released with CloseServiceHandle. Handles are carried as Integer, except in
' QueryServiceConfigW, which takes IntPtr and a raw buffer that the caller allocates and later
' reads as ServiceConfigInfo.
Imports System.Runtime.InteropServices

Friend Module ServiceControlNative

	Friend Const StandardRightsRequired As Integer = &HF0000
	''' <summary>
	''' An unsuffixed hex literal with the high bit set is an Integer, so this holds -2147483648.
	''' Only the bit pattern matters to Win32.
	''' </summary>
	Friend Const GenericRead As Integer = &H80000000
	''' <summary>
	''' QueryServiceConfigW reports this last error when cbBufSize is too small. pcbBytesNeeded then
	''' holds the byte count to allocate before calling again.
	''' </summary>
	Friend Const InsufficientBuffer As Integer = 122
	Friend Const InvalidHandle As Integer = -1

	''' <summary>
	''' A zero return means failure. Passing Nothing as lpMachineName targets the local machine.
	''' </summary>
	<DllImport("advapi32.dll", EntryPoint:="OpenSCManager", CharSet:=CharSet.Auto)> _
	Friend Function OpenSCManager(ByVal lpMachineName As String, ByVal lpDatabaseName As String, ByVal dwDesiredAccess As ServiceManagerAccess) As Integer
	End Function

	<DllImport("advapi32.dll", EntryPoint:="LockServiceDatabase", CharSet:=CharSet.Auto)> _
	Friend Function LockServiceDatabase(ByVal hSCManager As Integer) As Integer
	End Function

	<DllImport("advapi32.dll", EntryPoint:="UnlockServiceDatabase", CharSet:=CharSet.Auto)> _
	Friend Function UnlockServiceDatabase(ByVal hSCManager As Integer) As Boolean
	End Function

	<DllImport("advapi32.dll", EntryPoint:="OpenService", CharSet:=CharSet.Auto)> _
	Friend Function OpenService(ByVal hSCManager As Integer, ByVal lpServiceName As String, ByVal dwDesiredAccess As ServiceAccessRights) As Integer
	End Function

	''' <summary>
	''' The ANSI entry point is bound explicitly. SetLastError makes Marshal.GetLastWin32Error
	''' meaningful after a False return. Pass NoChange for the enum arguments and Nothing for the
	''' strings to keep those settings. lpdwTagId goes by value, so 0 sends a null pointer.
	''' </summary>
	<DllImport("advapi32.dll", EntryPoint:="ChangeServiceConfigA", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Friend Function ChangeServiceConfigA(ByVal hService As Integer, ByVal dwServiceType As ServiceType, ByVal dwStartType As ServiceStartType, ByVal dwErrorControl As ServiceErrorControl, ByVal lpBinaryPathName As String, ByVal lpLoadOrderGroup As String, ByVal lpdwTagId As Integer, ByVal lpDependencies As String, ByVal lpServiceStartName As String, ByVal lpPassword As String, ByVal lpDisplayName As String) As Boolean
	End Function

	<DllImport("advapi32.dll", EntryPoint:="CloseServiceHandle", CharSet:=CharSet.Auto)> _
	Friend Function CloseServiceHandle(ByVal hSCObject As Integer) As Boolean
	End Function

    ''' <summary>
    ''' ExactSpelling stops the marshaler appending A or W. On success the buffer begins with a
    ''' ServiceConfigInfo layout whose string pointers point further into the same buffer, so read
    ''' it with Marshal.PtrToStructure before freeing the memory.
    ''' </summary>
    <DllImport("advapi32.dll", EntryPoint:="QueryServiceConfigW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True, CallingConvention:=CallingConvention.StdCall)> _
    Friend Function QueryServiceConfigW(ByVal hService As IntPtr, ByVal intPtrQueryConfig As IntPtr, ByVal cbBufSize As Integer, ByRef pcbBytesNeeded As Integer) As Boolean
    End Function

    Friend Enum ServiceSidType As Integer
        Unrestricted = 1
        Restricted = 3
    End Enum

    Friend Structure ServiceFailureActions
        Friend ResetPeriod As Integer
        Friend RebootMessage As String
        Friend Command As String
        Friend ActionCount As Integer
        Friend Actions As Integer
    End Structure

	''' <summary>
	''' These are bit flags combined with Or. For example, QueryConfig Or ChangeConfig gives
	''' &amp;H3.
	''' </summary>
	Friend Enum ServiceAccessRights As Integer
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
	    ''' Equals StandardRightsRequired &amp;HF0000 Or'd with every flag above, &amp;H1 through
	    ''' &amp;H100, which sum to &amp;H1FF.
	    ''' </summary>
	    AllAccess = &HF01FF
	End Enum

    Friend Enum ServiceAcceptedControls As Integer
        [Stop] = &H1
        PauseContinue = &H2
        Shutdown = &H4
        ParamChange = &H8
        NetBindChange = &H10
        HardwareProfileChange = &H20
        PowerEvent = &H40
        SessionChange = &H80
    End Enum

    ''' <summary>
    ''' Reboot and RunCommand are numbered differently here than in ServiceRecoveryMode, so never
    ''' cast one enum to the other.
    ''' </summary>
    Friend Enum ServiceActionKind As Integer
        None = 0
        Restart = 1
        Reboot = 2
        RunCommand = 3
    End Enum

	Friend Enum ServiceType As Integer
		KernelDriver = &H1
		FileSystemDriver = &H2
		Win32OwnProcess = &H10
		Win32ShareProcess = &H20
		InteractiveProcess = &H100
		''' <summary>
		''' -1 has all bits set, which ChangeServiceConfigA takes as "leave unchanged".
		''' </summary>
		NoChange = -1
	End Enum

    Friend Enum ServiceRecoveryMode As Integer
        Restart = 1
        RunCommand = 2
        Reboot = 3
    End Enum

    Friend Enum ServiceManagerAccess As Integer
		Connect = &H1
		CreateService = &H2
		EnumerateService = &H4
		Lock = &H8
		QueryLockStatus = &H10
		ModifyBootConfig = &H20
		''' <summary>
		''' &amp;HF0000 Or'd with the six flags above (1+2+4+8+16+32 = &amp;H3F).
		''' </summary>
		AllAccess = &HF003F
	End Enum

    Friend Enum ServiceControlCommand As Integer
        [Stop] = 1
        Pause = 2
        [Continue] = 3
        Interrogate = 4
        Shutdown = 5
        ParamChange = 6
        NetBindAdd = 7
        NetBindRemove = 8
        NetBindEnable = 9
        NetBindDisable = 10
        DeviceEvent = 11
        HardwareProfileChange = 12
        PowerEvent = 13
        SessionChange = 14
    End Enum

    ''' <summary>
    ''' The field order and the LPWStr marshaling mirror the native layout read from the
    ''' QueryServiceConfigW buffer. Reordering fields corrupts every read.
    ''' </summary>
    Friend Structure ServiceConfigInfo
        Friend ServiceType As Integer
        Friend StartType As Integer
        Friend ErrorControl As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend BinaryPathName As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend LoadOrderGroup As String
        Friend TagId As Integer
        <MarshalAs(UnmanagedType.LPWStr)> Friend Dependencies As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend StartName As String
        <MarshalAs(UnmanagedType.LPWStr)> Friend DisplayName As String
    End Structure

	Friend Enum ServiceErrorControl As Integer
		Ignore = 0
		Normal = 1
		Severe = 2
		Critical = 3
		NoChange = -1
	End Enum

    Friend Structure ServiceDescription
        Friend Description As String
    End Structure

	''' <summary>
	''' Auto, Demand and Disabled apply to ordinary services. Boot and SystemStart apply to drivers.
	''' </summary>
	Friend Enum ServiceStartType As Integer
		Boot = &H0
		SystemStart = &H1
		[Auto] = &H2
		Demand = &H3
		Disabled = &H4
		NoChange = -1
	End Enum

    ''' <summary>
    ''' Seven sequential Integer fields, 28 bytes in all.
    ''' </summary>
    Friend Structure ServiceStatus
        Friend ServiceType As Integer
        Friend CurrentState As Integer
        Friend ControlsAccepted As Integer
        Friend Win32ExitCode As Integer
        Friend ServiceSpecificExitCode As Integer
        Friend CheckPoint As Integer
        Friend WaitHint As Integer
    End Structure

    Friend Structure ServiceFailureAction
        Friend ActionKind As ServiceActionKind
        Friend DelayMilliseconds As Integer
    End Structure

    Friend Enum ServiceControlCode As Integer
        Description = 1
        FailureActions = 2
        DelayedAutoStartInfo = 3
        FailureActionsFlag = 4
        ServiceSidInfo = 5
        RequiredPrivilegesInfo = 6
        PreshutdownInfo = 7
    End Enum

End Module
