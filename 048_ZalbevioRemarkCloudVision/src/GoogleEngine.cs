/*
 * Runs Google Cloud Vision document text detection on an image file or stream and reshapes the
 * response into this library's Result, Page, Line, Word and Symbol objects. Each public read wraps
 * image loading in a factory. The private ReadAsync then calls the client with optional language
 * hints, converts the TextAnnotation through GetResult and raises the results event, while
 * failures go to HandleException. GetResult flattens each page's blocks and paragraphs into one
 * word list and groups the words into lines by vertical position. It then sorts each line left to
 * right and gives each line a box enclosing its words. The synchronous, task-returning and
 * event-based entry points differ only in how the caller receives the Result.
 */
using Google.Cloud.Vision.V1;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

using Zalbevio.Remark.Cloud.Vision.Results;

namespace Zalbevio.Remark.Cloud.Vision
{
    public class GoogleEngine : Engine
    {
        /// <summary>
        /// Built once in the constructor from the credentials text and reused for every request.
        /// </summary>
        private ImageAnnotatorClient googleClient;

        public readonly string JsonCredentials;

        /// <summary>
        /// Tracing is set first so the check at the end sees the caller's choice. The trace uses
        /// Guid.Empty because no task exists yet.
        /// </summary>
        public GoogleEngine(string jsonCredentials, bool tracing = false)
        {
            this.Tracing = tracing;

            this.JsonCredentials = jsonCredentials;

            // The builder gets the credentials text itself, not a file path; GetJsonFromFile can
            // supply that text from a file.
            googleClient = new ImageAnnotatorClientBuilder { JsonCredentials = jsonCredentials }.Build();

            if (this.Tracing)
            {
                RaiseTracingEvent(Guid.Empty, BuildTraceRecord(EngineType.Google, new StackTrace(), "jsonCredentials"));
            }
        }

        /// <summary>
        /// Returns the text of a credentials file, as JsonCredentials takes it.
        /// </summary>
        public static string GetJsonFromFile(string file)
        {
            return File.ReadAllText(file);
        }

        /// <summary>
        /// Treats vertex 0 and vertex 2 as opposite corners and returns Y before X for each. For
        /// example, vertices (10,20), (50,20), (50,35), (10,35) give [20, 10, 35, 50]. The box
        /// needs at least three vertices.
        /// </summary>
        internal static List<double> GetBoundingBox(BoundingPoly box)
        {
            return new List<double> { box.Vertices[0].Y, box.Vertices[0].X, box.Vertices[2].Y, box.Vertices[2].X };
        }

