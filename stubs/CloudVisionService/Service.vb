' Stands in for the three cloud OCR services that 048's clients call (ABBYY Cloud OCR SDK v2,
' Google Cloud Vision images:annotate, Azure Computer Vision Read v3.2), on 127.0.0.1 at a port
' that the caller chooses. Every request must carry the key the service was started with: Azure's
' subscription key, ABBYY's password, Google's bearer key; else it answers 401. The text is read
' by Debian's tesseract (English model) and written in each service's own format; a word's box is
' split evenly among its characters. Usage: CloudVisionService port key
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json.Linq

Public Module Service

    ''' <summary>A word as tesseract reports it: block, paragraph and line numbers, box and confidence (0-100).</summary>
    Public Class OcrWord
        Public Block, Paragraph, Line, Left, Top, Width, Height As Integer
        Public Confidence As Double
        Public Text As String
    End Class

    Private ReadOnly Reads As New ConcurrentDictionary(Of String, Task(Of List(Of OcrWord)))

    Sub Main(args As String())
        Start(CInt(args(0)), args(1))
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on http://127.0.0.1:port/ (port 0: a free one; see the listener's prefix) until the listener is stopped.</summary>
    Public Function Start(port As Integer, key As String) As HttpListener
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim loopThread As New Threading.Thread(
            Sub()
                While listener.IsListening
                    Try
                        Dim context = listener.GetContext()
                        Task.Run(Sub() Answer(context, key))
                    Catch ex As Exception When Not listener.IsListening
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        loopThread.Start()
        Return listener
    End Function

    Private Sub Answer(context As HttpListenerContext, key As String)
        Dim request = context.Request
        Dim path = request.Url.AbsolutePath
        Dim site = "http://" & request.Url.Authority
        Dim auth = If(request.Headers("Authorization"), "")
        Try
            If path.EndsWith("/read/analyze") OrElse path.Contains("/read/analyzeResults/") Then
                If request.Headers("Ocp-Apim-Subscription-Key") <> key Then Deny(context) : Return
                If request.HttpMethod = "POST" Then
                    Dim id = Queue(ReadBody(request), "")
                    context.Response.Headers("Operation-Location") = site & "/vision/v3.2/read/analyzeResults/" & id
                    Reply(context, 202, "application/json", "")
                Else
                    Reply(context, 200, "application/json", AzureRead(path.Substring(path.LastIndexOf("/"c) + 1)).ToString())
                End If
            ElseIf path.EndsWith("/images:annotate") Then
                If auth <> "Bearer " & key Then Deny(context) : Return
                Dim responses As New JArray()
                For Each one In JObject.Parse(Text.Encoding.UTF8.GetString(ReadBody(request)))("requests")
                    responses.Add(GoogleAnnotation(Recognize(Convert.FromBase64String(CStr(one("image")("content"))), "")))
                Next
                Reply(context, 200, "application/json", New JObject From {{"responses", responses}}.ToString())
            ElseIf path.StartsWith("/v2/") Then
                If Not path.StartsWith("/v2/results/") AndAlso Not Text.Encoding.UTF8.GetString(Convert.FromBase64String(auth.Replace("Basic ", ""))).EndsWith(":" & key) Then Deny(context) : Return
                Select Case path
                    Case "/v2/processTextField"
                        ' A one-line field is read as a single text line; the other parameters have no counterpart in tesseract.
                        Dim id = Queue(ReadBody(request), If(request.QueryString("oneTextLine") = "True", "--psm 7", ""))
                        Reply(context, 200, "application/json", AbbyyTask(id, site).ToString())
                    Case "/v2/getTaskStatus"
                        Reply(context, 200, "application/json", AbbyyTask(request.QueryString("taskId"), site).ToString())
                    Case Else
                        Reply(context, 200, "text/xml", AbbyyXml(Reads(path.Substring("/v2/results/".Length)).Result).ToString())
                End Select
            Else
                Reply(context, 404, "text/plain", "Not found")
            End If
        Catch ex As Exception
            Reply(context, 500, "text/plain", ex.Message)
        End Try
    End Sub

    Private Function ReadBody(request As HttpListenerRequest) As Byte()
        Using copy As New MemoryStream()
            request.InputStream.CopyTo(copy)
            Return copy.ToArray()
        End Using
    End Function

    Private Sub Deny(context As HttpListenerContext)
        Reply(context, 401, "application/json", "{""error"":{""code"":""401"",""message"":""Unauthorized: the key is not valid.""}}")
    End Sub

    Private Sub Reply(context As HttpListenerContext, status As Integer, contentType As String, body As String)
        Dim bytes = Text.Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>Starts reading the image in the background and returns the id the read is asked for by.</summary>
    Private Function Queue(image As Byte(), options As String) As String
        Dim id = Guid.NewGuid().ToString()
        Reads(id) = Task.Run(Function() Recognize(image, options))
        Return id
    End Function

    ''' <summary>Reads the image with tesseract and returns its words in reading order.</summary>
    Public Function Recognize(image As Byte(), options As String) As List(Of OcrWord)
        Dim file = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllBytes(file, image)
            Dim start As New ProcessStartInfo("tesseract", """" & file & """ stdout -l eng " & options & " tsv") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using tesseract = Process.Start(start)
                Dim errors = tesseract.StandardError.ReadToEndAsync()
                Dim output = tesseract.StandardOutput.ReadToEnd()
                tesseract.WaitForExit()
                If tesseract.ExitCode <> 0 Then Throw New InvalidOperationException(errors.Result)
                ' Columns: level page block paragraph line word left top width height confidence text; level 5 is a word.
                Return (From row In output.Split(ControlChars.Lf).Skip(1)
                        Let c = row.TrimEnd(ControlChars.Cr).Split(ControlChars.Tab)
                        Where c.Length = 12 AndAlso c(0) = "5" AndAlso c(11).Trim() <> ""
                        Select New OcrWord With {.Block = CInt(c(2)), .Paragraph = CInt(c(3)), .Line = CInt(c(4)),
                            .Left = CInt(c(6)), .Top = CInt(c(7)), .Width = CInt(c(8)), .Height = CInt(c(9)),
                            .Confidence = Double.Parse(c(10), CultureInfo.InvariantCulture), .Text = c(11).Trim()}).ToList()
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Function

    ''' <summary>The box of the n-th of a word's characters, as left, top, width, height.</summary>
    Private Function CharBox(word As OcrWord, n As Integer) As Integer()
        Dim left = word.Left + word.Width * n \ word.Text.Length
        Return {left, word.Top, word.Left + word.Width * (n + 1) \ word.Text.Length - left, word.Height}
    End Function

    ''' <summary>Corners clockwise from the top left, as Azure's 8 numbers.</summary>
    Private Function Corners(l As Integer, t As Integer, w As Integer, h As Integer) As JArray
        Return New JArray(l, t, l + w, t, l + w, t + h, l, t + h)
    End Function

    Private Function Span(words As IEnumerable(Of OcrWord)) As Integer()
        Dim l = words.Min(Function(w) w.Left), t = words.Min(Function(w) w.Top)
        Return {l, t, words.Max(Function(w) w.Left + w.Width) - l, words.Max(Function(w) w.Top + w.Height) - t}
    End Function

    Private Function AzureRead(id As String) As JObject
        Dim read = Reads(id)
        If Not read.IsCompleted Then Return New JObject From {{"status", "running"}}
        If read.IsFaulted Then Return New JObject From {{"status", "failed"}}
        Dim lines As New JArray()
        For Each line In read.Result.GroupBy(Function(w) Tuple.Create(w.Block, w.Paragraph, w.Line))
            Dim box = Span(line)
            lines.Add(New JObject From {
                {"boundingBox", Corners(box(0), box(1), box(2), box(3))},
                {"text", String.Join(" ", line.Select(Function(w) w.Text))},
                {"words", New JArray(line.Select(Function(w) New JObject From {
                    {"boundingBox", Corners(w.Left, w.Top, w.Width, w.Height)}, {"text", w.Text}, {"confidence", w.Confidence / 100}}))}})
        Next
        Return New JObject From {{"status", "succeeded"}, {"analyzeResult", New JObject From {{"version", "3.2.0"},
            {"readResults", New JArray(New JObject From {{"page", 1}, {"unit", "pixel"}, {"lines", lines}})}}}}
    End Function

    Private Function Poly(box As Integer()) As JObject
        Return New JObject From {{"vertices", New JArray(
            New JObject From {{"x", box(0)}, {"y", box(1)}}, New JObject From {{"x", box(0) + box(2)}, {"y", box(1)}},
            New JObject From {{"x", box(0) + box(2)}, {"y", box(1) + box(3)}}, New JObject From {{"x", box(0)}, {"y", box(1) + box(3)}})}}
    End Function

    Private Function GoogleAnnotation(words As List(Of OcrWord)) As JObject
        If words.Count = 0 Then Return New JObject()
        Dim blocks = From w In words Group By w.Block Into b = Group
                     Select New JObject From {{"paragraphs", New JArray(
                         From w In b Group By w.Paragraph Into p = Group
                         Select New JObject From {{"words", New JArray(
                             From w In p Select New JObject From {
                                 {"boundingBox", Poly({w.Left, w.Top, w.Width, w.Height})}, {"confidence", w.Confidence / 100},
                                 {"symbols", New JArray(w.Text.Select(Function(ch, n) New JObject From {
                                     {"boundingBox", Poly(CharBox(w, n))}, {"text", ch.ToString()}, {"confidence", w.Confidence / 100}}))}})}})}}
        Return New JObject From {{"fullTextAnnotation", New JObject From {
            {"pages", New JArray(New JObject From {{"blocks", New JArray(blocks)}})},
            {"text", String.Join(" ", words.Select(Function(w) w.Text))}}}}
    End Function

    Private Function AbbyyTask(id As String, site As String) As JObject
        Dim read = Reads(id)
        Dim task As New JObject From {{"taskId", id}, {"requestStatusDelay", 200}, {"status", "InProgress"}}
        If read.IsFaulted Then
            task("status") = "ProcessingFailed"
            task("error") = read.Exception.InnerException.Message
        ElseIf read.IsCompleted Then
            task("status") = "Completed"
            task("resultUrls") = New JArray(site & "/v2/results/" & id)
        End If
        Return task
    End Function

    ''' <summary>One field of lines of characters, each with its edges and confidence; a blank character parts the words.</summary>
    Private Function AbbyyXml(words As List(Of OcrWord)) As XElement
        Dim field = <field/>
        For Each line In words.GroupBy(Function(w) Tuple.Create(w.Block, w.Paragraph, w.Line))
            Dim box = Span(line)
            Dim element = <line left=<%= box(0) %> top=<%= box(1) %> right=<%= box(0) + box(2) %> bottom=<%= box(1) + box(3) %>/>
            For Each w In line
                If element.HasElements Then element.Add(<char> </char>)
                For n = 0 To w.Text.Length - 1
                    Dim c = CharBox(w, n)
                    element.Add(<char left=<%= c(0) %> top=<%= c(1) %> right=<%= c(0) + c(2) %> bottom=<%= c(1) + c(3) %>
                                    confidence=<%= CInt(w.Confidence) %>><%= w.Text(n) %></char>)
                Next
            Next
            field.Add(element)
        Next
        Return <document><%= field %></document>
    End Function

End Module
