''' <summary>024: the SQL server list, the cloud folders and the .lck file locks of Zalbevio.IO.Utils.</summary>
Module IOUtilsCommands

    ''' <summary>
    ''' Registers three commands. Each prints what the Zalbevio.IO.Utils calls return and gives exit
    ''' code 0; an exception from any call is left for Main, which turns it into exit code 1.
    ''' </summary>
    Sub Register()
        Add("sql-servers", Function(a)
                               Dim servers As New Zalbevio.IO.Utils.SQLServers()
                               ' The first argument, when given, goes to Enumerate as it is; with
                               ' no argument a tab character is passed instead.
                               Console.WriteLine("SQL servers: " & servers.Enumerate(If(a.Length > 0, a(0), vbTab)))
                               Return 0
                           End Function)
        Add("cloud-folders", Function(a)
                                 Dim dropbox As New Zalbevio.IO.Utils.Dropbox()
                                 ' Dropbox, SkyDrive and GoogleDrive are each made new and
                                 ' reported in the same way, one line each, in this order.
                                 Console.WriteLine("Dropbox installed: " & dropbox.Installed & ", folder: " & dropbox.Folder())
                                 Dim skyDrive As New Zalbevio.IO.Utils.SkyDrive()
                                 Console.WriteLine("SkyDrive installed: " & skyDrive.Installed & ", folder: " & skyDrive.Folder())
                                 Dim googleDrive As New Zalbevio.IO.Utils.GoogleDrive()
                                 Console.WriteLine("GoogleDrive installed: " & googleDrive.Installed & ", folder: " & googleDrive.Folder())
                                 Return 0
                             End Function)
        ' file-lock <file> [<destination>]: lock, report, unlock, lock-or-wait, wait, then move with locks and retries.
        Add("file-lock", Function(a)
                             Dim fs As New Zalbevio.IO.Utils.FileSystem()
                             ' The full path is worked out once, so every lock call gets the same
                             ' absolute name however a(0) was written. A missing argument throws
                             ' here, before any lock is taken.
                             Dim file = Path.GetFullPath(a(0))
                             Console.WriteLine("LockFile: " & fs.LockFile(file))
                             Console.WriteLine("IsFileLocked: " & fs.IsFileLocked(file))
                             ' A second LockFile while the first lock is still held shows what
                             ' LockFile reports for an already locked file.
                             Console.WriteLine("LockFile again: " & fs.LockFile(file))
                             Console.WriteLine("UnlockFile: " & fs.UnlockFile(file))
                             Console.WriteLine("IsFileLocked: " & fs.IsFileLocked(file))
                             Console.WriteLine("LockFileOrWait: " & fs.LockFileOrWait(file))
                             Console.WriteLine("UnlockFile: " & fs.UnlockFile(file))
                             ' UnlockFile runs after LockFileOrWait, so WaitUntilUnlocked is
                             ' called only after this process has released its own lock.
                             Console.WriteLine("WaitUntilUnlocked: " & fs.WaitUntilUnlocked(file))
                             If a.Length > 1 Then
                                 fs.MoveFileWithLocksAndRetries(file, Path.GetFullPath(a(1)))
                                 ' File.Exists on the source shows whether the move left the
                                 ' original behind. a(1) is checked as given, which resolves
                                 ' against the current folder just as GetFullPath did.
                                 Console.WriteLine("Moved to " & Path.GetFullPath(a(1)) & ": " & IO.File.Exists(a(1)) & ", source left: " & IO.File.Exists(file))
                             End If
                             Return 0
                         End Function)
    End Sub

End Module
