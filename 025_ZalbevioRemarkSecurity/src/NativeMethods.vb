Imports System.Runtime.InteropServices

Friend NotInheritable Class NativeMethods

    ' Declarations of the NSLDongle Direct Functions based on the information in the User Guide
    ' Updated based on the 32-bit DLL object information supplied in the NSLDONGLE.H file header information
    '

#Region "Class Function Declarations"

#Region "Runtime and License Administration"
    ' The server must have Licensed versions of NSLDongle installed.
    ' These APIs abstract the license counting logic in the DLL.

    'short SFNTsntlInitialize ( void *packet );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlInitialize", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlInitialize(ByVal packet() As Byte) As Int16
    End Function
    'short SFNTsntlQueryLicense ( void *packet, int toolkitCellAddress, int writePassword,
    '							void *queryString, void *response, unsigned long *response32,
    '							char unsigned short length );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlQueryLicense", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlQueryLicense(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal queryString() As Byte, ByVal response() As Byte, ByRef response32 As Int64, ByVal length As Int16) As Int16
    End Function
    'short SFNTsntlQueryLicenseDecrement ( void *packet, int toolkitCellAddress, int writePassword,
    '									int decrementAmount, void *queryString, void *response,
    '									unsigned long *response32, char unsigned short length );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlQueryLicenseDecrement", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlQueryLicenseDecrement(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal decrementAmount As Integer, ByVal queryString() As Byte, ByVal response() As Byte, ByRef response32 As Int64, ByVal length As Int16) As Int16
    End Function
    'short SFNTsntlQueryLicenseLease ( void *packet, int toolkitCellAddress, int writePassword,
    '								void *queryString, void *response, unsigned long *response32,
    '								char unsigned short length );
    '** Obsolete for new customers! 
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlQueryLicenseLease", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlQueryLicenseLease(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal queryString() As Byte, ByVal response() As Byte, ByRef response32 As Int64, ByVal length As Int16) As Int16
    End Function
    'short SFNTsntlQueryLicenseSimple ( void *packet, int toolkitCellAddress,
    '								void *queryString, void *response, unsigned long *response32,
    '								char unsigned short length );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlQueryLicenseSimple", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlQueryLicenseSimple(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal queryString() As Byte, ByVal response() As Byte, ByRef response32 As Int64, ByVal length As Int16) As Int16
    End Function
    'short SFNTsntlSetSharedLicense ( void *packet, short sharedMode, void *reserved );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlSetSharedLicense", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlSetSharedLicense(ByVal packet() As Byte, ByVal sharedMode As Int16, ByVal reserved() As Byte) As Int16
    End Function
    'void SFNTsntlCleanup ( void );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlCleanup", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlCleanup() As VariantType
    End Function


#End Region

#Region "Timed License Capability"
    ' Timed licenses for NSLDongle can be a "Time-Lease", or TMS Protected Real-Time License or TimeOff.

    'short SFNTsntlActivateLicense ( void *packet, int toolkitCellAddress, int writePassword,
    '								int activatePassword1, int activatePassword2 );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlActivateLicense", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlActivateLicense(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal activatePassword1 As Integer, ByVal activatePassword2 As Integer) As Int16
    End Function
    'short SFNTsntlSetHeartBeat ( void *packet, int heartBeat );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlSetHeartBeat", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlSetHeartBeat(ByVal packet() As Byte, ByVal heartBeat As Integer) As Int16
    End Function


#End Region

#Region "Variable License Capability"
    ' Variable licenses for NSLDongle are called "Decrement" licenses.

    'short SFNTsntlDecrementCounter ( void *packet, int toolkitCellAddress, int writePassword,
    '								int decrementValue );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlDecrementCounter", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlDecrementCounter(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal decrementValue As Integer) As Int16
    End Function
    'short SFNTsntlGetLicense ( void *packet, int developerID, int designID,
    '							int toolkitCellAddress );
    '** Obsolete for new customers! 
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetLicense", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetLicense(ByVal packet() As Byte, ByVal developerID As Integer, ByVal designID As Integer, ByVal toolkitCellAddress As Integer) As Int16
    End Function
    'short SFNTsntlReleaseLicense ( void *packet, int cellAddress, int *numUserLic );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlReleaseLicense", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlReleaseLicense(ByVal packet() As Byte, ByVal cellAddress As Integer, ByRef numUserLic As Integer) As Int16
    End Function


#End Region

