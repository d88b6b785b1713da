' Stand-in for the dznet zip component (dznet.classes CDZipNET and CDUnZipNET), a commercial zip
' library that is not served. Setting ActionDZ runs the action at once, as the component does; the
' zip work is done by DotNetZip (Ionic.Zip), with ZipCrypto passwords for EncryptCode/DecryptCode.
' ItemList is the component's list of file names, each in double quotes, separated by spaces.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Ionic.Zip

Namespace dznet.classes

    Public Delegate Sub StatusEventHandler(ByVal ItemName As String, ByVal Percent As Integer, ByRef Cancel As Integer)

    Public Class CDZipNET

        Public Enum DZACTION
            aZIPAdd = 1
        End Enum

        Public Enum ZIPRESPONSE
            zrOK = 0
            zrNothingToDo = 1
            zrFileError = 2
            zrUserCancel = 3
        End Enum

        Public Event ZipMajorStatus As StatusEventHandler
        ''' <summary>
        ''' Never raised in this stub; AllQuiet and NoDirectoryEntriesFlag are likewise kept but
        ''' never read, so setting them has no effect here, unlike in the component.
        ''' </summary>
        Public Event ZipMinorStatus As StatusEventHandler

        Public Property ZIPFile As String = ""
        Public Property ItemList As String = ""
        Public Property EncryptFlag As Boolean
        Public Property EncryptCode As String = ""
        Public Property Comment As String = ""
        Public Property AddCommentFlag As Boolean
        Public Property NoDirectoryNamesFlag As Boolean
        Public Property NoDirectoryEntriesFlag As Boolean
        Public Property AllQuiet As Boolean
        Public Property MajorStatusFlag As Boolean
        Public Property ErrorCode As ZIPRESPONSE = ZIPRESPONSE.zrOK

        Public Property ActionDZ As DZACTION
            Get
                Return m_Action
            End Get
            Set(ByVal value As DZACTION)
                m_Action = value
                ErrorCode = AddItems()
            End Set
        End Property
        Private m_Action As DZACTION

        Private Function AddItems() As ZIPRESPONSE
            Dim items As List(Of String) = Regex.Matches(ItemList, """([^""]+)""|(\S+)").Cast(Of Match)().Select(Function(m) If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value)).ToList()
            If items.Count = 0 Then Return ZIPRESPONSE.zrNothingToDo
            Try
                Using archive As Ionic.Zip.ZipFile = If(File.Exists(ZIPFile), Ionic.Zip.ZipFile.Read(ZIPFile), New Ionic.Zip.ZipFile())
                    If EncryptFlag AndAlso Not String.IsNullOrEmpty(EncryptCode) Then
                        archive.Password = EncryptCode
                        archive.Encryption = EncryptionAlgorithm.PkzipWeak
                    End If
                    If AddCommentFlag Then archive.Comment = Comment
                    For i As Integer = 0 To items.Count - 1
                        Dim cancel As Integer = 0
                        If MajorStatusFlag Then RaiseEvent ZipMajorStatus(items(i), CInt(100 * i / items.Count), cancel)
                        If cancel <> 0 Then Return ZIPRESPONSE.zrUserCancel
                        Dim folder As String = If(NoDirectoryNamesFlag, "", Path.GetDirectoryName(Path.GetFullPath(items(i))).Substring(Path.GetPathRoot(Path.GetFullPath(items(i))).Length))
                        archive.UpdateFile(items(i), folder)
                    Next
                    archive.Save(ZIPFile)
                End Using
                Return ZIPRESPONSE.zrOK
            Catch ex As Exception
                Return ZIPRESPONSE.zrFileError
            End Try
        End Function
    End Class

    Public Class CDUnZipNET

        Public Enum DUZACTION
            dualOpenZip = 1
            duaViewIndexed = 2
            duaExtractIndexed = 3
        End Enum

        Public Enum UNZIPRESPONSE
            urOK = 0
            urNothingToDo = 1
            urFileError = 2
            urBadPassword = 3
            urUserCancel = 4
        End Enum

        Public Event UnZipMajorStatus As StatusEventHandler
        ''' <summary>
        ''' UnZipMinorStatus is raised only once per extraction, at 0 percent, and Filespec,
        ''' UseEncodedBinary, WaitSeconds, AllQuiet and QuietFlag are kept but never read, so
        ''' setting them has no effect here.
        ''' </summary>
        Public Event UnZipMinorStatus As StatusEventHandler

        Private m_Entries As New List(Of ZipEntry)

        Public Property ZIPFile As String = ""
        Public Property Destination As String = ""
        Public Property Filespec As String = "*.*"
        Public Property DecryptFlag As Boolean
        Public Property DecryptCode As String = ""
        Public Property OverwriteFlag As Boolean
        Public Property NoDirectoryItemsFlag As Boolean
        Public Property UseEncodedBinary As Boolean
        Public Property WaitSeconds As Integer
        Public Property AllQuiet As Boolean
        Public Property QuietFlag As Boolean
        Public Property MajorStatusFlag As Boolean
        Public Property MinorStatusFlag As Boolean
        Public Property UnZIPIndex As Integer
        Public Property ErrorCode As UNZIPRESPONSE = UNZIPRESPONSE.urOK
        ''' <summary>Entries found by dualOpenZip.</summary>
        Public ReadOnly Property ReturnCount As Integer
            Get
                Return m_Entries.Count
            End Get
        End Property
        ''' <summary>Name of the entry at UnZIPIndex, set by duaViewIndexed.</summary>
        Public Property zi_FileName As String = ""

        Public Property ActionDZ As DUZACTION
            Get
                Return m_Action
            End Get
            Set(ByVal value As DUZACTION)
                m_Action = value
                Try
                    ErrorCode = Run(value)
                Catch ex As BadPasswordException
                    ErrorCode = UNZIPRESPONSE.urBadPassword
                Catch ex As Exception
                    ErrorCode = UNZIPRESPONSE.urFileError
                End Try
            End Set
        End Property
        Private m_Action As DUZACTION

        Private Function Run(ByVal action As DUZACTION) As UNZIPRESPONSE
            Select Case action
                Case DUZACTION.dualOpenZip
                    Using archive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(ZIPFile)
                        m_Entries = archive.Entries.Where(Function(e) Not e.IsDirectory).ToList()
                    End Using
                    Return UNZIPRESPONSE.urOK
                Case DUZACTION.duaViewIndexed
                    If UnZIPIndex < 0 OrElse UnZIPIndex >= m_Entries.Count Then Return UNZIPRESPONSE.urNothingToDo
                    zi_FileName = m_Entries(UnZIPIndex).FileName
                    Return UNZIPRESPONSE.urOK
                Case Else
                    If UnZIPIndex < 0 OrElse UnZIPIndex >= m_Entries.Count Then Return UNZIPRESPONSE.urNothingToDo
                    Using archive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(ZIPFile)
                        Dim entry As ZipEntry = archive(m_Entries(UnZIPIndex).FileName)
                        Dim cancel As Integer = 0
                        If MinorStatusFlag Then RaiseEvent UnZipMinorStatus(entry.FileName, 0, cancel)
                        If cancel <> 0 Then Return UNZIPRESPONSE.urUserCancel
                        If NoDirectoryItemsFlag Then entry.FileName = Path.GetFileName(entry.FileName)
                        Dim overwrite As ExtractExistingFileAction = If(OverwriteFlag, ExtractExistingFileAction.OverwriteSilently, ExtractExistingFileAction.DoNotOverwrite)
                        If DecryptFlag Then entry.ExtractWithPassword(Destination, overwrite, DecryptCode) Else entry.Extract(Destination, overwrite)
                        If MajorStatusFlag Then RaiseEvent UnZipMajorStatus(entry.FileName, 100, cancel)
                    End Using
                    Return UNZIPRESPONSE.urOK
            End Select
        End Function
    End Class

End Namespace
