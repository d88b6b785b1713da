' Declares two native entry points from one unmanaged library, each taking input, output and key
' strings marshalled as ANSI by reference, so the native side can write back into the caller's
' variables.
Option Strict On

Imports System.Runtime.InteropServices

Module basExterns

    '== Lowest Level Encryption/Decryption Methods: ==
    <DllImport("GVCCrypt10.dll", CharSet:=CharSet.Ansi, SetLastError:=True, exactspelling:=True, EntryPoint:="egfh")>
    Public Sub egfh(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef sIn As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sOut As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sKey As String)
    End Sub

    ''' <summary>
    ''' Same signature as egfh; because SetLastError is set, a caller can read
    ''' Marshal.GetLastWin32Error right after either call.
    ''' </summary>
    <DllImport("GVCCrypt10.dll", CharSet:=CharSet.Ansi, SetLastError:=True, exactspelling:=True, EntryPoint:="iklj")>
    Public Sub iklj(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef sIn As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sOut As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sKey As String)
    End Sub

End Module
