' Stands in for OcrClient of the ABBYY Cloud OCR SDK v2 client (Abbyy.CloudSdk.V2.Client, not served):
' ProcessTextFieldAsync posts the image to {Host}/v2/processTextField with the parameters in the
' query, GetTaskStatusAsync asks {Host}/v2/getTaskStatus; both with basic authentication
' (ApplicationId, Password) and both answer the task as JSON.
Imports System.Net.Http
Imports Abbyy.CloudSdk.V2.Client.Models
Imports Abbyy.CloudSdk.V2.Client.Models.RequestParams

Public Class OcrClient
    Private ReadOnly auth As AuthInfo

    Public Sub New(authInfo As AuthInfo)
        auth = authInfo
    End Sub

    Public Async Function ProcessTextFieldAsync(parameters As TextFieldProcessingParams, imageStream As IO.Stream, fileName As String) As Task(Of TaskInfo)
        ' Each parameter that is set goes into the query under its name in camel case; lists are joined by commas.
        Dim query As New List(Of String)
        For Each p In GetType(TextFieldProcessingParams).GetProperties()
            Dim value = p.GetValue(parameters)
            If value Is Nothing Then Continue For
            If TypeOf value Is Array Then value = String.Join(",", CType(value, Array).Cast(Of Object)())
            query.Add(Char.ToLowerInvariant(p.Name(0)) & p.Name.Substring(1) & "=" & Uri.EscapeDataString(value.ToString()))
        Next
        Return Await SendAsync(HttpMethod.Post, "processTextField?" & String.Join("&", query), New StreamContent(imageStream)).ConfigureAwait(False)
    End Function

    Public Function GetTaskStatusAsync(taskId As Guid) As Task(Of TaskInfo)
        Return SendAsync(HttpMethod.Get, "getTaskStatus?taskId=" & taskId.ToString(), Nothing)
    End Function

    Private Async Function SendAsync(method As HttpMethod, action As String, content As HttpContent) As Task(Of TaskInfo)
        Using client As New HttpClient()
            Dim request As New HttpRequestMessage(method, auth.Host.TrimEnd("/"c) & "/v2/" & action) With {.Content = content}
            request.Headers.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(auth.ApplicationId & ":" & auth.Password)))
            Using response = Await client.SendAsync(request).ConfigureAwait(False)
                response.EnsureSuccessStatusCode()
                Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of TaskInfo)(Await response.Content.ReadAsStringAsync().ConfigureAwait(False))
            End Using
        End Using
    End Function
End Class
