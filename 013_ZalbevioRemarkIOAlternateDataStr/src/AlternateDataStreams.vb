' Reads and writes named alternate data streams of files on NTFS volumes, addressed as
' "file:stream". Read and Write check their arguments, confirm through IsNTFS that the volume is
' NTFS, then open the stream path with kernel32 CreateFile and read or write it directly. If the
' native read cannot open the stream, Read falls back to running cmd.exe with more.com redirected
' from the stream. Any exception inside Read or Write is caught and its message kept in
' LastException, so callers see only a False result. Text crosses as ASCII, and text placed on a
' shell command line is caret-escaped by EscapeCommandText.
#Region "Using"

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

#End Region

Public Class AlternateDataStreams

#Region "Fields"

    ''' <summary>
    ''' Win32 access, share and creation-disposition flags passed to CreateFile when opening a
    ''' "file:stream" path.
    ''' </summary>
    Private Const GENERIC_WRITE As UInteger = &H40000000UI
    Private Const GENERIC_READ As UInteger = &H80000000UI

    Private Const FILE_SHARE_READ As UInteger = 1
    Private Const FILE_SHARE_WRITE As UInteger = 2

    Private Const CREATE_NEW As UInteger = 1
    Private Const CREATE_ALWAYS As UInteger = 2
    Private Const OPEN_EXISTING As UInteger = 3
    Private Const OPEN_ALWAYS As UInteger = 4

#End Region

#Region "Native Functions"

    <DllImport("kernel32", EntryPoint:="GetFileSize", SetLastError:=True)>
    Private Shared Function GetFileSize(handle As UInteger, size As IntPtr) As UInteger
    End Function

    <DllImport("kernel32", EntryPoint:="ReadFile", SetLastError:=True)>
    Private Shared Function ReadFile(handle As UInteger, buffer As Byte(), byteToRead As UInteger, ByRef bytesRead As UInteger, lpOverlapped As IntPtr) As UInteger
    End Function

    ''' <summary>
    ''' The handle comes back as a UInteger, so a failed open shows up as all bits set, which
    ''' AlternateDataStreamApiRead tests as UInteger.MaxValue.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="CreateFile", SetLastError:=True)>
    Private Shared Function CreateFile(filename As String, desiredAccess As UInteger, shareMode As UInteger, attributes As IntPtr, creationDisposition As UInteger, flagsAndAttributes As UInteger, templateFile As IntPtr) As UInteger
    End Function

    <DllImport("kernel32.dll", EntryPoint:="WriteFile", SetLastError:=True)>
    Private Shared Function WriteFile(ByVal hFile As UInteger, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As UInteger, ByRef lpNumberOfBytesWritten As UInteger, ByVal lpOverlapped As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", EntryPoint:="CloseHandle", SetLastError:=True)>
    Private Shared Function CloseHandle(ByVal hFile As UInteger) As Boolean
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns last logged exception.
    ''' </summary>
    Public Shared ReadOnly Property LastException As String = String.Empty

#End Region