        /// <summary>
        /// Blocks the caller on the task's Result, so a failure reaches the caller wrapped in an
        /// AggregateException. This overload adds no TimeoutAfter wrapper of its own, and the new
        /// task id is seen only by event subscribers.
        /// </summary>
        public Result Read(string imageFile, GoogleOptions options)
        {
            Guid taskId = Guid.NewGuid();

            // The file is opened inside the lambda, so the open happens within the private
            // ReadAsync's try block and its errors take the HandleException path.
            Result result = ReadAsync(() => Image.FromFile(imageFile), taskId, options).Result;

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), imageFile));
            }

            return result;
        }

        public Result Read(Stream imageStream, GoogleOptions options)
        {
            Guid taskId = Guid.NewGuid();

            Result result = ReadAsync(() => Image.FromStream(imageStream), taskId, options).Result;

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), "imageStream"));
            }

            return result;
        }

        /// <summary>
        /// Awaits the same private read under TimeoutAfter with Timeout. The final trace record
        /// here is raised after the results event the private read already sent.
        /// </summary>
        public async Task<Result> ReadAsync(string imageFile, GoogleOptions options)
        {
            Guid taskId = Guid.NewGuid();

            Result result = await ReadAsync(() => Image.FromFile(imageFile), taskId, options).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), imageFile));
            }

            return result;
        }

        public async Task<Result> ReadAsync(Stream imageStream, GoogleOptions options)
        {
            Guid taskId = Guid.NewGuid();

            Result result = await ReadAsync(() => Image.FromStream(imageStream), taskId, options).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), "imageStream"));
            }

            return result;
        }

        /// <summary>
        /// The caller supplies taskId, so results arriving through ReturnResults can be matched to
        /// this request; the returned Task carries no Result.
        /// </summary>
        public async Task ReadAsyncEventBased(string imageFile, Guid taskId, GoogleOptions options)
        {
            await ReadAsyncEventBased(() => Image.FromFile(imageFile), taskId, options).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);
        }

        public async Task ReadAsyncEventBased(Stream imageStream, Guid taskId, GoogleOptions options)
        {
            await ReadAsyncEventBased(() => Image.FromStream(imageStream), taskId, options).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);
        }

        /// <summary>
        /// throwExceptions defaults to true and no call in this class overrides it. A failure is
        /// therefore first published as a Result through ReturnResults and then rethrown.
        /// </summary>
        private async Task<Result> ReadAsync(Func<Image> image, Guid taskId, GoogleOptions options, bool throwExceptions = true)
        {
            try
            {
                ImageContext imageContext = null;
                // Hints are sent only when options is set and lists at least one language;
                // otherwise the context stays null. A null Languages array makes Any throw, which
                // lands in the catch below.
                if (options != null && options.Languages.Any())
                {
                    imageContext = new ImageContext();
                    foreach (Language language in options.Languages)
                    {
                        imageContext.LanguageHints.Add(GoogleOptions.GetLanguageCode(language));
                    }
                }

                // The client call is wrapped in TimeoutAfter with the same Timeout value that the
                // public async overloads use around the whole read.
                TextAnnotation recognitionResult = await googleClient.DetectDocumentTextAsync(image(), imageContext).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);

                if (this.Tracing)
                {
                    // A null annotation is traced as empty text; GetResult then yields a Succeeded
                    // Result with no pages.
                    RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), recognitionResult == null ? string.Empty : recognitionResult.ToString()));
                }

                Result result = GetResult(recognitionResult);
                RaiseResultsEvent(taskId, result, EngineType.Google);

                return GetResult(recognitionResult);
            }
            catch (Exception ex)
            {
                return HandleException(ex, taskId, throwExceptions, EngineType.Google);
            }
        }

        /// <summary>
        /// Reuses the private read with the caller's task id. The returned Result is not kept
        /// because subscribers already received it through ReturnResults.
        /// </summary>
        private async Task ReadAsyncEventBased(Func<Image> image, Guid taskId, GoogleOptions options)
        {
            await ReadAsync(image, taskId, options).TimeoutAfter(this.Timeout).ConfigureAwait(continueOnCapturedContext: false);

            if (this.Tracing)
            {
                RaiseTracingEvent(taskId, BuildTraceRecord(EngineType.Google, new StackTrace(), "image"));
            }
        }

        /// <summary>
        /// Starts as Succeeded even when the annotation or its pages are null; in that case the
        /// Result has no pages. Each line's box comes from GetBoundingPoly over its sorted words,
        /// while each word and symbol keeps the box the service gave it. Symbols also carry the
        /// service's confidence and text.
        /// </summary>
        private Result GetResult(TextAnnotation recognitionResult)
        {
            Result result = new Result(OperationStatus.Succeeded);

            if (recognitionResult != null && recognitionResult.Pages != null)
            {
                foreach (Google.Cloud.Vision.V1.Page apage in recognitionResult.Pages)
                {
                    Zalbevio.Remark.Cloud.Vision.Results.Page page = new Zalbevio.Remark.Cloud.Vision.Results.Page();

                    List<Google.Cloud.Vision.V1.Word> wordsOnPage = GetWordsOnPage(apage);

                    foreach (List<Google.Cloud.Vision.V1.Word> line in GroupWordsIntoLines(wordsOnPage))
                    {
                        Zalbevio.Remark.Cloud.Vision.Results.Line uline = new Zalbevio.Remark.Cloud.Vision.Results.Line(GetBoundingBox(GetBoundingPoly(line)));

                        foreach (Google.Cloud.Vision.V1.Word word in line)
                        {
                            Zalbevio.Remark.Cloud.Vision.Results.Word uword = new Zalbevio.Remark.Cloud.Vision.Results.Word(GetBoundingBox(word.BoundingBox));

                            foreach (Google.Cloud.Vision.V1.Symbol symbol in word.Symbols)
                            {
                                uword.Symbols.Add(new Zalbevio.Remark.Cloud.Vision.Results.Symbol(GetBoundingBox(symbol.BoundingBox)) { Confidence = symbol.Confidence, Text = symbol.Text });
                            }

                            uline.Words.Add(uword);
                        }

                        page.Lines.Add(uline);
                    }

                    result.Pages.Add(page);
                }
            }

            return result;
        }

        /// <summary>
        /// Keeps block and paragraph order, so words appear in the sequence the service returned
        /// them, not sorted by position.
        /// </summary>
        private List<Google.Cloud.Vision.V1.Word> GetWordsOnPage(Google.Cloud.Vision.V1.Page page)
        {
            List<Google.Cloud.Vision.V1.Word> wordsOnPage = new List<Google.Cloud.Vision.V1.Word>();

            foreach (Google.Cloud.Vision.V1.Block block in page.Blocks)
            {
                foreach (Google.Cloud.Vision.V1.Paragraph paragraph in block.Paragraphs)
                {
                    wordsOnPage.AddRange(paragraph.Words);
                }
            }

            return wordsOnPage;
        }

        /// <summary>
        /// lineBreaks and lines share indexes: lineBreaks[i] holds the largest bottom Y seen so far
        /// in lines[i]. A word's top is its first vertex Y and its bottom its last vertex Y. A word
        /// that matches no line opens a new one, so no line is ever empty. Lines keep the order in
        /// which their first word appeared.
        /// </summary>
        private List<List<Google.Cloud.Vision.V1.Word>> GroupWordsIntoLines(List<Google.Cloud.Vision.V1.Word> wordsOnPage)
        {
            List<int> lineBreaks = new List<int>();
            List<List<Google.Cloud.Vision.V1.Word>> lines = new List<List<Google.Cloud.Vision.V1.Word>>();

            foreach (Google.Cloud.Vision.V1.Word word in wordsOnPage)
            {
                int top = word.BoundingBox.Vertices.First().Y;
                int bottom = word.BoundingBox.Vertices.Last().Y;

                int index = FindLine(lineBreaks, top, bottom);

                if (index == -1)
                {
                    lineBreaks.Add(bottom);
                    List<Google.Cloud.Vision.V1.Word> line = new List<Google.Cloud.Vision.V1.Word>();
                    line.Add(word);
                    lines.Add(line);
                }
                else
                {
                    lines[index].Add(word);

                    // Moving the break down to the new bottom lets later words that sit within
                    // this taller line still join it.
                    if (bottom > lineBreaks[index])
                    {
                        lineBreaks[index] = bottom;
                    }
                }
            }

            return SortWordsInEachLine(lines);
        }

        private List<List<Google.Cloud.Vision.V1.Word>> SortWordsInEachLine(List<List<Google.Cloud.Vision.V1.Word>> lines)
        {
            List<List<Google.Cloud.Vision.V1.Word>> sortedLines = new List<List<Google.Cloud.Vision.V1.Word>>();

            foreach (List<Google.Cloud.Vision.V1.Word> line in lines)
            {
                sortedLines.Add(SortWordsInLine(line));
            }

            return sortedLines;
        }

        /// <summary>
        /// OrderBy is stable, so words with equal left X keep their earlier order.
        /// </summary>
        private List<Google.Cloud.Vision.V1.Word> SortWordsInLine(List<Google.Cloud.Vision.V1.Word> line)
        {
            return line.OrderBy(word => word.BoundingBox.Vertices[0].X).ToList();
        }

        /// <summary>
        /// Builds an axis-aligned rectangle. v0 takes the smallest X and Y of the words' first
        /// vertices, v2 takes the largest X and Y of their third vertices, and v1 and v3 are set
        /// from those two. For example, boxes (10,20)-(50,35) and (60,18)-(90,33) give v0 (10,18),
        /// v1 (90,18), v2 (90,35) and v3 (10,35). Returns null for an empty list, which
        /// GroupWordsIntoLines never produces.
        /// </summary>
        private BoundingPoly GetBoundingPoly(List<Google.Cloud.Vision.V1.Word> words)
        {
            if (!words.Any())
            {
                return null;
            }

            BoundingPoly poly = new BoundingPoly();

            Google.Protobuf.Collections.RepeatedField<Vertex> vertices = words.First().BoundingBox.Vertices;

            // Copying the vertices leaves the first word's own box unchanged while the corners are
            // widened.
            Vertex v0 = new Vertex(vertices[0]);
            Vertex v1 = new Vertex(vertices[1]);
            Vertex v2 = new Vertex(vertices[2]);
            Vertex v3 = new Vertex(vertices[3]);

            for (int i = 1; i < words.Count; i++)
            {
                Google.Protobuf.Collections.RepeatedField<Vertex> currentVertices = words[i].BoundingBox.Vertices;

                if (v0.X > currentVertices[0].X)
                {
                    v0.X = currentVertices[0].X;
                }

                if (v0.Y > currentVertices[0].Y)
                {
                    v0.Y = currentVertices[0].Y;
                }

                if (v2.X < currentVertices[2].X)
                {
                    v2.X = currentVertices[2].X;
                }

                if (v2.Y < currentVertices[2].Y)
                {
                    v2.Y = currentVertices[2].Y;
                }
            }

            v1.X = v2.X;
            v1.Y = v0.Y;
            v3.X = v0.X;
            v3.Y = v2.Y;

            poly.Vertices.AddRange(new List<Vertex> { v0, v1, v2, v3 });

            return poly;
        }

        /// <summary>
        /// Returns the first line whose break lies below the word's top and that either contains
        /// the word's bottom or is overhung by less than half the word's height (integer division).
        /// Example: break 30, word top 25, bottom 40 gives half height 7 and overhang 10, so no
        /// match. Word top 12, bottom 34 gives half height 11 and overhang 4, so it joins. The test
        /// depends only on the break value, so IndexOf finds the position the loop reached.
        /// </summary>
        private int FindLine(List<int> lineBreaks, int top, int bottom)
        {
            foreach (int lineBreak in lineBreaks)
            {
                if (top < lineBreak)
                {
                    if (bottom <= lineBreak)
                    {
                        return lineBreaks.IndexOf(lineBreak);
                    }
                    else
                    {
                        int charHeight = (bottom - top) / 2;

                        if ((bottom - lineBreak) < charHeight)
                        {
                            return lineBreaks.IndexOf(lineBreak);
                        }
                    }
                }
            }

            return -1;
        }

        /// <summary>
        /// Members take implicit integer values in declaration order, so inserting one shifts the
        /// numbers of all later members. GoogleOptions maps each member through case labels, not
        /// numbers.
        /// </summary>
        public enum Language
        {
            Afrikaans,
            Albanian,
            Arabic,
            Armenian,
            Belorussian,
            Bengali,
            Bulgarian,
            Catalan,
            Chinese,
            Croatian,
            Czech,
            Danish,
            Dutch,
            English,
            Estonian,
            Filipino,
            Finnish,
            French,
            German,
            Greek,
            Gujarati,
            Hebrew,
            Hindi,
            Hungarian,
            Icelandic,
            Indonesian,
            Italian,
            Japanese,
            Kannada,
            Khmer,
            Korean,
            Lao,
            Latvian,
            Lithuanian,
            Macedonian,
            Malay,
            Malayalam,
            Marathi,
            Nepali,
            Norwegian,
            Persian,
            Polish,
            Portuguese,
            Punjabi,
            Romanian,
            Russian,
            RussianOldSpelling,
            SerbianCyrillic,
            SerbianLatin,
            Slovak,
            Slovenian,
            Spanish,
            Swedish,
            Tamil,
            Telugu,
            Thai,
            Turkish,
            Ukrainian,
            Vietnamese,
            Yiddish
        }
    }
}
