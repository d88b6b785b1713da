' Exposes three cloud text-reading back ends to COM clients through one class: callers set the
' credential properties, optionally call Initialize, then call Read or one of the ReadX methods,
' which hands back a task id at once and queues the work. Each back-end engine is created lazily
' and kept in a WithEvents field, and it is rebuilt whenever IsInitalized finds that its stored
' settings differ from the current properties. Results arrive later through the engine events; the
' handlers wrap them in Results and re-raise them as ReturnResults with the same task id. Trace
' text reaches ReturnTracing only while tracingEnabled is set, and EndRead sets the cancel flag on
' each engine that exists.
Imports Zalbevio.Remark.Cloud.Vision

''' <summary>
''' The three GUID constants give the COM identities of the class, its interface and its events
''' interface, so registered COM clients depend on them staying fixed.
''' </summary>
<ComClass(Engine.ClassId, Engine.InterfaceId, Engine.EventsId)>
Public Class Engine

    Public Const ClassId As String = "154e0a18-96d9-46ed-862b-64661f50a5d7"
    Public Const InterfaceId As String = "b2126124-d915-4f47-bfdf-40471b832b94"
    Public Const EventsId As String = "f6bedc97-0fef-45f4-9dd9-0768663cf738"

#Region "Types"
    ''' <summary>
    ''' The shown read methods return only Queued on success and Unauthorized when the caught
    ''' exception text matches; every other failure is rethrown.
    ''' </summary>
    Public Enum ReadStatus
        NotSpecified = 0
        Queued = 1
        Unauthorized = 2
        InvalidUri = 3
        ExceededRateLimit = 4
    End Enum

    ''' <summary>
    ''' The trace calls cast these values to Zalbevio.Remark.Cloud.Vision.Engine.EngineType by
    ''' number, so each member's value must line up with that enum.
    ''' </summary>
    Public Enum ReadType
        NotSpecified = 0
        Abbyy = 1
        Google = 2
        Microsoft = 3
    End Enum
#End Region

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new engine in Initialize moves the
    ''' Handles-based handlers below to the new instance, and the replaced engine stops raising into
    ''' this class.
    ''' </summary>
    Private WithEvents GoogleEngine As GoogleEngine = Nothing
    Private WithEvents MicrosoftEngine As MicrosoftEngine = Nothing
    Private WithEvents AbbyyEngine As AbbyyEngine = Nothing

    Private _AbbyyApplicationId As String = String.Empty
    Private _AbbyyPassword As String = String.Empty
    Private _AbbyyHost As String = "https://cloud-westus.ocrsdk.com"

    Private _GoogleCredentials As String = String.Empty

    Private _MicrosoftEndpoint As String = String.Empty
    Private _MicrosoftSubscriptionKey As String = String.Empty

    ''' <summary>
    ''' One flag shared by all three engines, set only in Initialize when it actually builds an
    ''' engine; a build triggered from a ReadX call passes no tracing argument and so turns it off.
    ''' </summary>
    Private tracingEnabled As Boolean = False

#Region "Events"
    ''' <summary>
    ''' Raised from the engine handlers; taskId is the GUID string that the ReadX call returned
    ''' through its ByRef parameter, so callers can match results to requests.
    ''' </summary>
    Public Event ReturnResults(ByVal taskId As String, ByVal results As Results)
    ''' <summary>
    ''' For initialization failures the taskId is empty, because no read has an id yet.
    ''' </summary>
    Public Event ReturnTracing(ByVal taskId As String, ByVal detail As String)
#End Region

