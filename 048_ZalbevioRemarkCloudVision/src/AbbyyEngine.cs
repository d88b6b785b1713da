/*
 * Sends an image to a cloud OCR service for text-field recognition, waits for the remote task to
 * finish, and turns the returned XML into a Result with one page of lines, words and symbols.
 * Every read path takes the same steps: upload with ProcessTextFieldAsync, poll WaitTaskAsync
 * until the task leaves Queued or InProgress, require exactly one result URL, download it in
 * GetResultsAsync, then parse it in GetResults. The OcrClient is built once in Initialize from the
 * constructor's credentials and host, and all calls share it. The event-based path also raises
 * tracing and results events keyed by a caller-supplied Guid, and it hands errors to
 * HandleException instead of throwing them.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Abbyy.CloudSdk.V2.Client;
using Abbyy.CloudSdk.V2.Client.Models;
using Abbyy.CloudSdk.V2.Client.Models.Enums;
using Zalbevio.Remark.Cloud.Vision.Results;
using TaskStatus = Abbyy.CloudSdk.V2.Client.Models.Enums.TaskStatus;
using System.Diagnostics;
using System.Xml;
using System.Linq;

namespace Zalbevio.Remark.Cloud.Vision
{
    public class AbbyyEngine : Engine
    {
        /// <summary>
        /// Assigned only in Initialize, so every constructor must call Initialize before any read
        /// uses it.
        /// </summary>
        private OcrClient abbyyClient;
        public readonly string ApplicationId;
        public readonly string Password;
        public readonly string Host;
        public const string defaultHost = "https://cloud-westus.ocrsdk.com";
        /// <summary>
        /// Name sent with every uploaded stream in place of the real file name.
        /// </summary>
        private const string defaultFileName = "abbyyResults";

        public AbbyyEngine(string applicationId, string password, bool tracing = false)
        {
            // Tracing is set before Initialize runs so that Initialize's trace event can see it;
            // the same order holds in the other constructor.
            Tracing = tracing;
            Password = password;
            ApplicationId = applicationId;
            Host = defaultHost;
            Initialize(applicationId, password, AbbyyEngine.defaultHost);
        }

        public AbbyyEngine(string applicationId, string password, string host, bool tracing = false)
        {
            Tracing = tracing;
            Password = password;
            ApplicationId = applicationId;
            Host = host;
            Initialize(applicationId, password, host);
        }

        private void Initialize(string applicationId, string password, string host)
        {
            abbyyClient = new OcrClient(new AuthInfo()
            {
                ApplicationId = applicationId,
                Host = host,
                Password = password
            });

            if (Tracing == true)
            {
                // Guid.Empty marks this trace as belonging to no read task.
                RaiseTracingEvent(Guid.Empty, BuildTraceRecord(Engine.EngineType.Abbyy, new StackTrace(), applicationId));
            }
        }

        public enum Language
        {
            Abkhaz, Adyghe, Afrikaans, Agul, Albanian, Altaic, Arabic, ArmenianEastern, ArmenianGrabar, ArmenianWestern, Avar, Aymara, AzeriCyrillic, AzeriLatin, Bashkir, Basque, Belarusian, Bemba, Blackfoot, Breton, Bugotu, Bulgarian, Buryat, Catalan, Chamorro, Chechen, ChinesePRC, ChineseTaiwan, Chukcha, Chuvash, CMC7, Corsican, CrimeanTatar, Croatian, Crow, Czech, Danish, Dargwa, Digits, Dungan, Dutch, DutchBelgian, E13B, English, EskimoCyrillic, EskimoLatin, Esperanto, Estonian, Even, Evenki, Farsi,Faeroese,Fijian, Finnish, French, Frisian, Friulian, GaelicScottish, Gagauz, Galician, Ganda, German, GermanLuxembourg, GermanNewSpelling, Greek, Guarani, Hani, Hausa, Hawaiian, Hebrew, Hungarian, Icelandic, Ido, Indonesian, Ingush, Interlingua, Irish, Italian, Japanese, Jingpo, Kabardian, Kalmyk, KarachayBalkar, Karakalpak, Kasub, Kawa, Kazakh, Khakas, Khanty, Kikuyu, Kirghiz, Kongo, Korean, KoreanHangul, Koryak, Kpelle, Kumyk, Kurdish, Lak, Lappish, Latin, Latvian, LatvianGothic, Lezgin, Lithuanian, Luba, Macedonian, Malagasy, Malay, Malinke, Maltese, Mansi, Maori, Mari, Maya, Miao, Minangkabau, Mohawk, Mongol, Mordvin, Nahuatl, Nenets, Nivkh, Nogay, Norwegian, NorwegianBokmal, NorwegianNynorsk, Nyanja, Occidental, Ojibway, OldEnglish, OldFrench, OldGerman, OldItalian, OldSlavonic, OldSpanish, Ossetian, Papiamento, PidginEnglish, Polish, PortugueseBrazilian, PortugueseStandard, Provencal, Quechua, RhaetoRomanic, Romanian, RomanianMoldavia, Romany, Ruanda, Rundi, RussianOldSpelling, Russian, Samoan, Selkup, SerbianCyrillic, SerbianLatin, Shona, Dakota, Slovak, Slovenian, Somali, Sorbian, Sotho, Spanish, Sunda, Swahili, Swazi, Swedish, Tabassaran, Tagalog, Tahitian, Tajik, Tatar, Thai, Tongan, Tswana, Tun, Turkish, Turkmen, Tuvan, Udmurt, UighurCyrillic, UighurLatin, Ukrainian, UzbekCyrillic, UzbekLatin, Vietnamese, Visayan, Welsh, Wolof, Xhosa, Yakut, Yiddish, Zapotec, Zulu
        };

        public enum TextType
        {
            /// <summary>
            /// The numbers are given explicitly, so reordering members does not change their
            /// integer values; the values start at 1, not 0.
            /// </summary>
            Normal = 1, Typewriter = 2, Matrix = 3, Index = 4,
            Handprinted = 5, OcrA = 6, OcrB = 7, E13b = 8, Cmc7 = 9,
            Gothic = 10
        };

        public enum WritingStyle
        {
            Default = 0,
            American = 1,
            German = 2,
            Russian = 3,
            Polish = 4,
            Thai = 5,
            Japanese = 6,
            Arabic = 7,
            Baltic = 8,
            British = 9,
            Bulgarian = 10,
            Canadian = 11,
            Czech = 12,
            Croatian = 13,
            French = 14,
            Greek = 15,
            Hungarian = 16,
            Italian = 17,
            Romanian = 18,
            Slovak = 19,
            Spanish = 20,
            Turkish = 21,
            Ukrainian = 22,
            Common = 23,
            Chinese = 24,
            Azerbaijan = 25,
            Kazakh = 26,
            Kirgiz = 27,
            Latvian = 28
        };

        public enum MarkingType
        {
            SimpleText = 1,
            UnderlinedText = 2,
            TextInFrame = 3,
            GreyBoxes = 4,
            CharBoxSeries = 5,
            SimpleComb = 6,
            CombInFrame = 7,
            PartitionedFrame = 8
        };

        public Result Read(string imageFile, AbbyyOptions options)
        {
            // Blocks the calling thread until the asynchronous read ends; any failure reaches the
            // caller wrapped in an AggregateException, as .Result does.
            return ReadAsync(imageFile, options).Result;
        }
        public Result Read(System.IO.FileStream imageStream, AbbyyOptions options)
        {
            return ReadAsync(imageStream, options).Result;
        }

        public async Task<Result> ReadAsync(string imageFile, AbbyyOptions options)
        {
            // The await sits inside the using block, so the file stays open until the upload,
            // polling and download have all finished.
            using (FileStream imageStream = File.OpenRead(imageFile))
            {
                return await (ReadAsync(imageStream, options)).TimeoutAfter(Timeout).ConfigureAwait(false);
            }
        }

        /// <summary>
        /// Unlike ReadWaitResultAsync, this overload does not replace a null options with defaults,
        /// and it raises no events; errors propagate straight to the caller.
        /// </summary>
        public async Task<Result> ReadAsync(System.IO.FileStream imageStream, AbbyyOptions options)
        {
            TaskInfo task = await abbyyClient.ProcessTextFieldAsync(options.ToTextFieldProcessingParams(), imageStream, defaultFileName).TimeoutAfter(Timeout).ConfigureAwait(false);

            task = await this.WaitTaskAsync(task.TaskId).TimeoutAfter(Timeout).ConfigureAwait(false);

            // The parser reads one document only, so zero URLs or several URLs are both rejected
            // rather than picking one.
            if (task.ResultUrls.Count != 1)
            {
                throw new Exception("Wrong number of result sets.");
            }

            Result result = await GetResultsAsync(task.ResultUrls.First()).TimeoutAfter(Timeout).ConfigureAwait(false);
           
            return result;
        }

        public async Task ReadAsyncEventBased(string imageFile, Guid taskId, AbbyyOptions options)
        {
            // Passing false makes failures go through HandleException instead of throwing. The
            // caller gets the outcome through the results event raised inside ReadWaitResultAsync,
            // so the returned result is not passed on here.
            Result result = await ReadWaitResultAsync(imageFile, options, taskId, false).TimeoutAfter(Timeout).ConfigureAwait(false);
            if (Tracing == true)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(Engine.EngineType.Abbyy, new StackTrace(), imageFile));
            }
        }

        /// <summary>
        /// Shared worker for the event-based path. It traces each stage (task id, result URL) under
        /// the caller's taskId and raises the results event before returning. If anything in the
        /// try fails, including the file open or the URL count check, the return value comes from
        /// HandleException.
        /// </summary>
        private async Task<Result> ReadWaitResultAsync(string imageFile, AbbyyOptions options, Guid taskId, bool throwExceptions=true)
        {
            try
            {
                if(options == null)
                {
                    options = new AbbyyOptions(); // defaults
                }
                using (Stream imageStream = File.OpenRead(imageFile))
                {
                    TaskInfo task = await abbyyClient.ProcessTextFieldAsync(options.ToTextFieldProcessingParams(), imageStream, defaultFileName).TimeoutAfter(Timeout).ConfigureAwait(false);
                    if (Tracing == true)
                    {
                        RaiseTracingEvent(taskId, BuildTraceRecord(Engine.EngineType.Abbyy, new StackTrace(), task.TaskId.ToString()));
                    }

                    task = await this.WaitTaskAsync(task.TaskId).TimeoutAfter(Timeout).ConfigureAwait(false);

                    if (task.ResultUrls.Count != 1)
                    {
                        throw new Exception("Wrong number of result sets.");
                    }

                    if(Tracing == true)
                    {
                        RaiseTracingEvent(taskId, BuildTraceRecord(Engine.EngineType.Abbyy, new StackTrace(), task.ResultUrls.First()));
                    }
                    Result result = await GetResultsAsync(task.ResultUrls.First()).TimeoutAfter(Timeout).ConfigureAwait(false);

                    RaiseResultsEvent(taskId, result, Engine.EngineType.Abbyy);
                    return result;
                }
            }
            catch (Exception ex)
            {
                // With throwExceptions true, whatever HandleException does decides whether the
                // caller sees an exception or a Result.
                return HandleException(ex, taskId, throwExceptions, EngineType.Abbyy);
            }
        }

        /// <summary>
        /// Polls the task status until it is neither InProgress nor Queued. It returns the final
        /// TaskInfo only when the status is Completed; any other final status throws with the
        /// service's error text.
        /// </summary>
        private async Task<TaskInfo> WaitTaskAsync(Guid taskId)
        {
            TaskInfo task;
            bool keepWaiting;
            do
            {
                //for cancel functionality
                if (Cancel == true)
                {
                    // Cancel is checked before every status request, so a cancel takes effect at
                    // the next poll, at most one server-suggested delay later.
                    throw new OperationCanceledException("Cancelled");
                }
                task = await abbyyClient.GetTaskStatusAsync(taskId).TimeoutAfter(Timeout).ConfigureAwait(false);

                if(Tracing == true)
                {
                    RaiseTracingEvent(taskId, BuildTraceRecord(Engine.EngineType.Abbyy, new StackTrace(), task.Status.ToString()));
                }

                keepWaiting = task.Status == TaskStatus.InProgress ||
                              task.Status == TaskStatus.Queued;

                if (keepWaiting)
                {
                    // The wait between polls is whatever RequestStatusDelay the service returned,
                    // read as milliseconds; for example, 2000 means a two-second pause before the
                    // next status request.
                    await Task.Delay(TimeSpan.FromMilliseconds(task.RequestStatusDelay)).ConfigureAwait(false);
                }
            } while (keepWaiting);

            if (task.Status != TaskStatus.Completed)
            {
                throw new Exception(task.Error);
            }

            return task;
        }

        private async Task<Result> GetResultsAsync(string url)
        {
            // A new HttpClient is created and disposed for each download.
            using (var httpClient = new System.Net.Http.HttpClient())
            {
                if (String.IsNullOrWhiteSpace(url))
                {
                    throw new InvalidOperationException();
                }

                var xmlDoc = new XmlDocument();
                using (var stream = await httpClient.GetStreamAsync(url).TimeoutAfter(Timeout).ConfigureAwait(false))
                {
                    xmlDoc.Load(stream);
                }

                return GetResults(xmlDoc);
            }
        }

        private Result GetResults(XmlDocument xmlDocument)
        {
            // local-name() matches elements whatever their XML namespace, so the path works even
            // if the result uses a default namespace. Only the first field under the root document
            // element is read; if none exists the method throws.
            XmlNode fieldElement = xmlDocument.SelectSingleNode("/*[local-name()='document']/*[local-name()='field']");
            if (fieldElement == null)
            {
                throw new Exception();
            }

            // All lines go into this single page, so a Result from this engine always has exactly
            // one page.
            Page page = new Page();

            var lines = fieldElement.SelectNodes("*[local-name()='line']");
            if (lines != null)
            {
                foreach (XmlNode line in lines)
                {
                    List<Symbol> symbols = new List<Symbol>();

                    var chars = line.SelectNodes("*[local-name()='char']");
                    foreach (XmlNode xmlNode in chars)
                    {
                        symbols.Add(new Symbol(GetBoundingBox(xmlNode))
                        {
                            Text = xmlNode.InnerText,
                            Confidence = GetConfidence(xmlNode)
                        });
                    }

                    // A line with no char elements still becomes a Line, with an empty word list.
                    var gLine = new Line(box: GetBoundingBox(line));
                    gLine.Words.AddRange(CombineSymbolsIntoWords(symbols));

                    page.Lines.Add(gLine);
                }
            }

            return new Result(OperationStatus.Succeeded) { Pages = { page } };
        }

        /// <summary>
        /// Splits a line's symbols into words, treating any null, empty or whitespace symbol as a
        /// separator and dropping it. Runs of separators produce no empty words; for example,
        /// symbols a, b, space, space, c give two words, "ab" and "c". A trailing word with no
        /// separator after it is added after the loop.
        /// </summary>
        private List<Word> CombineSymbolsIntoWords(List<Symbol> symbols)
        {
            List<Word> words = new List<Word>();

            Word word = new Word();

            foreach (Symbol symbol in symbols)
            {
                if (String.IsNullOrWhiteSpace(symbol.Text))
                {
                    if (word.Symbols.Any())
                    {
                        words.Add(word);
                    }
                    word = new Word();
                    continue;
                }

                word.Symbols.Add(symbol);
            }

            if (word.Symbols.Any())
            {
                words.Add(word);
            }

            return words;
        }

        /// <summary>
        /// Returns the box in the order top, left, bottom, right. For top=10, left=20, bottom=30,
        /// right=40 the result is [10, 20, 30, 40]. If any of the four attributes is missing, the
        /// list comes back empty, never partly filled.
        /// </summary>
        private List<Double> GetBoundingBox(XmlNode xmlNode)
        {
            var vertices = new List<Double>();

            XmlNode topAttribute = xmlNode.Attributes.GetNamedItem("top");
            if (topAttribute == null)
            {
                return vertices;
            }
            XmlNode leftAttribute = xmlNode.Attributes.GetNamedItem("left");
            if (leftAttribute == null)
            {
                return vertices;
            }
            XmlNode bottomAttribute = xmlNode.Attributes.GetNamedItem("bottom");
            if (bottomAttribute == null)
            {
                return vertices;
            }
            XmlNode rightAttribute = xmlNode.Attributes.GetNamedItem("right");
            if (rightAttribute == null)
            {
                return vertices;
            }

            vertices.Add(Convert.ToDouble(topAttribute.Value));
            vertices.Add(Convert.ToDouble(leftAttribute.Value));
            vertices.Add(Convert.ToDouble(bottomAttribute.Value));
            vertices.Add(Convert.ToDouble(rightAttribute.Value));

            return vertices;
        }

        private Double GetConfidence(XmlNode xmlNode)
        {
            // A missing confidence attribute yields -1, which lies outside the 0–1 range that
            // scaled values use, so callers can tell it apart.
            XmlNode confidenceAttribute = xmlNode.Attributes.GetNamedItem("confidence");
            if (confidenceAttribute == null)
            {
                return -1;
            }

            // Scales the service's percentage to a fraction; for example, a confidence of 87
            // becomes 0.87.
            return Convert.ToDouble(confidenceAttribute.Value)/100.0; 
        }
    }
}
