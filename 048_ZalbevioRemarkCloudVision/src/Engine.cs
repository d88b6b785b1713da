/*
 * Provides the shared base for recognition engines. Subclasses report each finished task by
 * raising ReturnResults with a Result and a task id. While Tracing is true, they also raise
 * ReturnTracing with tab-separated records built by BuildTraceRecord. HandleException turns a
 * caught exception into a Result with a matching OperationStatus and placeholder text, publishes
 * it through the same results path, and then either rethrows or returns it.
 */
using Zalbevio.Remark.Cloud.Vision.Results;
using Google.Api.Gax;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Zalbevio.Remark.Cloud.Vision
{
    public abstract class Engine
    {
        /// <summary>
        /// Handlers receive the engine as sender and the task id, so one subscriber can tell apart
        /// results and traces from several tasks.
        /// </summary>
        public delegate void ResultsHandler(object sender, Guid taskId, Result e);
        public delegate void TracingHandler(object sender, Guid taskId, string e);

        public bool Tracing;
        public bool Cancel;

        public event ResultsHandler ReturnResults;
        public event TracingHandler ReturnTracing;

        public enum EngineType
        {
            NotSpecified,
            Abbyy,
            Google,
            Microsoft
        }

        /// <summary>
        /// Defaults to three minutes; subclasses pass this value to TimeoutAfter around their
        /// awaited calls.
        /// </summary>
        public TimeSpan Timeout = new TimeSpan(0, 3, 0);

        protected Engine()
        {
        }

        /// <summary>
        /// With Tracing on, a trace record holding the JSON form of results is raised before the
        /// results event, so results must not be null then. With no subscribers, the invoke does
        /// nothing.
        /// </summary>
        protected virtual void RaiseResultsEvent(Guid taskId, Result results, EngineType engineType)
        {
            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(engineType, new StackTrace(), results.ToJson()));
            }

            ReturnResults?.Invoke(this, taskId, results);
        }

        protected virtual void RaiseTracingEvent(Guid taskId, string traceRecord)
        {
            ReturnTracing?.Invoke(this, taskId, traceRecord);
        }

        /// <summary>
        /// Joins five fields with tab characters: local time text, its tick count, the engine name,
        /// the stack trace and detail. The stack trace text can contain line breaks, so one record
        /// may span several lines.
        /// </summary>
        public string BuildTraceRecord(EngineType engineType, StackTrace stackTrace, string detail = "")
        {
            List<string> parts = new List<string>();
            DateTime now = DateTime.Now;

            parts.Add(now.ToString());
            parts.Add(now.Ticks.ToString());
            parts.Add(engineType.ToString());
            parts.Add(stackTrace.ToString());
            parts.Add(detail);

            return string.Join("\t", parts);
        }

        /// <summary>
        /// Checks run in order and the first match wins: exception types come first, then
        /// substrings of the upper-cased message. For example, a message holding both 429 and
        /// PAYMENT yields RateLimitExceeded. The Unauthorized and BadRequest tests search for the
        /// enum names in upper case, and anything unmatched becomes Failed with the full exception
        /// text. The result is published before throwExceptions decides between rethrowing and
        /// returning it.
        /// </summary>
        protected Result HandleException(Exception ex, Guid taskId, bool throwExceptions, EngineType engineType)
        {
            string message = ex.Message.ToUpperInvariant();
            Result result;

            if (ex is UriFormatException)
            {
                result = new Result(OperationStatus.InvalidUri) { Text = "[INVALID URI]" };
            }
            else if (ex is TimeoutException)
            {
                result = new Result(OperationStatus.TimeOut) { Text = "[TIMED OUT]" };
            }
            else if (ex is OperationCanceledException)
            {
                result = new Result(OperationStatus.Cancelled) { Text = "[CANCELLED]" };
            }
            else if (message.Contains("429"))
            {
                result = new Result(OperationStatus.RateLimitExceeded) { Text = "[RATE LIMIT EXCEEDED]" };
            }
            else if (message.Contains("CREDITS"))
            {
                result = new Result(OperationStatus.CreditsExhausted) { Text = "[CREDITS EXHAUSTED]" };
            }
            else if (message.Contains("PAYMENT"))
            {
                result = new Result(OperationStatus.PaymentRequired) { Text = "[PAYMENT REQUIRED]" };
            }
            else if (message.Contains(OperationStatus.Unauthorized.ToString().ToUpperInvariant()))
            {
                result = new Result(OperationStatus.Unauthorized) { Text = "[UNAUTHORIZED]" };
            }
            else if (message.Contains(OperationStatus.BadRequest.ToString().ToUpperInvariant()))
            {
                result = new Result(OperationStatus.BadRequest) { Text = "[BAD REQUEST]" };
            }
            else
            {
                result = new Result(OperationStatus.Failed) { Text = ex.ToString() };
            }

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(engineType, new StackTrace(), ex.ToString()));
            }

            RaiseResultsEvent(taskId, result, engineType);

            if (throwExceptions)
            {
                throw ex;
            }
            else
            {
                return result;
            }
        }
    }
}
