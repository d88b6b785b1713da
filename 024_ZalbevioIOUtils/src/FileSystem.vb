Option Strict On
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Threading

''' <summary>
''' ComClass exposes the public members to COM clients. The three GUIDs below are the registered
''' class, interface and event identities, so changing any of them breaks clients registered against
''' the old values.
''' </summary>
<ComClass(FileSystem.ClassId, FileSystem.InterfaceId, FileSystem.EventsId)> _
Public Class FileSystem

#Region "COM GUIDs"
    Public Const ClassId As String = "DAFF40B6-C7EE-4AA5-AFE5-4436D913B90B"
    Public Const InterfaceId As String = "A8862FF4-94D6-4D16-9EB7-2BCD5AC454B9"
    Public Const EventsId As String = "091C767C-1E49-4C71-8C87-E20F4A0E5D0E"
#End Region

    ''' <summary>
    ''' Moves file with specified number of retries
    ''' </summary>
    Public Sub MoveFileWithRetries(sSourceFile As String, sDestFile As String, _
                                  Optional ByVal iMaxRetries As Integer = 10)
        Try
            ' The source is checked once before the loop, so a missing source fails at once
            ' instead of using up retries.
            If Not File.Exists(sSourceFile) Then
                Throw New FileNotFoundException()
            End If
            Dim iRetries As Integer ' Default (0) 
            While True
                Try
                    ' The source is deleted only after the copy succeeds. If that delete fails,
                    ' the next attempt removes and rewrites the destination, so each pass can
                    ' safely be repeated.
                    If File.Exists(sDestFile) Then
                        File.Delete(sDestFile)
                    End If
                    System.IO.File.Copy(sSourceFile, sDestFile, True)
                    System.IO.File.Delete(sSourceFile)
                    Exit While
                Catch ex As Exception
                    iRetries += 1
                    ' A failed attempt rethrows only after iMaxRetries retries. With the default
                    ' of 10 that means 11 attempts and about 1 s of 100 ms pauses. A value of 0 or
                    ' less gives a single attempt.
                    If iRetries > iMaxRetries Then
                        Throw
                    End If
                    Thread.Sleep(100)
                End Try
            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Recursively copy folder with specified retry count
    ''' </summary>
    Public Sub CopyFolderWithRetries(sSourceFolder As String, sDestFolder As String, _
                                    Optional ByVal iMaxRetries As Integer = 10, _
                                    Optional ByVal bOnlyIfNewer As Boolean = False)
        Try
            ' A missing source folder raises DirectoryNotFoundException. The destination folder is
            ' created if it is absent.
            If Not Directory.Exists(sSourceFolder) Then
                Throw New DirectoryNotFoundException()
            End If
            If Not Directory.Exists(sDestFolder) Then
                Directory.CreateDirectory(sDestFolder)
            End If
            ' Files are copied before subfolders, and each file gets its own retry budget. A file
            ' that still fails stops the whole copy and leaves the items already copied in place.
            Dim oDirInfo As New DirectoryInfo(sSourceFolder)
            ' Copy files
            For Each oFileInfo As FileInfo In oDirInfo.GetFiles()
                Dim sDestFile As String = Path.Combine(sDestFolder, oFileInfo.Name)
                CopyFileWithRetries(oFileInfo.FullName, sDestFile, iMaxRetries, bOnlyIfNewer)
            Next
            ' Copy subdirectories
            For Each oSubDirInfo As DirectoryInfo In oDirInfo.GetDirectories()
                ' Recursion follows the folder depth and passes the same retry and newer-only
                ' settings down.
                Dim sDestSubDir As String = Path.Combine(sDestFolder, oSubDirInfo.Name)
                ' Recurse
                CopyFolderWithRetries(oSubDirInfo.FullName, sDestSubDir, iMaxRetries, bOnlyIfNewer)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies file with specified number of retries
    ''' </summary>
    Public Sub CopyFileWithRetries(sSourceFile As String, sDestFile As String, _
                                  Optional ByVal iMaxRetries As Integer = 10, _
                                  Optional ByVal bOnlyIfNewer As Boolean = False)
        Try
            If Not File.Exists(sSourceFile) Then
                Throw New FileNotFoundException()
            End If
            ' Verify that IF "onlyifnewer" is requested that it is in fact newer
            Dim bCopyRequired As Boolean = True
            If bOnlyIfNewer Then
                If (File.Exists(sDestFile)) Then
                    Dim dtSourceModified As Date = New FileInfo(sSourceFile).LastWriteTimeUtc
                    Dim dtDestModified As Date = New FileInfo(sDestFile).LastWriteTimeUtc
                    ' With bOnlyIfNewer, an existing destination is skipped unless the source's
                    ' UTC write time is strictly later. Equal times count as not newer. UTC keeps
                    ' local clock shifts out of the comparison.
                    bCopyRequired = dtSourceModified.CompareTo(dtDestModified) > 0
                End If
            End If
            If bCopyRequired Then
                Dim iRetries As Integer ' Default (0) 
                While True
                    Try
                        ' Overwrite is allowed, so an existing destination is replaced.
                        System.IO.File.Copy(sSourceFile, sDestFile, True)
                        Exit While
                    Catch ex As Exception
                        iRetries += 1
                        If iRetries > iMaxRetries Then
                            Throw
                        End If
                        Thread.Sleep(100)
                    End Try
                End While
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes file with specified number of retries
    ''' </summary>
    Public Sub DeleteFileWithRetries(sFile As String, _
                                   Optional ByVal iMaxRetries As Integer = 10)
        Try
            Dim iRetries As Integer ' Default (0) 
            While True
                Try
                    ' A file that does not exist counts as success, so deleting an absent path
                    ' never throws.
                    If File.Exists(sFile) Then
                        File.Delete(sFile)
                    End If
                    Exit While
                Catch ex As Exception
                    iRetries += 1
                    If iRetries > iMaxRetries Then
                        Throw
                    End If
                    Thread.Sleep(100)
                End Try
            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Copies file with specified file lock and retries
    ''' </summary>
    Public Sub CopyFileWithLocksAndRetries(sSourceFile As String, sDestFile As String, _
                                           Optional ByVal iMaxRetries As Integer = 10, _
                                           Optional ByVal bOnlyIfNewer As Boolean = False)
        Try
            If Not File.Exists(sSourceFile) Then
                Throw New FileNotFoundException()
            End If
            ' Verify that IF "onlyifnewer" is requested that it is in fact newer
            Dim bCopyRequired As Boolean = True
            If bOnlyIfNewer Then
                If (File.Exists(sDestFile)) Then
                    Dim dtSourceModified As Date = New FileInfo(sSourceFile).LastWriteTimeUtc
                    Dim dtDestModified As Date = New FileInfo(sDestFile).LastWriteTimeUtc
                    bCopyRequired = dtSourceModified.CompareTo(dtDestModified) > 0
                End If
            End If
            If bCopyRequired Then
                Dim iRetries As Integer ' Default (0) 
                While True
                    Try
                        ' Only the destination is locked. LockFileOrWait can wait several seconds,
                        ' and a False result is not treated as an error, so the copy still runs
                        ' without a lock.
                        Dim bDestLockApplied As Boolean = LockFileOrWait(sDestFile)
                        Try
                            File.Copy(sSourceFile, sDestFile, True)
                            ' Exit While inside Try still runs the Finally, so the lock is
                            ' released on success as well.
                            Exit While
                        Catch ex As Exception
                            Throw
                        Finally
                            ' The lock is removed only if this call created it. A copy error
                            ' passes through this Finally to the outer Catch, which counts a retry
                            ' and takes the lock again on the next pass.
                            If bDestLockApplied Then bDestLockApplied = Not UnlockFile(sDestFile)
                        End Try
                    Catch ex As Exception
                        iRetries += 1
                        If iRetries > iMaxRetries Then
                            Throw
                        End If
                        Thread.Sleep(100)
                    End Try
                End While
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Moves a file from a source to destination location using file locks and retries 
    ''' to ensure concurrency.
    ''' </summary>
    Public Sub MoveFileWithLocksAndRetries(sSourceFile As String, sDestFile As String, _
                                           Optional ByVal iMaxRetries As Integer = 10)
        Try
            If Not File.Exists(sSourceFile) Then
                Throw New FileNotFoundException()
            End If
            Dim iRetries As Integer ' Default (0)
            While True
                Try
                    ' The destination is locked before the source. Locks that callers take in
                    ' another order are only broken by the stale-lock timeout in LockFileOrWait.
                    Dim bDestLockApplied As Boolean = LockFileOrWait(sDestFile)
                    Dim bSourceLockApplied As Boolean = LockFileOrWait(sSourceFile)
                    Try
                        If File.Exists(sDestFile) Then
                            File.Delete(sDestFile)
                        End If
                        File.Copy(sSourceFile, sDestFile, True)
                        File.Delete(sSourceFile)
                        Exit While
                    Catch ex As Exception
                        Throw
                    Finally
                        ' Locks are released in the reverse of the order they were taken.
                        If bSourceLockApplied Then bSourceLockApplied = Not UnlockFile(sSourceFile)
                        If bDestLockApplied Then bDestLockApplied = Not UnlockFile(sDestFile)
                    End Try
                Catch ex As Exception
                    iRetries += 1
                    If iRetries > iMaxRetries Then
                        Throw
                    End If
                    Thread.Sleep(100)
                End Try
            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Attempts to delete a specified file a max number of times.
    ''' </summary>
    Public Sub DeleteFileWithLocksAndRetries(sFile As String, _
                                             Optional ByVal iMaxRetries As Integer = 10)
        Try
            Dim iRetries As Integer ' Default (0) 
            While True
                Try
                    ' The lock file sits beside the target and is removed in the Finally, so a
                    ' successful delete leaves no ".lck" behind when this call created the lock.
                    Dim bLockApplied As Boolean = LockFileOrWait(sFile)
                    Try
                        If File.Exists(sFile) Then
                            File.Delete(sFile)
                        End If
                        Exit While
                    Catch ex As Exception
                        Throw
                    Finally
                        If bLockApplied Then bLockApplied = Not UnlockFile(sFile)
                    End Try
                Catch ex As Exception
                    iRetries += 1
                    If iRetries > iMaxRetries Then
                        Throw
                    End If
                    Thread.Sleep(100)
                End Try
            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Tests to see if a file is locked for use. Returns true if locked false if not.
    ''' </summary>
    Public Function IsFileLocked(fileName As String) As Boolean
        Dim bLocked As Boolean
        Try
            ' Every lock method here uses the same convention. A lock is an empty file named after
            ' the target plus ".lck"; for example, "C:\data\a.db" is locked by "C:\data\a.db.lck".
            Dim sLockName As String = fileName + ".lck"
            ' If file exists but no lock then false
            If File.Exists(fileName) Then
                ' Only the existence of the lock file matters. Its content and age are not
                ' checked.
                bLocked = File.Exists(sLockName)
            Else
                ' Delete unnecessary lock file if left behind
                If File.Exists(sLockName) Then File.Delete(sLockName)
                ' A lock whose target is gone is deleted as a side effect. This query can
                ' therefore change the folder, and it throws if that delete fails.
                bLocked = False
            End If
        Catch ex As Exception
            Throw
        End Try
        Return bLocked
    End Function

    ''' <summary>
    ''' Creates lock file for another file. Function returns true if the lock is 
    ''' applied or false if not.
    ''' </summary>
    Public Function LockFile(fileName As String) As Boolean
        Dim bLockApplied As Boolean
        Try
            ' Return false if no directory or file specified
            If String.IsNullOrWhiteSpace(fileName) OrElse Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                ' Null, blank, or a path whose folder does not exist returns False rather than
                ' throwing.
                bLockApplied = False
            Else
                Dim sLockName As String = fileName + ".lck"
                ' An existing lock returns False at once, with no waiting.
                If Not File.Exists(sLockName) Then
                    Try
                        Using fs As FileStream = New FileStream(sLockName, FileMode.CreateNew)
                            ' Lock created
                        End Using
                        bLockApplied = True
                    Catch
                        ' Failed to lock
                        bLockApplied = False
                    End Try
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        Return bLockApplied
    End Function

    ''' <summary>
    ''' Tests to see if a file is locked for use. If locked then retries a max number of 
    ''' times until the lock is released and then the function returns true. If the lock 
    ''' is not released the function returns false.
    ''' </summary>
    Public Function WaitUntilUnlocked(fileName As String, _
                                      Optional ByVal maxRetries As Integer = 50) As Boolean
        Dim bUnlocked As Boolean
        Try
            ' Return false if no directory or file specified
            If String.IsNullOrWhiteSpace(fileName) OrElse Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                bUnlocked = False
            Else
                Dim sLockName As String = fileName + ".lck"
                ' Wait for unlock (max tries)
                Dim iFails As Integer '(default 0)
                ' The lock is polled every 100 ms. The default of 50 gives about 5 s before the
                ' lock is treated as stale.
                While File.Exists(sLockName) AndAlso (iFails < maxRetries)
                    iFails += 1
                    Thread.Sleep(100)
                End While
                ' If still locked remove the stale lock
                If File.Exists(sLockName) And iFails = maxRetries Then
                    Try
                        ' A lock still present after all polls is deleted as abandoned, whoever
                        ' created it. A failed delete is ignored.
                        File.Delete(sLockName)
                    Catch
                        ' Ignore error if another process jumped in front
                    End Try
                End If
                ' Returns True when no lock file remains, including when there never was one.
                bUnlocked = Not File.Exists(sLockName)
            End If
        Catch ex As Exception
            Throw
        End Try
        Return bUnlocked
    End Function

    ''' <summary>
    ''' Creates a lock. If the lock is already in place then retries a max number of 
    ''' times until the lock is free. If unable to establish a lock the function returns 
    ''' false otherwise it returns true.
    ''' </summary>
    Public Function LockFileOrWait(fileName As String, _
                                   Optional ByVal maxRetries As Integer = 50) As Boolean
        Dim bLockApplied As Boolean
        Try
            ' Return false if no directory or file specified
            If String.IsNullOrWhiteSpace(fileName) OrElse Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                bLockApplied = False
            Else
                Dim sLockName As String = fileName + ".lck"
                ' Wait for unlock (max tries)
                Dim iFails As Integer  '(default 0)
                ' First phase: wait up to maxRetries × 100 ms for an existing lock, then delete it
                ' as stale.
                While File.Exists(sLockName) AndAlso (iFails < maxRetries)
                    iFails += 1
                    Thread.Sleep(100)
                End While
                ' If still locked remove the stale lock
                If File.Exists(sLockName) And iFails = maxRetries Then
                    Try
                        File.Delete(sLockName)
                    Catch
                        ' Ignore error if another process jumped in front
                    End Try
                End If
                ' Second phase: wait again if a lock has reappeared, then try to create it. Each
                ' failed creation adds to iFails with a 100 ms pause. The loop ends on success or
                ' once iFails reaches maxRetries.
                Dim iLocks As Integer '(default 0)
                Do
                    ' Wait for unlock (assume another process jumped in front)
                    While File.Exists(sLockName) And iLocks < maxRetries And iFails < maxRetries
                        If iLocks = 0 Then iFails = 0
                        iLocks += 1
                        Thread.Sleep(100)
                    End While
                    ' Attempt lock
                    Try
                        ' Creating the empty file is the lock. The stream is closed at once, so no
                        ' handle stays open on the lock file.
                        Using fs As FileStream = New FileStream(sLockName, FileMode.CreateNew)
                            ' Lock created
                        End Using
                        ' Locked
                        bLockApplied = True
                    Catch
                    End Try
                    ' Try again if an error, but insert a delay
                    If Not bLockApplied Then
                        iFails += 1
                        Thread.Sleep(100)
                    End If
                Loop Until (bLockApplied = True) Or (iFails >= maxRetries)
                ' The result is read back from disk, so it is True only when this call created a
                ' lock file that still exists at the end.
                bLockApplied = bLockApplied AndAlso File.Exists(sLockName)
            End If
        Catch ex As Exception
            Throw
        End Try
        Return bLockApplied
    End Function

    ''' <summary>
    ''' Nixes a lock after attempting to release it for max number of retry attempts.
    ''' </summary>
    Public Function UnlockFile(fileName As String, _
                               Optional ByVal maxRetries As Integer = 20) As Boolean
        Dim bLockReleased As Boolean
        Try
            ' Return if no directory or file specified
            If String.IsNullOrWhiteSpace(fileName) OrElse Not Directory.Exists(Path.GetDirectoryName(fileName)) Then
                bLockReleased = False
            Else
                Dim sLockName As String = fileName + ".lck"
                ' Try to delete the lock file progressively
                If File.Exists(sLockName) Then
                    Try
                        ' One immediate delete attempt, then up to maxRetries more at 100 ms
                        ' intervals. The default of 20 is about 2 s.
                        File.Delete(sLockName)
                    Catch
                        ' Ignore error if another process jumped in front by grabbing the lock
                    End Try
                End If
                Dim iRetries As Integer '(default 0)
                While File.Exists(sLockName) AndAlso (iRetries < maxRetries)
                    iRetries += 1
                    Thread.Sleep(100)
                    Try
                        File.Delete(sLockName)
                    Catch
                        ' Ignore error if another process jumped in front by grabbing the lock
                    End Try
                End While
                ' True when no lock file remains, including when none existed.
                bLockReleased = Not File.Exists(sLockName)
            End If
        Catch ex As Exception
            ' Any error becomes False instead of being rethrown. Callers release locks inside
            ' Finally blocks, and a throw there would replace the exception already in flight.
            bLockReleased = False
        End Try
        Return bLockReleased
    End Function

End Class