#Region "Methods"

    ''' <summary>
    ''' Private constructor, so the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Tests hosting OS of a file supports Alternate Data Streams.
    ''' </summary>
    ''' <param name="sFileName">The file.</param>
    Public Shared Function IsSupported(sFileName As String) As Boolean
        Return AlternateDataStreams.IsNTFS(sFileName)
    End Function

    ''' <summary>
    ''' Reads a stream from a file.
    ''' </summary>
    ''' <param name="FileName">The source file</param>
    ''' <param name="StreamName">The stream name</param>
    ''' <param name="Data">The output data</param>
    Public Shared Function Read(FileName As String, StreamName As String, ByRef Data As String) As Boolean

        Try

            ' Cleared first so the caller gets an empty string on every failure path, including
            ' exceptions.
            Data = String.Empty

            ' Exceptions thrown here are caught below, so they reach the caller only as a False
            ' result and a LastException message.
            If String.IsNullOrWhiteSpace(StreamName) Then Throw New ArgumentNullException("StreamName")
            If Not System.IO.File.Exists(FileName) Then Throw New FileNotFoundException()

            ' A non-NTFS volume returns False without touching LastException.
            If Not AlternateDataStreams.IsNTFS(FileName) Then Return False

            If AlternateDataStreams.AlternateDataStreamApiRead(FileName, StreamName, Data) Then Return True

            Return AlternateDataStreams.AlternateDataStreamCommandLineIO("/c more.com <", FileName, StreamName, Data)

        Catch ex As Exception

            ' LastException is assigned only here and in Write and is never cleared on success, so
            ' it holds the most recent failure.
            _LastException = ex.Message

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Writes a stream to a file.
    ''' </summary>
    ''' <param name="FileName">The target file</param>
    ''' <param name="StreamName">The stream name</param>
    ''' <param name="Data">The data</param>
    Public Shared Function Write(FileName As String, StreamName As String, Data As String) As Boolean

        Try

            If String.IsNullOrWhiteSpace(StreamName) Then Throw New ArgumentNullException("StreamName")
            If Not System.IO.File.Exists(FileName) Then Throw New FileNotFoundException()

            If Not AlternateDataStreams.IsNTFS(FileName) Then Return False

            If AlternateDataStreams.AlternateDataStreamApiWrite(FileName, StreamName, Data) Then Return True

            ' Builds "/c echo <escaped data>>file:stream" so the shell redirects echo output into
            ' the stream.
            Return AlternateDataStreams.AlternateDataStreamCommandLineIO("/c echo " & EscapeCommandText(Data) & ">", FileName, StreamName)

        Catch ex As Exception

            _LastException = ex.Message

        End Try

        Return False

    End Function

    Private Shared Function IsNTFS(fileName As String) As Boolean

        Dim sDirectoryName As String = fileName

        Dim bUseAppDirectory As Boolean = False

        Do

            Try

                ' GetDirectoryRoot turns "C:\data\a.txt" into "C:\", and the drive format is
                ' compared to "NTFS" ignoring case.
                Return String.Compare(My.Computer.FileSystem.GetDriveInfo(System.IO.Directory.GetDirectoryRoot(sDirectoryName)).DriveFormat, "NTFS", True) = 0

            Catch ex As Exception

                ' On failure, retry once with the application directory's drive; if that path also
                ' throws, the flag becomes False and the loop ends.
                bUseAppDirectory = sDirectoryName <> My.Application.Info.DirectoryPath
                sDirectoryName = My.Application.Info.DirectoryPath

            End Try

        Loop While bUseAppDirectory

        ' Reached only when both the file's drive and the application directory's drive could not
        ' be queried.
        Return False

    End Function

    ''' <summary>
    ''' Reads a stream from a file using NTFS API.
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sStreamName"></param>
    ''' <param name="sOutput"></param>
    Private Shared Function AlternateDataStreamApiRead(sFileName As String, sStreamName As String, ByRef sOutput As String) As Boolean

        Dim hFile As UInteger = CreateFile(sFileName & ":" & sStreamName, GENERIC_READ, FILE_SHARE_READ, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)

        ' UInteger.MaxValue is the failed-handle value, which sends Read to its command-line
        ' fallback.
        If hFile = UInteger.MaxValue Then Return False

        ' With a zero pointer for the high word, only the low 32 bits of the stream size are
        ' returned.
        Dim dwFileSize As UInteger = GetFileSize(hFile, IntPtr.Zero)
        Dim bFileData(dwFileSize - 1) As Byte

        Dim dwBytesRead As UInteger = 0
        ReadFile(hFile, bFileData, dwFileSize, dwBytesRead, IntPtr.Zero)
        CloseHandle(hFile)

        ' Decoded as ASCII, so any byte above 127 becomes "?".
        sOutput = Encoding.ASCII.GetString(bFileData)

        Return True

    End Function

    ''' <summary>
    ''' Writes a stream to a file using NTFS API.
    ''' </summary>
    ''' <param name="sFileName"></param>
    ''' <param name="sStreamName"></param>
    ''' <param name="sData"></param>
    Private Shared Function AlternateDataStreamApiWrite(sFileName As String, sStreamName As String, sData As String) As Boolean

        Dim dwBytesWritten As UInteger = 0
        ' CREATE_ALWAYS replaces any existing stream contents rather than appending.
        Dim hFile As UInteger = CreateFile(sFileName & ":" & sStreamName, GENERIC_WRITE, FILE_SHARE_WRITE, IntPtr.Zero, CREATE_ALWAYS, 0, IntPtr.Zero)
        Dim bFileData As Byte() = Encoding.ASCII.GetBytes(sData)
        Dim bSuccess As Boolean = WriteFile(hFile, bFileData, CUInt(bFileData.Length), dwBytesWritten, IntPtr.Zero)
        CloseHandle(hFile)

        ' A failed write raises a Win32Exception with the system error code, which Write catches
        ' into LastException.
        If Not bSuccess Then Throw New Win32Exception(Marshal.GetLastWin32Error())

        Return bSuccess

    End Function

    ''' <summary>
    ''' Writes a stream to a file using command-line commands.
    ''' </summary>
    ''' <param name="sArguments"></param>
    ''' <param name="sFileName"></param>
    ''' <param name="sStreamName"></param>
    Private Shared Function AlternateDataStreamCommandLineIO(sArguments As String, sFileName As String, sStreamName As String) As Boolean

        ' Passes Nothing as the output, so whatever the command prints is discarded.
        Return AlternateDataStreams.AlternateDataStreamCommandLineIO(sArguments, sFileName, sStreamName, Nothing)

    End Function

    ''' <summary>
    ''' Reads a stream from a file using command-line commands.
    ''' </summary>
    ''' <param name="sArguments"></param>
    ''' <param name="sFileName"></param>
    ''' <param name="sStreamName"></param>
    ''' <param name="sOutput"></param>
    Private Shared Function AlternateDataStreamCommandLineIO(sArguments As String, sFileName As String, sStreamName As String, ByRef sOutput As String) As Boolean

        ' For arguments "/c more.com <", file "C:\a.txt" and stream "s", the command line is "/c
        ' more.com <C:\a.txt:s", with shell metacharacters in the names caret-escaped.
        Dim oInfo As New ProcessStartInfo("cmd.exe", sArguments & EscapeCommandText(sFileName) & ":" & EscapeCommandText(sStreamName))

        oInfo.CreateNoWindow = True
        oInfo.RedirectStandardOutput = True
        oInfo.RedirectStandardInput = True
        oInfo.UseShellExecute = False

        Using oProc As New Process()

            oProc.StartInfo = oInfo
            oProc.Start()
            ' The whole standard output is read before the process is disposed; Trim removes
            ' surrounding whitespace, including echo's trailing newline.
            sOutput = oProc.StandardOutput.ReadToEnd().Trim

        End Using

        Return True

    End Function

    ''' <summary>
    ''' Escapes command shell special characters so that text is taken literally.
    ''' </summary>
    ''' <param name="sText"></param>
    Private Shared Function EscapeCommandText(sText As String) As String

        ' Null or empty input is returned unchanged.
        If String.IsNullOrEmpty(sText) Then Return sText

        Dim oBuilder As New StringBuilder()

        For Each [cChar] As Char In sText
            ' Each of ^ & | < > % and the double quote gets a caret prefix, so "a&b" becomes
            ' "a^&b" and "50%" becomes "50^%".
            If "^&|<>%""".IndexOf([cChar]) >= 0 Then oBuilder.Append("^"c)
            oBuilder.Append([cChar])
        Next

        Return oBuilder.ToString()

    End Function

#End Region

End Class
