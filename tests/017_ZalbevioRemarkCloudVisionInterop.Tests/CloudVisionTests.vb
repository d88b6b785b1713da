Imports System.Drawing

''' <summary>Starts the local stand-in of the three cloud services and draws an image of one printed word.</summary>
Public Class LocalCloudVision
    Implements IDisposable

    ''' <summary>
    ''' The read test compares each engine's trimmed text with this word, so changing it changes
    ''' what every service must recognise.
    ''' </summary>
    Public Const Word As String = "Remark"
    ''' <summary>
    ''' A new random key for each fixture; the wrong-key test expects Unauthorized from any engine
    ''' built with a different key.
    ''' </summary>
    Public ReadOnly Key As String = Guid.NewGuid().ToString("N")
    Public ReadOnly Address As String
    ''' <summary>
    ''' A unique file name in the temp folder, so fixtures do not share an image; Dispose deletes
    ''' it.
    ''' </summary>
    Public ReadOnly Image As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
    ''' <summary>
    ''' Field initialisers run before the constructor body, so the listener has already started with
    ''' Key when New reads its prefix.
    ''' </summary>
    Private ReadOnly listener As Net.HttpListener = CloudVisionService.Service.Start(0, Key)

    Public Sub New()
        ' The trailing slash is trimmed so that settings built from Address, such as the "/token"
        ' URI, do not get a double slash.
        Address = listener.Prefixes.First().TrimEnd("/"c)
        ' Black text on a cleared white canvas keeps the word high in contrast; Using disposes the
        ' bitmap, the graphics and the font once the PNG is saved.
        Using bitmap As New Bitmap(480, 160), g = Graphics.FromImage(bitmap), font As New Font(FontFamily.GenericSansSerif, 48)
            g.Clear(Color.White)
            g.DrawString(Word, font, Brushes.Black, 40, 40)
            bitmap.Save(Image, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>An engine set up as the main program sets it, pointed at the local service.</summary>
    Public Function NewEngine(key As String) As Engine
        ' Every credential field receives the same key argument, so one value decides whether all
        ' three services accept the engine; every host is Address, and the service-account JSON
        ' carries the key as private_key_id with token_uri under Address.
        Return New Engine With {
            .AbbyyApplicationId = "remark", .AbbyyPassword = key, .AbbyyHost = Address,
            .GoogleCredentials = "{""type"":""service_account"",""private_key_id"":""" & key & """,""token_uri"":""" & Address & "/token""}",
            .MicrosoftEndpoint = Address, .MicrosoftSubscriptionKey = key}
    End Function

    ''' <summary>
    ''' The listener is stopped before the image file is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
        File.Delete(Image)
    End Sub
End Class

''' <summary>
''' As an xUnit class fixture, one LocalCloudVision (listener and image) is shared by every test
''' here and disposed after the last one.
''' </summary>
Public Class CloudVisionTests
    Implements IClassFixture(Of LocalCloudVision)

    Private ReadOnly cloud As LocalCloudVision

    Public Sub New(cloud As LocalCloudVision)
        Me.cloud = cloud
    End Sub

    ''' <summary>Starts a read and waits for the ReturnResults event of its task.</summary>
    Private Shared Function ReadAndWait(engine As Engine, type As Engine.ReadType, image As String, Optional afterStart As Action = Nothing) As Results
        ' Read fills taskId through its third argument, and the handler passes on only the event
        ' whose id matches it; TrySetResult ignores any later event for the same task.
        Dim done As New TaskCompletionSource(Of Results)
        Dim taskId As String = Nothing
        AddHandler engine.ReturnResults, Sub(id, results) If id = taskId Then done.TrySetResult(results)
        ' Read only queues the work and must report Queued; results arrive later through
        ' ReturnResults, and afterStart runs once the task is queued.
        Assert.Equal(Engine.ReadStatus.Queued, engine.Read(image, type, taskId))
        afterStart?.Invoke()
        ' Wait returns False after 60 seconds, so a read that never reports fails with a message
        ' instead of blocking the test run.
        Assert.True(done.Task.Wait(TimeSpan.FromSeconds(60)), "no results came back")
        Return done.Task.Result
    End Function

    <Theory>
    <InlineData(Engine.ReadType.Abbyy)>
    <InlineData(Engine.ReadType.Google)>
    <InlineData(Engine.ReadType.Microsoft)>
    Public Sub ReadsThePrintedWordThroughEachEngine(type As Engine.ReadType)
        Dim engine = cloud.NewEngine(cloud.Key)
        ' With tracing on, each read also builds the engine's trace records.
        Dim traces As New Concurrent.ConcurrentQueue(Of String)
        ' The handler is attached before Initialize turns tracing on, so no trace record is
        ' missed; a concurrent queue lets events add records from other threads.
        AddHandler engine.ReturnTracing, Sub(id, detail) traces.Enqueue(detail)
        engine.Initialize(type, True)
        Dim results = ReadAndWait(engine, type, cloud.Image)
        Assert.Equal(Results.OperationStatus.Succeeded, results.Status)
        Assert.Equal(type, results.Type)
        ' Trim allows the engines to return the word with surrounding whitespace or line breaks.
        Assert.Equal(LocalCloudVision.Word, results.Text.Trim())
        Assert.InRange(results.Confidence, 0.5, 1.0)
        Assert.Contains("""" & LocalCloudVision.Word & """", results.Detail)
        ' One trace line must hold the type name between tabs and end with "Read:Start:" plus that
        ' name, e.g. "…\tGoogle\t…Read:Start:Google" for the Google case.
        Assert.Contains(traces, Function(t) t.Contains(vbTab & type.ToString() & vbTab) AndAlso t.EndsWith("Read:Start:" & type.ToString()))
    End Sub

    <Theory>
    <InlineData(Engine.ReadType.Abbyy)>
    <InlineData(Engine.ReadType.Google)>
    <InlineData(Engine.ReadType.Microsoft)>
    Public Sub AWrongKeyIsReportedAsUnauthorized(type As Engine.ReadType)
        ' "wrong-key" goes into every credential field, so each of the three services sees the
        ' mismatch.
        Dim results = ReadAndWait(cloud.NewEngine("wrong-key"), type, cloud.Image)
        Assert.Equal(Results.OperationStatus.Unauthorized, results.Status)
    End Sub

    <Theory>
    <InlineData(Engine.ReadType.Abbyy)>
    <InlineData(Engine.ReadType.Google)>
    <InlineData(Engine.ReadType.Microsoft)>
    Public Sub AMissingImageIsReportedAsFailed(type As Engine.ReadType)
        ' The path does not exist, yet Read must still return Queued: the failure comes back only
        ' as the Failed status of the event.
        Dim results = ReadAndWait(cloud.NewEngine(cloud.Key), type, Path.Combine(Path.GetTempPath(), "nope.png"))
        Assert.Equal(Results.OperationStatus.Failed, results.Status)
    End Sub

    <Fact>
    Public Sub EndReadCancelsAReadInProgress()
        Dim engine = cloud.NewEngine(cloud.Key)
        ' EndRead is passed as afterStart, so it runs right after the task is queued; the task
        ' must still report, with Cancelled.
        Dim results = ReadAndWait(engine, Engine.ReadType.Abbyy, cloud.Image, AddressOf engine.EndRead)
        Assert.Equal(Results.OperationStatus.Cancelled, results.Status)
    End Sub

    <Fact>
    Public Sub AReadThatOutlastsTheTimeoutGivesTimeOut()
        ' A listener that takes the connection and never answers.
        Dim silent As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Starting on port 0 lets the OS pick a free port; the connection is accepted but nothing
        ' reads or answers, so only the engine's one-second Timeout ends the request.
        silent.Start()
        Try
            Dim port = CType(silent.LocalEndpoint, Net.IPEndPoint).Port
            Dim engine As New Zalbevio.Remark.Cloud.Vision.AbbyyEngine("remark", cloud.Key, "http://127.0.0.1:" & port) With {.Timeout = TimeSpan.FromSeconds(1)}
            Dim done As New TaskCompletionSource(Of Zalbevio.Remark.Cloud.Vision.Results.Result)
            ' No id filter is needed here, because this engine runs a single read.
            AddHandler engine.ReturnResults, Sub(sender, id, result) done.TrySetResult(result)
            Dim read = engine.ReadAsyncEventBased(cloud.Image, Guid.NewGuid(), Nothing)
            ' 30 seconds leaves plenty of room beyond the one-second timeout.
            Assert.True(done.Task.Wait(TimeSpan.FromSeconds(30)), "no results came back")
            Assert.Equal(Zalbevio.Remark.Cloud.Vision.Results.OperationStatus.TimeOut, done.Task.Result.Status)
        Finally
            ' Finally frees the port even when an assertion fails.
            silent.Stop()
        End Try
    End Sub

End Class
