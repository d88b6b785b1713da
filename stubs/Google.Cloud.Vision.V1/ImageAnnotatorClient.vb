' Stands in for the client of Google.Cloud.Vision.V1 (Google Cloud Vision, not served): the builder,
' the client's DetectDocumentTextAsync, Image and ImageContext. The client sends the image to the
' images:annotate call (DOCUMENT_TEXT_DETECTION) of the service that the JSON credentials name: the
' address of their token_uri, with their private_key_id as the bearer key.
Imports System.Net.Http
Imports Google.Protobuf.Collections
Imports Newtonsoft.Json.Linq

Public Class ImageAnnotatorClientBuilder
    Public Property JsonCredentials As String

    Public Function Build() As ImageAnnotatorClient
        Dim credentials = JObject.Parse(JsonCredentials)
        Return New ImageAnnotatorClient(New Uri(New Uri(CStr(credentials("token_uri"))), "/v1/images:annotate"), CStr(credentials("private_key_id")))
    End Function
End Class

Public Class ImageAnnotatorClient
    Private ReadOnly address As Uri
    Private ReadOnly key As String

    Friend Sub New(address As Uri, key As String)
        Me.address = address
        Me.key = key
    End Sub

    ''' <summary>Nothing when the service found no text.</summary>
    Public Async Function DetectDocumentTextAsync(image As Image, Optional imageContext As ImageContext = Nothing) As Task(Of TextAnnotation)
        Dim request As New JObject From {{"image", New JObject From {{"content", Convert.ToBase64String(image.Content)}}},
                                         {"features", New JArray(New JObject From {{"type", "DOCUMENT_TEXT_DETECTION"}})}}
        If imageContext IsNot Nothing Then request("imageContext") = New JObject From {{"languageHints", New JArray(imageContext.LanguageHints)}}
        Using client As New HttpClient()
            client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", key)
            Dim body As New StringContent(New JObject From {{"requests", New JArray(request)}}.ToString(), Text.Encoding.UTF8, "application/json")
            Using response = Await client.PostAsync(address, body).ConfigureAwait(False)
                response.EnsureSuccessStatusCode()
                Dim answer = JObject.Parse(Await response.Content.ReadAsStringAsync().ConfigureAwait(False))("responses")(0)
                If answer("error") IsNot Nothing Then Throw New InvalidOperationException(CStr(answer("error")("message")))
                Return answer("fullTextAnnotation")?.ToObject(Of TextAnnotation)()
            End Using
        End Using
    End Function
End Class

Public NotInheritable Class Image
    Friend Content As Byte()

    Public Shared Function FromFile(path As String) As Image
        Return New Image With {.Content = IO.File.ReadAllBytes(path)}
    End Function

    Public Shared Function FromStream(stream As IO.Stream) As Image
        Using copy As New IO.MemoryStream()
            stream.CopyTo(copy)
            Return New Image With {.Content = copy.ToArray()}
        End Using
    End Function
End Class

Public Class ImageContext
    Public ReadOnly Property LanguageHints As New RepeatedField(Of String)
End Class