#Region "Memory Access"
    ' NSLDongle can provide from 1K to 64K of economical, reliable and on-chip (hardware-implemented) memory.
    ' These APIs abstract the memory access functions for the application developer.
    'short SFNTsntlGetHardLimit ( void *packet, int *hardLimit );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetHardLimit", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetHardLimit(ByVal packet() As Byte, ByRef hardLimit As Integer) As Int16
    End Function
    'short SFNTsntlLockData ( void *packet, int toolkitCellAddress, int writePassword );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlLockData", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlLockData(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer) As Int16
    End Function
    'short SFNTsntlReadString ( void *packet, int toolkitCellAddress,
    '							void *stringBuffer, unsigned long stringLength );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlReadString", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlReadString(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal stringBuffer() As Byte, ByVal stringLength As Int64) As Int16
    End Function
    'short SFNTsntlReadValue ( void *packet, int toolkitCellAddress, int *data );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlReadValue", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlReadValue(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByRef data As Integer) As Int16
    End Function
    'short SFNTsntlUnlockData ( void *packet, int toolkitCellAddress, int writePassword,
    '							int OverwritePassword1, int OverwritePassword2 );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlUnlockData", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlUnlockData(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal writePassword As Integer, ByVal OverwritePassword1 As Integer, ByVal OverwritePassword2 As Integer) As Int16
    End Function
    'short SFNTsntlWriteString ( void *packet, int toolkitCellAddress,
    '							void *stringBuffer, char unsigned flag, int writePassword );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlWriteString", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlWriteString(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal stringBuffer() As Byte, ByVal flag As Byte, ByVal writePassword As Integer) As Int16
    End Function
    'short SFNTsntlWriteValue ( void *packet, int toolkitCellAddress,
    '							int data, char unsigned flag, int writePassword );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlWriteValue", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlWriteValue(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal data As Integer, ByVal flag As Byte, ByVal writePassword As Integer) As Int16
    End Function

#End Region

#Region "License Server Contact Options"
    ' The NSLServer allows for transparent network license sharing

    'short SFNTsntlGetContactServer ( void *packet, void *serverName,
    '								int length );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetContactServer", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetContactServer(ByVal packet() As Byte, ByVal serverName() As Byte, ByVal length As Int32) As Int16
    End Function
    'short SFNTsntlSetContactServer ( void *packet, char *serverName );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlSetContactServer", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlSetContactServer(ByVal packet() As Byte, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef serverName As String) As Int16
    End Function
    'short SFNTsntlSetProtocol ( void *packet, short protocolFlag );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlSetProtocol", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlSetProtocol(ByVal packet() As Byte, ByVal protocolFlag As Int16) As Int16
    End Function

#End Region

#Region "Get Information From The Key"
    ' This category of APIs query the key for information about memory and keytype
    ' Get the full status information
    '
    'short SFNTsntlGetFullStatus ( void *packet );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetFullStatus", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetFullStatus(ByVal packet() As Byte) As Int16
    End Function
    '
    ' Get the key type information - determine key memory size, package type and family where 
    '	keyMemorySize = 0 - 1kB
    '	keyMemorySize = 1 - 4kB
    '	keyMemorySize = 2 - 8kB
    '	keyMemorySize = 3 - 16kB
    '	keyMemorySize = 4 - 32kB
    '	keyMemorySize = 5 - 64kB
    '
    'short SFNTsntlGetKeyType ( void *packet, int *keyFamily, int *keyFormFactor, int *keyMemorySize );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetKeyType", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetKeyType(ByVal packet() As Byte, ByRef keyFamily As Integer, ByRef keyFormFactor As Integer, ByRef keyMemorySize As Integer) As Int16
    End Function
    '	
    ' Get the major, minor and revision information for the DLL
    '
    'short SFNTsntlGetVersion ( void *packet, unsigned char *majorVersion,
    '							unsigned char *minorVersion, unsigned char *revision, unsigned char *osDrvrType );
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlGetVersion", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlGetVersion(ByVal packet() As Byte, ByRef majorVersion As Byte, ByRef minorVersion As Byte, ByRef revision As Byte, ByRef osDrvrType As Byte) As Int16
    End Function

#End Region

#Region "Timed License Addition"
    '	short SFNTsntlReadLease ( void *packet, int toolkitCellAddress, void *dateValue, int *daysLeft);
    <DllImport("ux32w.dll", EntryPoint:="SFNTsntlReadLease", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function SFNTsntlReadLease(ByVal packet() As Byte, ByVal toolkitCellAddress As Integer, ByVal dateValue() As Byte, ByRef daysLeft As Integer) As Int16
    End Function

#End Region

#End Region

End Class
