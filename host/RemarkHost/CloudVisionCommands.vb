''' <summary>017: reads the text of an image through one of the three cloud OCR engines, answered here by the local stand-in service.</summary>
Module CloudVisionCommands

    Sub Register()
        ' ocr-read abbyy|google|microsoft image
        Add("ocr-read", Function(a)
                            ' The engine name is parsed case-insensitively, so "Google" and
                            ' "google" both work; an unknown name throws before the service is
                            ' started.
                            Dim type = CType([Enum].Parse(GetType(Zalbevio.Remark.Cloud.Vision.Interop.Engine.ReadType), a(0), True), Zalbevio.Remark.Cloud.Vision.Interop.Engine.ReadType)
                            ' A random GUID in "N" format (32 hex digits, no hyphens) serves as
                            ' the Abbyy password, the Google key ID and the Microsoft subscription
                            ' key, so all three engines present the same value to the service.
                            Dim key = Guid.NewGuid().ToString("N")
                            Dim service = CloudVisionService.Service.Start(0, key)
                            Try
                                ' The trailing slash is trimmed so that appending "/token" gives
                                ' one slash, not two.
                                Dim address = service.Prefixes.First().TrimEnd("/"c)
                                Dim engine As New Zalbevio.Remark.Cloud.Vision.Interop.Engine With {
                                    .AbbyyApplicationId = "remark", .AbbyyPassword = key, .AbbyyHost = address,
                                    .GoogleCredentials = "{""type"":""service_account"",""private_key_id"":""" & key & """,""token_uri"":""" & address & "/token""}",
                                    .MicrosoftEndpoint = address, .MicrosoftSubscriptionKey = key}
                                ' The ReturnResults handler stores the results before setting the
                                ' event, so they are in place once Wait returns.
                                Dim done As New Threading.ManualResetEventSlim()
                                Dim results As Zalbevio.Remark.Cloud.Vision.Interop.Results = Nothing
                                AddHandler engine.ReturnResults, Sub(id, r)
                                                                     results = r
                                                                     done.Set()
                                                                 End Sub
                                Dim taskId As String = Nothing
                                Dim status = engine.Read(a(1), type, taskId)
                                Console.WriteLine("Read: " & status.ToString() & " (task " & taskId & ")")
                                ' Only a Queued read waits for results; any other status returns 1
                                ' at once, and Finally still stops the service.
                                If status <> Zalbevio.Remark.Cloud.Vision.Interop.Engine.ReadStatus.Queued Then Return 1
                                ' Wait has no timeout and blocks until ReturnResults is raised.
                                done.Wait()
                                Console.WriteLine("Status: " & results.Status.ToString())
                                Console.WriteLine("Text: " & results.Text)
                                Console.WriteLine("Confidence: " & results.Confidence.ToString("0.00"))
                                Return If(results.Status = Zalbevio.Remark.Cloud.Vision.Interop.Results.OperationStatus.Succeeded, 0, 1)
                            Finally
                                ' Runs on every exit after Start, including early returns and
                                ' exceptions.
                                service.Stop()
                            End Try
                        End Function)
    End Sub

End Module
