Public Class FileSystemTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder; the N format
    ''' gives 32 hex digits with no dashes.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "iou-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly fs As New Zalbevio.IO.Utils.FileSystem()

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function NewFile(name As String, text As String) As String
        Dim f = Path.Combine(dir, name)
        File.WriteAllText(f, text)
        Return f
    End Function

    Private Sub UnlockLater(f As String)
        ' The task is not awaited, so the caller goes straight into its blocking call while the
        ' 400 ms sleep runs.
        Threading.Tasks.Task.Run(Sub()
                                     Threading.Thread.Sleep(400)
                                     fs.UnlockFile(f)
                                 End Sub)
    End Sub

    <Fact>
    Public Sub LockMakesFileLockedAndLockFileOrWaitWaitsForTheUnlock()
        Dim f = NewFile("a.txt", "a")
        Assert.True(fs.LockFile(f))
        Assert.True(fs.IsFileLocked(f))
        Assert.False(fs.LockFile(f))
        UnlockLater(f)
        Dim watch = Stopwatch.StartNew()
        Assert.True(fs.LockFileOrWait(f))
        ' The 300 ms floor shows that the call really waited for the delayed unlock rather than
        ' returning at once.
        Assert.InRange(watch.ElapsedMilliseconds, 300, 4000)
        Assert.True(fs.IsFileLocked(f))
        Assert.True(fs.UnlockFile(f))
        Assert.False(fs.IsFileLocked(f))
    End Sub

    <Fact>
    Public Sub WaitUntilUnlockedRemovesALockThatOutlastsItsRetries()
        Dim f = NewFile("a.txt", "a")
        fs.LockFile(f)
        ' Nothing unlocks this file, so a True result after 3 retries, with no .lck file left,
        ' shows that the method removed the stale lock itself.
        Assert.True(fs.WaitUntilUnlocked(f, 3))
        Assert.False(File.Exists(f & ".lck"))
    End Sub

    <Fact>
    Public Sub IsFileLockedDeletesTheLockOfAMissingFile()
        Dim f = Path.Combine(dir, "gone.txt")
        File.WriteAllText(f & ".lck", "")
        Assert.False(fs.IsFileLocked(f))
        Assert.False(File.Exists(f & ".lck"))
    End Sub

    <Fact>
    Public Sub MoveWithRetriesReplacesAnExistingTarget()
        Dim source = NewFile("s.txt", "new")
        Dim target = NewFile("t.txt", "old")
        fs.MoveFileWithRetries(source, target)
        Assert.False(File.Exists(source))
        Assert.Equal("new", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub MoveWithRetriesFailsAtOnceForAMissingSource()
        Dim watch = Stopwatch.StartNew()
        Assert.Throws(Of FileNotFoundException)(Sub() fs.MoveFileWithRetries(Path.Combine(dir, "none"), Path.Combine(dir, "t")))
        ' The 90 ms ceiling shows that a missing source is reported at once, without the retry
        ' delays that the next test measures.
        Assert.InRange(watch.ElapsedMilliseconds, 0, 90)
    End Sub

    <Fact>
    Public Sub MoveWithRetriesRethrowsAfterItsRetriesAndKeepsTheSource()
        Dim source = NewFile("s.txt", "data")
        Dim target = Path.Combine(dir, "missing", "t.txt")
        Dim watch = Stopwatch.StartNew()
        Assert.Throws(Of DirectoryNotFoundException)(Sub() fs.MoveFileWithRetries(source, target, 2))
        ' With 2 retries the exception escapes only after at least 180 ms of waiting, and the
        ' failed move must leave the source text intact.
        Assert.InRange(watch.ElapsedMilliseconds, 180, 2000)
        Assert.Equal("data", File.ReadAllText(source))
    End Sub

    <Fact>
    Public Sub MoveWithLocksWaitsForALockedSourceAndLeavesNoLocks()
        Dim source = NewFile("s.txt", "new")
        Dim target = NewFile("t.txt", "old")
        fs.LockFile(source)
        UnlockLater(source)
        fs.MoveFileWithLocksAndRetries(source, target)
        Assert.False(File.Exists(source))
        Assert.Equal("new", File.ReadAllText(target))
        ' No lock file of any name is left in the folder once the move ends.
        Assert.Empty(Directory.GetFiles(dir, "*.lck"))
    End Sub

End Class
