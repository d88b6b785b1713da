/*
 * Wraps the Azure Computer Vision client for two recognition paths and converts their output into
 * the engine-neutral Result type. The Read (handwriting) path posts the image, takes the operation
 * id from the response's Operation-Location, then polls for the outcome until the status leaves
 * Running or NotStarted. The printed OCR path is a single awaited call with no polling. Both paths
 * end in GetResult, which flattens the service's output into one Page of Lines and Words.
 * Synchronous overloads block on the async methods, and event-based overloads suppress exceptions
 * so that outcomes arrive through RaiseResultsEvent and HandleException from the Engine base,
 * which also supplies Tracing, Cancel and Timeout.
 */
using Zalbevio.Remark.Cloud.Vision.Results;
using Microsoft.Azure.CognitiveServices.Vision.ComputerVision;
using Microsoft.Azure.CognitiveServices.Vision.ComputerVision.Models;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using Line = Zalbevio.Remark.Cloud.Vision.Results.Line;
using Word = Zalbevio.Remark.Cloud.Vision.Results.Word;

namespace Zalbevio.Remark.Cloud.Vision
{
	/// <summary>
	/// Microsoft Cognitive Services Computer Vision Engine
	/// </summary>
	public class MicrosoftEngine : Engine
	{
		/// <summary>
		/// Language choices for MicrosoftOptions; only the first entry in options.Languages is ever
		/// sent to the service, and MicrosoftOptions.GetLanguageCode turns it into a code.
		/// </summary>
		public enum Language
		{
			Afrikaans,
			Albanian,
			Arabic,
			Asturian,
			Basque,
			Bislama,
			Breton,
			Catalan,
			Cebuano,
			Chamorro,
			ChineseSimplified,
			ChineseTraditional,
			Cornish, 
			Corsican,
			CrimeanTatarLatin,
			Czech,
			Danish, 
			Dutch,
			English,
			Estonian,
			Fijian,
			Filipino,
			Finnish, 
			French,
			Friulian,
			Galician,
			German,
			Gilbertese,
			Greek, 
			Greenlandic,
			HaitianCreole,
			Hani, 
			HmongDawLatin,
			Hungarian,
			Indonesian,
			Interlingua,
			InuktitutLatin,
			Irish,
			Italian,
			Japanese,
			Javanese, 
			Kiche,
			Kabuverdianu,
			KachinLatin,
			KaraKalpak, 
			Kashubian, 
			Khasi, 
			Korean, 
			KurdishLatin, 
			Luxembourgish, 
			MalayLatin,
			Manx, 
			Neapolitan,
			Norwegian, 
			Occitan, 
			Polish, 
			Portuguese, 
			Romanian, 
			Romansh, 
			Russian, 
			Scots, 
			ScottishGaelic,
			SerbianCyrillic,
			SerbianLatin, 
			Slovak,
			Slovenian,
			Spanish,
			SwahiliLatin,
			Swedish,
			TatarLatin,
			Tetum,
			Turkish, 
			UpperSorbian,
			UzbekLatin, 
			Volapük, 
			Walser,
			WesternFrisian, 
			YucatecMaya, 
			Zhuang, 
			Zulu
		}
		/// <summary>
		/// The starting poll interval grows by 100 ms per round while below MaxPollMilliseconds, so
		/// the default runs 500, 600, … 3000 and then stays at 3000; a caller value such as 2950
		/// ends at 3050, not exactly at the cap.
		/// </summary>
		private const int DefaultPollMilliseconds = 500;
		private const int MaxPollMilliseconds = 3000;
		public readonly string EndPoint;
		public readonly string Key;
		private ComputerVisionClient microsoftClient;

