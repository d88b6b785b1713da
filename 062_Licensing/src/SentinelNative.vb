' Declares the exports of the native library ux32w.dll as Shared functions so managed code can
' call them through one class. Nearly every function takes a caller-owned Byte array as its first
' argument, passed again on each call, so that buffer is the only state shared across calls; the
' class keeps no fields of its own. Each call returns a Short status, and further results come
' back through ByRef arguments or caller-supplied Byte arrays. The declarations impose no call
' order.
Imports System.Runtime.InteropServices

Friend NotInheritable Class SentinelNative

	''' <summary>
	''' Only runs Object's constructor. Every other member is Shared, so no instance is needed to
	''' call the native functions.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' ExactSpelling makes the runtime bind only the export with exactly this name, without probing
	''' A or W suffixes. SetLastError keeps the native error code readable through
	''' Marshal.GetLastWin32Error straight after the call. The same settings repeat on every
	''' declaration below. The Byte arrays go to native code as pointers to their first element, and
	''' leaseValue goes as a pointer to a 32-bit Integer.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlReadLease", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlReadLease(ByVal packet As Byte(), ByVal address As Integer, ByVal leaseData As Byte(), ByRef leaseValue As Integer) As Short
	End Function

	''' <summary>
	''' The password and both activation values go by value as 32-bit Integers; only the Short
	''' result reports the outcome.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlActivateLicense", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlActivateLicense(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal activatePassword1 As Integer, ByVal activatePassword2 As Integer) As Short
	End Function

	''' <summary>
	''' amount is a by-value 32-bit Integer, so the counter change is not reported back through this
	''' argument.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlDecrementCounter", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlDecrementCounter(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal amount As Integer) As Short
	End Function

	''' <summary>
	''' serverName goes as a bare pointer to the array's data, so length is the only size the native
	''' side receives for that buffer.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetContactServer", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetContactServer(ByVal packet As Byte(), ByVal serverName As Byte(), ByVal length As Integer) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetFullStatus", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetFullStatus(ByVal packet As Byte()) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetHardLimit", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetHardLimit(ByVal packet As Byte(), ByRef hardLimit As Integer) As Short
	End Function

	''' <summary>
	''' Each of the three ByRef Integers goes as a pointer that the native call fills in.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetKeyType", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetKeyType(ByVal packet As Byte(), ByRef deviceFamily As Integer, ByRef formFactor As Integer, ByRef memorySize As Integer) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetLicense", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetLicense(ByVal packet As Byte(), ByVal developerId As Integer, ByVal designId As Integer, ByVal address As Integer) As Short
	End Function

	''' <summary>
	''' The four ByRef Bytes go as pointers to single bytes, so each output is limited to the range
	''' 0 to 255.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlGetVersion", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlGetVersion(ByVal packet As Byte(), ByRef majorVersion As Byte, ByRef minorVersion As Byte, ByRef revision As Byte, ByRef driverType As Byte) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlInitialize", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlInitialize(ByVal packet As Byte()) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlLockData", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlLockData(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer) As Short
	End Function

	''' <summary>
	''' In VB.NET Long is 64 bits, so responseValue goes as a pointer to an 8-byte value, while
	''' length is a 16-bit Short. queryData and response go as bare pointers, so length is the only
	''' size information this call carries.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlQueryLicense", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlQueryLicense(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal queryData As Byte(), ByVal response As Byte(), ByRef responseValue As Long, ByVal length As Short) As Short
	End Function

	''' <summary>
	''' Same signature as SFNTsntlQueryLicense, with one extra by-value Integer, decrementValue,
	''' placed before queryData.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlQueryLicenseDecrement", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlQueryLicenseDecrement(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal decrementValue As Integer, ByVal queryData As Byte(), ByVal response As Byte(), ByRef responseValue As Long, ByVal length As Short) As Short
	End Function

	''' <summary>
	''' Argument list identical to SFNTsntlQueryLicense; only the export name differs.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlQueryLicenseLease", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlQueryLicenseLease(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal queryData As Byte(), ByVal response As Byte(), ByRef responseValue As Long, ByVal length As Short) As Short
	End Function

	''' <summary>
	''' Like SFNTsntlQueryLicense without the password argument, so every later argument shifts one
	''' position earlier.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlQueryLicenseSimple", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlQueryLicenseSimple(ByVal packet As Byte(), ByVal address As Integer, ByVal queryData As Byte(), ByVal response As Byte(), ByRef responseValue As Long, ByVal length As Short) As Short
	End Function

	''' <summary>
	''' stringLength is a VB Long, so it goes by value as a 64-bit value, unlike the 32-bit
	''' addresses.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlReadString", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlReadString(ByVal packet As Byte(), ByVal address As Integer, ByVal stringData As Byte(), ByVal stringLength As Long) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlReadValue", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlReadValue(ByVal packet As Byte(), ByVal address As Integer, ByRef value As Integer) As Short
	End Function

	''' <summary>
	''' userLicenses goes as a pointer to a 32-bit Integer that the native side writes.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlReleaseLicense", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlReleaseLicense(ByVal packet As Byte(), ByVal licenseAddress As Integer, ByRef userLicenses As Integer) As Short
	End Function

	''' <summary>
	''' VBByRefStr passes serverName as an ANSI buffer that native code may change, and any change
	''' is copied back into the caller's String variable after the call.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlSetContactServer", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlSetContactServer(ByVal packet As Byte(), <MarshalAs(UnmanagedType.VBByRefStr)> ByRef serverName As String) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlSetHeartBeat", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlSetHeartBeat(ByVal packet As Byte(), ByVal heartBeat As Integer) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlSetProtocol", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlSetProtocol(ByVal packet As Byte(), ByVal protocol As Short) As Short
	End Function

	''' <summary>
	''' shareMode goes as a 16-bit Short and shareData as a bare pointer with no length beside it.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlSetSharedLicense", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlSetSharedLicense(ByVal packet As Byte(), ByVal shareMode As Short, ByVal shareData As Byte()) As Short
	End Function

	''' <summary>
	''' accessCode goes as a single byte, and the string's bytes are passed as a pointer with no
	''' separate length.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlWriteString", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlWriteString(ByVal packet As Byte(), ByVal address As Integer, ByVal stringData As Byte(), ByVal accessCode As Byte, ByVal password As Integer) As Short
	End Function

	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlWriteValue", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlWriteValue(ByVal packet As Byte(), ByVal address As Integer, ByVal value As Integer, ByVal accessCode As Byte, ByVal password As Integer) As Short
	End Function

	''' <summary>
	''' The result is declared as the VariantType enum, whose underlying type is Integer, so the
	''' native return value is read as a 32-bit integer. This is the only declaration that takes no
	''' packet.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlCleanup", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlCleanup() As VariantType
	End Function

	''' <summary>
	''' Unlike SFNTsntlLockData, this call takes two extra by-value 32-bit codes after the password.
	''' </summary>
	<DllImport("ux32w.dll", ExactSpelling:=True, EntryPoint:="SFNTsntlUnlockData", CharSet:=CharSet.Ansi, SetLastError:=True)> _
	Public Shared Function SFNTsntlUnlockData(ByVal packet As Byte(), ByVal address As Integer, ByVal password As Integer, ByVal unlockCode1 As Integer, ByVal unlockCode2 As Integer) As Short
	End Function

End Class
