/*
 * Adds a timeout to awaiting a task by racing it against a delay. Whichever finishes first decides
 * the outcome: the task's own result or exception, or a TimeoutException. Losing the race does not
 * stop the original task; it keeps running, and its outcome is not observed here.
 */
using System;
using System.Threading.Tasks;

namespace Zalbevio.Remark.Cloud.Vision
{
    internal static class TaskExtensions
    {
        public static async Task<TResult> TimeoutAfter<TResult>(this Task<TResult> task, TimeSpan timeout)
        {
            // This source cancels only the delay, never the awaited task, and is disposed when the
            // method exits.
            using (var timeoutCancellationTokenSource = new System.Threading.CancellationTokenSource())
            {
                // A negative timeout other than the infinite value makes Task.Delay throw
                // ArgumentOutOfRangeException before any waiting starts.
                if (await Task.WhenAny(task, Task.Delay(timeout, timeoutCancellationTokenSource.Token)).ConfigureAwait(continueOnCapturedContext: false) == task)
                {
                    // Stops the pending delay so its timer is released now instead of at the
                    // timeout.
                    timeoutCancellationTokenSource.Cancel();
                    // The task has already finished, so this await does not wait. It unwraps the
                    // result, or rethrows the task's own exception instead of the
                    // AggregateException that reading Result would give.
                    return await task;
                }
                // Reached only when the delay finished first; the original task is left running.
                throw new TimeoutException("The operation has timed out.");
            }
        }

        public static async Task TimeoutAfter(this Task task, TimeSpan timeout)
        {
            using (var timeoutCancellationTokenSource = new System.Threading.CancellationTokenSource())
            {
                // Uses the same race as the generic overload; a task that completes with no result
                // still wins when it finishes first.
                if (await Task.WhenAny(task, Task.Delay(timeout, timeoutCancellationTokenSource.Token)).ConfigureAwait(continueOnCapturedContext: false) == task)
                {
                    timeoutCancellationTokenSource.Cancel();
                    await task; // Very important in order to propagate exceptions
                }
                else
                {
                    // Thrown only when the delay won; the unfinished task is neither cancelled nor
                    // awaited.
                    throw new TimeoutException("The operation has timed out.");
                }
            }
        }
    }
}