		/// <summary>
		/// Constructor
		/// </summary>
		public MicrosoftEngine(string endpoint, string key, bool tracing = false)
		{
			Tracing = tracing;
			EndPoint = endpoint;
			Key = key;
			// Every call in this class goes through this one client, so the endpoint and key are
			// fixed for the lifetime of the engine.
			microsoftClient = new ComputerVisionClient(new ApiKeyServiceClientCredentials(key))
			{
				Endpoint = endpoint
			};

			if (Tracing)
			{
				RaiseTracingEvent(Guid.Empty, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), endpoint));
			}
		}

		/// <summary>
		/// Only synchronous call with no Exception in signature.
		/// Non-Exception methods are for automation.
		/// </summary>
		public Result ReadICR(Stream imageStream, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			Guid id = Guid.NewGuid();
			// Blocking on .Result means a faulted task surfaces as an AggregateException wrapping
			// the original error, not the original exception itself.
			Result result = ReadICRWaitAsyncResults(id, imageStream, options, pollMilliseconds, true).Result;
			if (Tracing)
			{
				RaiseTracingEvent(id, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "imageStream"));
			}
			return result;
		}

		/// <summary>
		/// For synchronous automation.
		/// 
		/// imageFile can be a single image or a multi-page TIFF or PDF
		/// </summary>
		public Result ReadICR(string imageFile, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			// The stream is disposed once the read has returned, so the file is not left open.
			using (Stream imageStream = new FileInfo(imageFile).OpenRead())
			{
				return ReadICR(imageStream, options, pollMilliseconds);
			}
		}

		/// <summary>
		/// This is the only ICR POST call Microsoft provides, and it is not awaitable!
		/// </summary>
		public async Task<Guid> ReadICRAsync(Stream imageStream, Guid taskId, MicrosoftOptions options)
		{
			// Stays null when there are no options or no languages, and that null is what gets
			// passed on to ReadInStreamAsync; any languages after the first are ignored.
			string languageCode = null;
			if ((options != null) && options.Languages.Any())
			{
				languageCode = MicrosoftOptions.GetLanguageCode(options.Languages.First());
			}
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "ReadICRAsync:Start"));
			}
			ReadInStreamHeaders headers = await microsoftClient.ReadInStreamAsync(imageStream, languageCode).TimeoutAfter(Timeout).ConfigureAwait(false);
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), (headers != null) ? headers.ToString() : string.Empty));
			}
			// Only the operation id is returned; the recognized text must be fetched separately
			// with GetICRAsyncResults, which ReadICRWaitAsyncResults does in its polling loop.
			return GetOperationId(headers, taskId);
		}

		/// <summary>
		/// This Is the only End-To-End method callable.
		/// 
		/// Wait until reads are completed...
		/// </summary>
		public async Task<Result> ReadICRWaitAsyncResults(Guid taskId, Stream imageStream, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds, bool throwExceptions = true)
		{
			Result result;

			try
			{
				if (Tracing)
				{
					RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "ReadICRWaitAsyncResults:Start"));
				}
				Guid operationId = await ReadICRAsync(imageStream, taskId, options).TimeoutAfter(Timeout).ConfigureAwait(false);
				if (Tracing)
				{
					RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "imageStream"));
				}

				// The loop sleeps before its first poll, so even an operation that is already
				// finished costs one interval. Cancel is checked once per round, before the sleep.
				// The only other way out is a status other than Running or NotStarted, for example
				// Failed, whose Result is returned without pages.
				do
				{
					if (Cancel) { throw new OperationCanceledException("Cancelled"); }
					// Thread.Sleep blocks the current thread rather than awaiting, so the wait
					// holds that thread for the whole interval.
					Thread.Sleep(pollMilliseconds);
					result = await GetICRAsyncResults(operationId, taskId).TimeoutAfter(Timeout).ConfigureAwait(false);
					if (Tracing)
					{
						RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), result.Status.ToString()));
					}
					if (pollMilliseconds < MaxPollMilliseconds)
					{
						pollMilliseconds += 100;
					}
				}
				while ((result.Status == OperationStatus.Running) || (result.Status == OperationStatus.NotStarted));

				// Raised for every status that ends the loop, including Failed, not only for
				// Succeeded.
				RaiseResultsEvent(taskId, result, EngineType.Microsoft);
			}
			catch (Exception ex)
			{
				// Cancellation, timeouts, open or service errors and bad operation ids all end up
				// here; when HandleException does not throw, its returned Result is what the
				// caller receives.
				return HandleException(ex, taskId, throwExceptions, EngineType.Microsoft);
			}

			return result;
		}

		/// <summary>
		/// For the new Handwriting OCR this is the Non-Synchonous Response
		/// </summary>
		public async Task<Result> GetICRAsyncResults(Guid operationId, Guid taskId)
		{
			Microsoft.Rest.HttpOperationResponse<ReadOperationResult> nativeResults = await microsoftClient.GetReadResultWithHttpMessagesAsync(operationId).TimeoutAfter(Timeout).ConfigureAwait(false);
			// An explicit cast between enum types converts by underlying integer value, so this
			// relies on the SDK's status values lining up numerically with the Results
			// OperationStatus.
			OperationStatus status = (OperationStatus)nativeResults.Body.Status;
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), status.ToString()));
			}
			Result result;
			if (status == OperationStatus.Succeeded)
			{
				if (Tracing)
				{
					RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), (nativeResults.Body != null) ? nativeResults.Body.ToString() : string.Empty));
				}
				result = GetResult(nativeResults.Body.AnalyzeResult);
			}
			else
			{
				// A non-final or failed status yields a Result with no pages; the polling loop
				// reads only its Status.
				result = new Result(status);
			}
			return result;
		}

		/// <summary>
		/// Fully event-driven that does not wait for end result
		/// </summary>
		public async Task ReadICRAsyncEventBased(string imageFile, Guid taskId, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			Stream imageStream;
			try
			{
				// A missing or unreadable file is reported through HandleException without
				// throwing, and the method returns before any service call.
				imageStream = new FileInfo(imageFile).OpenRead();
			}
			catch (Exception ex)
			{
				HandleException(ex, taskId, false, EngineType.Microsoft);
				return;
			}
			// The stream is disposed only after the whole read-and-poll sequence has been awaited,
			// because the service call consumes it.
			using (imageStream)
			{
				await ReadICRAsyncEventBased(imageStream, taskId, options, pollMilliseconds).TimeoutAfter(Timeout).ConfigureAwait(false);
			}
		}

		/// <summary>
		/// Fully event-driven that does not wait for end result
		/// </summary>
		public async Task ReadICRAsyncEventBased(Stream imageStream, Guid taskId, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "ReadICRAsyncEventBased:Start"));
			}
			// With throwExceptions false, errors go to HandleException and the returned Result is
			// discarded; callers learn the outcome only from the results or exception events.
			await ReadICRWaitAsyncResults(taskId, imageStream, options, pollMilliseconds, false).TimeoutAfter(Timeout).ConfigureAwait(false);
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "imageStream"));
			}
		}

		/// <summary>
		/// Only synchronous call with no Exception in signature.
		/// Non-Exception methods are for automation.
		/// </summary>
		public Result ReadOCR(Stream imageStream, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			Guid id = Guid.NewGuid();
			Result result = ReadOCRWaitAsyncResults(id, imageStream, options, pollMilliseconds, true).Result;
			if (Tracing)
			{
				RaiseTracingEvent(id, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "imageStream"));
			}
			return result;
		}

		/// <summary>
		/// For synchronous automation.
		/// 
		/// imageFile can be a single image or a multi-page TIFF or PDF
		/// </summary>
		public Result ReadOCR(string imageFile, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			using (Stream imageStream = new FileInfo(imageFile).OpenRead())
			{
				return ReadOCR(imageStream, options, pollMilliseconds);
			}
		}

		/// <summary>
		/// This is Awaitable!
		/// </summary>
		public async Task<Result> ReadOCRAsync(Stream imageStream, MicrosoftOptions options)
		{
			OcrResult ocr = null;
			// The language code must parse as an OcrLanguages member name. If there are no options
			// or no languages, or the code does not parse, the call is made without a language.
			// The leading false is the SDK's detectOrientation argument.
			if ((options != null) && options.Languages.Any() && Enum.TryParse(MicrosoftOptions.GetLanguageCode(options.Languages.First()), out OcrLanguages ocrLanguage))
			{
				ocr = await microsoftClient.RecognizePrintedTextInStreamAsync(false, imageStream, ocrLanguage).TimeoutAfter(Timeout).ConfigureAwait(false);
			}
			else
			{
				ocr = await microsoftClient.RecognizePrintedTextInStreamAsync(false, imageStream).TimeoutAfter(Timeout).ConfigureAwait(false);
			}
			if (Tracing)
			{
				// No task id reaches this method, so its trace event is tagged with Guid.Empty.
				RaiseTracingEvent(Guid.Empty, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), (ocr != null) ? ocr.ToString() : string.Empty));
			}
			return GetResult(ocr);
		}

		/// <summary>
		/// This Is the only End-To-End method callable.
		/// 
		/// Wait until reads are completed...
		/// </summary>
		public async Task<Result> ReadOCRWaitAsyncResults(Guid taskId, Stream imageStream, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds, bool throwExceptions = true)
		{
			try
			{
				// Printed OCR returns its text in this one response, so unlike the Read path there
				// is no operation id and no polling loop.
				Result result = await ReadOCRAsync(imageStream, options).TimeoutAfter(Timeout).ConfigureAwait(false);

				RaiseResultsEvent(taskId, result, EngineType.Microsoft);

				return result;
			}
			catch (Exception ex)
			{
				return HandleException(ex, taskId, throwExceptions, EngineType.Microsoft);
			}
		}

		/// <summary>
		/// Fully event-driven that does not wait for end result
		/// </summary>
		public async Task ReadOCRAsyncEventBased(string imageFile, Guid taskId, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			// Unlike the ICR file overload, an error opening the file is not caught here and
			// propagates to whoever awaits this method.
			using (Stream imageStream = new FileInfo(imageFile).OpenRead())
			{
				await ReadOCRAsyncEventBased(imageStream, taskId, options, pollMilliseconds).TimeoutAfter(Timeout).ConfigureAwait(false);
			}
		}

		/// <summary>
		/// Fully event-driven that does not wait for end result
		/// </summary>
		public async Task ReadOCRAsyncEventBased(Stream imageStream, Guid taskId, MicrosoftOptions options, int pollMilliseconds = DefaultPollMilliseconds)
		{
			await ReadOCRWaitAsyncResults(taskId, imageStream, options, pollMilliseconds, false).TimeoutAfter(Timeout).ConfigureAwait(false);
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), "imageStream"));
			}
		}

		/// <summary>
		/// Parses the last 36 characters of Operation-Location, the length of a hyphenated GUID
		/// string, so the URL must end exactly in the operation id or new Guid throws a
		/// FormatException.
		/// </summary>
		private Guid GetOperationId(ReadInStreamHeaders headers, Guid taskId)
		{
			string url = headers.OperationLocation;
			if (Tracing)
			{
				RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Microsoft, new StackTrace(), url));
			}
			return new Guid(url.Substring(url.Length - 36));
		}

		/// <summary>
		/// All OCR regions are merged into a single Page, so region grouping is lost. Lines get no
		/// Text and words no Confidence here, and word order is kept as the service returns it.
		/// </summary>
		private Result GetResult(OcrResult recognitionResult)
		{
			Result result = new Result(OperationStatus.Succeeded);
			Page page = new Page();
			foreach (OcrRegion region in recognitionResult.Regions)
			{
				foreach (OcrLine line in region.Lines)
				{
					Line tempLine = new Line(line.BoundingBox);
					foreach (OcrWord word in line.Words)
					{
						tempLine.Words.Add(new Word(word.BoundingBox)
						{
							Text = word.Text,
						});
					}
					page.Lines.Add(tempLine);
				}
			}
			result.Pages.Add(page);

			return result;
		}

		/// <summary>
		/// Every ReadResult is appended to the same single Page, so for multi-page input the page
		/// boundaries are not preserved in the returned Result.
		/// </summary>
		private Result GetResult(AnalyzeResults recognitionResult)
		{
			Result result = new Result(OperationStatus.Succeeded);
			Page page = new Page();
			foreach (ReadResult read in recognitionResult.ReadResults)
			{
				foreach (Microsoft.Azure.CognitiveServices.Vision.ComputerVision.Models.Line line in read.Lines)
				{
					Line tempLine = new Line(line.BoundingBox)
					{
						Text = line.Text
					};
					foreach (Microsoft.Azure.CognitiveServices.Vision.ComputerVision.Models.Word word in line.Words)
					{
						tempLine.Words.Add(new Word(word.BoundingBox)
						{
							Text = word.Text,
							Confidence = word.Confidence
						});
					}
					// Words are re-sorted left to right by Left, while the line's Text remains
					// exactly as the service gave it.
					tempLine.Words = SortWordsInLine(tempLine.Words);
					page.Lines.Add(tempLine);
				}
			}
			result.Pages.Add(page);

			return result;
		}

		private List<Word> SortWordsInLine(List<Word> line)
		{
			// OrderBy is a stable sort, so words with equal Left values keep their original
			// relative order.
			return line.OrderBy(word => word.Left).ToList();
		}
	}
}
