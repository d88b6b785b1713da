Module TaskExtensions
    ''' <summary>
    ''' Provides the ability to time out a task, raising an exception if the timeout expires
    ''' </summary>
    Public Async Function TimeoutAfter(Of TResult)(ByVal asyncTask As Task(Of TResult), ByVal timeout As TimeSpan) As Task(Of TResult)
        Using cts As New Threading.CancellationTokenSource()
            ' The delay is tied to the token so its timer can be stopped once either task
            ' finishes.
            Dim completedTask = Await Task.WhenAny(asyncTask, Task.Delay(timeout, cts.Token)).ConfigureAwait(False)
            ' Runs in both outcomes. On timeout only the delay is cancelled; the awaited task
            ' keeps running.
            cts.Cancel()
            If completedTask Is asyncTask Then
                ' Awaiting the finished task rethrows its own fault or cancellation.
                Return Await asyncTask
            Else
                Throw New TimeoutException("The operation has timed out.")
            End If
        End Using
    End Function

    ''' <summary>
    ''' Provides the ability to time out a void task, raising an exception if the timeout expires
    ''' </summary>
    Public Async Function TimeoutAfter(ByVal asyncTask As Task, ByVal timeout As TimeSpan) As Task
        Using cts As New Threading.CancellationTokenSource()
            Dim completedTask = Await Task.WhenAny(asyncTask, Task.Delay(timeout, cts.Token)).ConfigureAwait(False)
            cts.Cancel()
            If completedTask Is asyncTask Then
                Await asyncTask
            Else
                Throw New TimeoutException("The operation has timed out.")
            End If
        End Using
    End Function
End Module