#Region "Properties"
    Public Property AbbyyApplicationId As String
        Get
            Return _AbbyyApplicationId
        End Get
        Set(ByVal value As String)
            _AbbyyApplicationId = value
        End Set
    End Property

    Public Property AbbyyPassword As String
        Get
            Return _AbbyyPassword
        End Get
        Set(ByVal value As String)
            _AbbyyPassword = value
        End Set
    End Property

    Public Property AbbyyHost As String
        Get
            Return _AbbyyHost
        End Get
        Set(ByVal value As String)
            _AbbyyHost = value
        End Set
    End Property

    Public Property GoogleCredentials As String
        Get
            Return _GoogleCredentials
        End Get
        Set(ByVal value As String)
            _GoogleCredentials = value
        End Set
    End Property

    Public Property MicrosoftEndpoint As String
        Get
            Return _MicrosoftEndpoint
        End Get
        Set(ByVal value As String)
            _MicrosoftEndpoint = value
        End Set
    End Property

    Public Property MicrosoftSubscriptionKey As String
        Get
            Return _MicrosoftSubscriptionKey
        End Get
        Set(ByVal value As String)
            _MicrosoftSubscriptionKey = value
        End Set
    End Property

#End Region

#Region "Public Methods"
    Public Function GenerateUID() As String
        Return System.Guid.NewGuid().ToString()
    End Function

    ''' <summary>
    ''' Uses local time, so the value counts 100-nanosecond ticks of the local clock.
    ''' </summary>
    Public Function GetTicks() As String
        Return Now.Ticks.ToString()
    End Function

    ''' <summary>
    ''' Passes the file path straight to GoogleEngine.GetJsonFromFile and returns the JSON text it
    ''' produces.
    ''' </summary>
    Public Function GetJsonFromFile(ByVal credentialsFile As String) As String
        Return GoogleEngine.GetJsonFromFile(credentialsFile)
    End Function

    ''' <summary>
    ''' Only sets flags on engines that already exist; each ReadX call clears its engine's flag
    ''' before starting, so a cancel affects work already running, not the next read.
    ''' </summary>
    Public Sub EndRead()
        If Not Me.AbbyyEngine Is Nothing Then
            Me.AbbyyEngine.Cancel = True
        End If

        If Not Me.GoogleEngine Is Nothing Then
            Me.GoogleEngine.Cancel = True
        End If

        If Not Me.MicrosoftEngine Is Nothing Then
            Me.MicrosoftEngine.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the engine is missing or when any setting it was built with no longer
    ''' equals the current property, which is what makes a changed credential force a rebuild on the
    ''' next read; falling out of the Select means everything matched.
    ''' </summary>
    Public Function IsInitalized(ByVal readType As ReadType) As Boolean
        Select Case readType
            Case ReadType.Abbyy
                If Me.AbbyyEngine Is Nothing Then
                    Return False
                End If

                If Me.AbbyyEngine.ApplicationId <> Me.AbbyyApplicationId Then
                    Return False
                End If

                If Me.AbbyyEngine.Password <> Me.AbbyyPassword Then
                    Return False
                End If

                If Me.AbbyyEngine.Host <> Me.AbbyyHost Then
                    Return False
                End If

            Case ReadType.Google
                If Me.GoogleEngine Is Nothing Then
                    Return False
                End If

                If Me.GoogleEngine.JsonCredentials <> Me.GoogleCredentials Then
                    Return False
                End If

            Case ReadType.Microsoft
                If Me.MicrosoftEngine Is Nothing Then
                    Return False
                End If

                If Me.MicrosoftEngine.EndPoint <> Me.MicrosoftEndpoint Then
                    Return False
                End If

                If Me.MicrosoftEngine.Key <> Me.MicrosoftSubscriptionKey Then
                    Return False
                End If

            ' NotSpecified and any unknown value reach here and throw.
            Case Else
                Throw New NotImplementedException()

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Does nothing when the engine already matches the properties; otherwise the Initialize
    ''' helpers validate the settings and build a new engine, which replaces the old one.
    ''' </summary>
    Public Sub Initialize(ByVal readType As ReadType, Optional ByVal tracing As Boolean = False)
        Try
            If Me.IsInitalized(readType) Then
                Return
            End If

            ' Set before the engine is built, so a validation failure below still leaves tracing
            ' switched to the new value.
            Me.tracingEnabled = tracing

            Select Case readType
                Case ReadType.Abbyy
                    Me.AbbyyEngine = Engine.InitializeAbby(Me.AbbyyApplicationId, AbbyyPassword, AbbyyHost, tracing)
                Case ReadType.Google
                    Me.GoogleEngine = Engine.InitializeGoogle(Me.GoogleCredentials, tracing)
                Case ReadType.Microsoft
                    Me.MicrosoftEngine = Engine.InitializeMicrosoft(Me.MicrosoftEndpoint, Me.MicrosoftSubscriptionKey, tracing)
                Case Else
                    Throw New NotImplementedException()
            End Select

        Catch ex As Exception
            ' Checks the parameter rather than the field, then logs the failure to the event log
            ' and rethrows, so the caller still sees the original exception.
            If tracing Then
                RaiseTracingEvent(String.Empty, ex.ToString())
            End If

            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, ex.ToString(), System.Diagnostics.EventLogEntryType.[Error])
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the engine, creates a fresh GUID task id, starts the read without waiting for it and
    ''' returns Queued; the recognized text comes back later through ReturnResults under that id.
    ''' </summary>
    Public Function ReadAbbyy(ByVal imageFile As String, ByRef taskId As String, Optional ByVal abbyyOptions As AbbyyOptions = Nothing) As Engine.ReadStatus
        Try
            Dim readType As ReadType = ReadType.Abbyy

            ' Initialize is called without its tracing argument, so a build here resets
            ' tracingEnabled to False.
            If Not Me.IsInitalized(readType) Then
                Me.Initialize(readType)
            End If

            Dim id As System.Guid = System.Guid.NewGuid()
            taskId = id.ToString()

            ' Clears any cancel left over from an earlier EndRead so this read can run.
            Me.AbbyyEngine.Cancel = False

            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.AbbyyEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Start:" & readType.ToString))
            End If
            ' The returned task is not awaited, so the method returns Queued before reading
            ' finishes and errors raised inside the read never reach the Catch below.
            Me.AbbyyEngine.ReadAsyncEventBased(imageFile, id, If(abbyyOptions Is Nothing, Nothing, abbyyOptions.Base)).ConfigureAwait(False)

            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.AbbyyEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Reading:" & readType.ToString))
            End If

            Return Engine.ReadStatus.Queued

        Catch ex As Exception
            ' If the failure occurs before taskId is assigned, the trace and log carry whatever
            ' value the caller passed in.
            Dim fullMessage As String = ex.ToString()

            If Me.tracingEnabled Then
                RaiseTracingEvent(taskId, fullMessage)
            End If

            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, fullMessage, System.Diagnostics.EventLogEntryType.[Error])

            ' Matching is case-insensitive on the whole exception text: a message containing "401
            ' UNAUTHORIZED" contains "unauthorized" and returns Unauthorized, while any other text
            ' is rethrown after being logged.
            Select Case True
                Case fullMessage.ToLower().Contains(Engine.ReadStatus.Unauthorized.ToString().ToLower())
                    Return Engine.ReadStatus.Unauthorized
                Case Else
                    Throw
            End Select

        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadAbbyy for the Google engine: ensure the engine, assign a new
    ''' task id, clear the cancel flag, start the read without awaiting it, and map an unauthorized
    ''' error to a status.
    ''' </summary>
    Public Function ReadGoogle(ByVal imageFile As String, ByRef taskId As String, Optional ByVal googleOptions As GoogleOptions = Nothing) As Engine.ReadStatus
        Try
            Dim readType As ReadType = ReadType.Google

            If Not Me.IsInitalized(readType) Then
                Me.Initialize(readType)
            End If

            Dim id As System.Guid = System.Guid.NewGuid()

            taskId = id.ToString()

            Me.GoogleEngine.Cancel = False

            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.GoogleEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Start:" & readType.ToString))
            End If
            Me.GoogleEngine.ReadAsyncEventBased(imageFile, id, If(googleOptions Is Nothing, Nothing, googleOptions.Base)).ConfigureAwait(False)
            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.GoogleEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Reading:" & readType.ToString))
            End If

            Return Engine.ReadStatus.Queued

        Catch ex As Exception
            Dim fullMessage As String = ex.ToString()
            If Me.tracingEnabled Then
                RaiseTracingEvent(taskId, fullMessage)
            End If
            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, fullMessage, System.Diagnostics.EventLogEntryType.[Error])

            Select Case True
                Case fullMessage.ToLower().Contains(Engine.ReadStatus.Unauthorized.ToString().ToLower())
                    Return Engine.ReadStatus.Unauthorized
                Case Else
                    Throw
            End Select

        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadAbbyy for the Microsoft engine, but starts the read through
    ''' ReadICRAsyncEventBased.
    ''' </summary>
    Public Function ReadMicrosoft(ByVal imageFile As String, ByRef taskId As String, Optional ByVal microsoftOptions As MicrosoftOptions = Nothing) As Engine.ReadStatus
        Try
            Dim readType As ReadType = ReadType.Microsoft

            If Not Me.IsInitalized(readType) Then
                Me.Initialize(readType)
            End If

            Dim id As System.Guid = System.Guid.NewGuid()

            taskId = id.ToString()

            Me.MicrosoftEngine.Cancel = False

            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.MicrosoftEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Start:" & readType.ToString))
            End If
            Me.MicrosoftEngine.ReadICRAsyncEventBased(imageFile, id, If(microsoftOptions Is Nothing, Nothing, microsoftOptions.Base)).ConfigureAwait(False)
            If Me.tracingEnabled Then
                RaiseTracingEvent(id.ToString(), Me.MicrosoftEngine.BuildTraceRecord(CType(readType, Zalbevio.Remark.Cloud.Vision.Engine.EngineType), New System.Diagnostics.StackTrace(), "Read:Reading:" & readType.ToString))
            End If

            Return Engine.ReadStatus.Queued

        Catch ex As Exception
            Dim fullMessage As String = ex.ToString()
            If Me.tracingEnabled Then
                RaiseTracingEvent(taskId, fullMessage)
            End If
            System.Diagnostics.EventLog.WriteEntry(My.Application.Info.ProductName, fullMessage, System.Diagnostics.EventLogEntryType.[Error])

            Select Case True
                Case fullMessage.ToLower().Contains(Engine.ReadStatus.Unauthorized.ToString().ToLower())
                    Return Engine.ReadStatus.Unauthorized
                Case Else
                    Throw
            End Select
        End Try
    End Function

    ''' <summary>
    ''' Forwards only the options object that matches readType and ignores the other two; for
    ''' example, with Google only googleOptions is used.
    ''' </summary>
    Public Function Read(ByVal imageFile As String, ByVal readType As ReadType, ByRef taskId As String, Optional ByVal abbyyOptions As AbbyyOptions = Nothing, Optional ByVal googleOptions As GoogleOptions = Nothing, Optional ByVal microsoftOptions As MicrosoftOptions = Nothing) As ReadStatus
        Select Case readType
            Case ReadType.Abbyy
                Return Me.ReadAbbyy(imageFile, taskId, abbyyOptions)
            Case ReadType.Google
                Return Me.ReadGoogle(imageFile, taskId, googleOptions)
            Case ReadType.Microsoft
                Return Me.ReadMicrosoft(imageFile, taskId, microsoftOptions)
            Case Else
                Throw New NotImplementedException()
        End Select
    End Function

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' IsNullOrWhiteSpace is used, so a value of spaces is rejected in the same way as Nothing or
    ''' an empty string, each with an ArgumentNullException that names the setting.
    ''' </summary>
    Private Shared Function InitializeAbby(ByVal abbyyApplicationId As String, ByVal abbyyPassword As String, ByVal abbyyHost As String, ByVal tracing As Boolean) As AbbyyEngine
        If String.IsNullOrWhiteSpace(abbyyApplicationId) Then
            Throw New ArgumentNullException("abbyyApplicationId")
        End If

        If String.IsNullOrWhiteSpace(abbyyPassword) Then
            Throw New ArgumentNullException("abbyyPassword")
        End If

        If String.IsNullOrWhiteSpace(abbyyHost) Then
            Throw New ArgumentNullException("abbyyHost")
        End If

        Return New AbbyyEngine(abbyyApplicationId, abbyyPassword, abbyyHost, tracing)
    End Function

    ''' <summary>
    ''' Rejects missing or whitespace-only credentials before the engine is built.
    ''' </summary>
    Private Shared Function InitializeGoogle(ByVal googleCredentials As String, ByVal tracing As Boolean) As GoogleEngine
        If String.IsNullOrWhiteSpace(googleCredentials) Then
            Throw New ArgumentNullException("googleCredentials")
        End If

        Return New GoogleEngine(googleCredentials, tracing)
    End Function

    ''' <summary>
    ''' Checks the endpoint first, so when both values are missing the exception names
    ''' microsoftEndpoint.
    ''' </summary>
    Private Shared Function InitializeMicrosoft(ByVal microsoftEndpoint As String, ByVal microsoftSubscriptionKey As String, ByVal tracing As Boolean) As MicrosoftEngine
        If String.IsNullOrWhiteSpace(microsoftEndpoint) Then
            Throw New ArgumentNullException("microsoftEndpoint")
        End If

        If String.IsNullOrWhiteSpace(microsoftSubscriptionKey) Then
            Throw New ArgumentNullException("microsoftSubscriptionKey")
        End If

        Return New MicrosoftEngine(microsoftEndpoint, microsoftSubscriptionKey, tracing)
    End Function

    ''' <summary>
    ''' Acts as the single gate for trace output, so the engine handler below is filtered by
    ''' tracingEnabled even though it does no check of its own.
    ''' </summary>
    Private Sub RaiseTracingEvent(ByVal taskId As String, ByVal detail As String)
        If Me.tracingEnabled Then
            RaiseEvent ReturnTracing(taskId, detail)
        End If
    End Sub

    ''' <summary>
    ''' Each handler tags the result with its back end, so Results.Type tells the client which
    ''' engine produced it.
    ''' </summary>
    Private Sub AbbyyEngine_ReturnResults(ByVal sender As Object, ByVal taskId As System.Guid, ByVal e As Zalbevio.Remark.Cloud.Vision.Results.Result) Handles AbbyyEngine.ReturnResults
        RaiseEvent ReturnResults(taskId.ToString(), New Results(e, ReadType.Abbyy))
    End Sub

    Private Sub GoogleEngine_ReturnResults(ByVal sender As Object, ByVal taskId As System.Guid, ByVal e As Zalbevio.Remark.Cloud.Vision.Results.Result) Handles GoogleEngine.ReturnResults
        RaiseEvent ReturnResults(taskId.ToString(), New Results(e, ReadType.Google))
    End Sub

    Private Sub MicrosoftEngine_ReturnResults(ByVal sender As Object, ByVal taskId As System.Guid, ByVal e As Zalbevio.Remark.Cloud.Vision.Results.Result) Handles MicrosoftEngine.ReturnResults
        RaiseEvent ReturnResults(taskId.ToString(), New Results(e, ReadType.Microsoft))
    End Sub

    ''' <summary>
    ''' One handler serves all three engines, and only the GUID is turned into a string for the
    ''' client.
    ''' </summary>
    Private Sub AbbyyEngine_ReturnTracing(ByVal sender As Object, ByVal taskId As System.Guid, ByVal e As System.String) Handles AbbyyEngine.ReturnTracing, GoogleEngine.ReturnTracing, MicrosoftEngine.ReturnTracing
        RaiseTracingEvent(taskId.ToString(), e)
    End Sub

#End Region

End Class
