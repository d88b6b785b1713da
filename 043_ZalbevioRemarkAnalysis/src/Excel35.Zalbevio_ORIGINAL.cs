/*
 * Builds a COM-visible class that writes scoring reports into an Excel workbook through Syncfusion
 * XlsIO. A caller must call Initialize first. Initialize stores the statistics, key definition,
 * responses and error object, reads optional preferences, builds the number formats and then sets
 * the initialized flag. ReportName, GetAvailableReports and Export each check that flag before
 * doing anything else. GetAvailableReports picks one of three fixed bitmasks for a survey, a test
 * or a ballot, and Export turns the requested ReportType flags into one worksheet per report,
 * dropping any sheet whose exporter returns false. Each of these three methods catches its own
 * exceptions, passes them to basError.HandleError together with the stored error object, and falls
 * back to an empty string, zero or false.
 */
using AnswerKey;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Syncfusion.XlsIO;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;

namespace Zalbevio.Remark.Analysis
{
    [ComClass("63e4afae-3681-4e68-882a-3758596e5106", "90274401-9182-4475-b389-644f22afbae5", "685ea109-8e8f-499e-9bd4-ae3fd11d97f3")]
    [Guid("63e4afae-3681-4e68-882a-3758596e5106")]
    [ClassInterface(ClassInterfaceType.None)]
    public partial class Excel35 : Excel35._Excel35
    {
        // COM Class to Export Reports to Excel

        #region Constants

        // class identifiers
        public const string ClassId = "63e4afae-3681-4e68-882a-3758596e5106";
        /// <summary>
        /// ClassId, InterfaceId and EventsId repeat the three arguments of the ComClass attribute,
        /// and ClassId also repeats the Guid attribute, so a change to one of these identifiers has
        /// to be made in every place it appears.
        /// </summary>
        public const string InterfaceId = "90274401-9182-4475-b389-644f22afbae5";
        public const string EventsId = "685ea109-8e8f-499e-9bd4-ae3fd11d97f3";

        internal const int RQSInvalidValue = -999;
        internal const int RQSClassAverage = -998;

        /// <summary>
        /// These are the keys Initialize looks up in the Preferences dictionary; when a key is
        /// missing, the matching field keeps its constructor default or whatever an earlier
        /// Initialize call stored.
        /// </summary>
        internal const string PreferenceUserDecimalPlacesExcel = "PreferenceUserDecimalPlacesExcel";
        internal const string PreferenceUserPartitionFactor = "PreferenceUserPartitionFactor";
        internal const string PreferenceUserIDDelimiter = "PreferenceUserIDDelimiter";
        internal const string PreferenceUserPartiallyCorrectCategory = "PreferenceUserPartiallyCorrectCategory";

        // Excel Number Formats
        private const string WholeNumberFormat = "#,##0";

        // bitmasks of the reports available for each kind of analysis
        private const int SurveyReports = 9975;
        /// <summary>
        /// Export uses TestReports and BallotReports as the report set when the All flag is
        /// requested, while SurveyReports is returned only by GetAvailableReports.
        /// </summary>
        private const int TestReports = 9983;
        private const int BallotReports = 515840;

        #endregion

        #region Variables

        // error handling
        private object oError;

        // preferences
        private int iPartitionFactor;
        /// <summary>
        /// Initialize reads the decimal place count from preferences and builds both
        /// DecimalNumberFormat and PercentNumberFormat from it.
        /// </summary>
        private int iDecimalPlaces;
        /// <summary>
        /// Starts as a single space; Initialize replaces it only when the delimiter preference
        /// exists.
        /// </summary>
        private string sIDDelimiter;

        /// <summary>
        /// True unless the partially correct preference equals 1; Initialize makes that comparison.
        /// </summary>
        private bool bTreatPartialCreditAsIncorrect;

        // Excel Number Formats
        private string PercentNumberFormat;
        /// <summary>
        /// These format strings stay empty until the end of Initialize, and GeneralNumberFormat
        /// then receives the same text as DecimalNumberFormat.
        /// </summary>
        private string DecimalNumberFormat;
        private string GeneralNumberFormat;

        // objects
        private object oResponses;
        /// <summary>
        /// oStats and oRDD hold the objects passed to Initialize; oRDD's version type separates
        /// surveys from tests, and Export clears oRDD.Questions.VersionID after a successful save.
        /// </summary>
        private RQSStats107.clsRQSGroupsStats oStats;
        private Definition.Interop.Key oRDD;

        // state
        private bool bInitialized;
        
        #endregion

        #region Construction/Initialization

        // Class construction sets default values
        public Excel35()
        {
            // Initialize private variables
            oError = null;

            // Defaults used when the matching preference is absent: partition factor 27, two
            // decimal places and a space as the ID delimiter.
            iPartitionFactor = 27;
            iDecimalPlaces = 2;
            sIDDelimiter = " ";

            // Partial credit counts as incorrect by default; only Initialize can change this.
            bTreatPartialCreditAsIncorrect = true;

            // The formats depend on iDecimalPlaces, which is only final after the preferences are
            // read, so they are built at the end of Initialize rather than here.
            PercentNumberFormat = string.Empty;
            DecimalNumberFormat = string.Empty;
            GeneralNumberFormat = string.Empty;

            // The data objects stay null and bInitialized stays false until Initialize succeeds;
            // the flag check in each public method stops them from reading these null fields.
            oResponses = null;
            oStats = null;
            oRDD = null;

            // Initialize public properties
            HeaderBackgroundColor = Color.LightGray;
            // The defaults are set through the Color properties, so each paired OLE property
            // returns the converted form of these values until a COM client sets it.
            AnswerListColor = Color.AliceBlue;
            TitleBackgroundColor = Color.Navy;
            // These colours are built from RGB parts; for example GreenColor is red 198, green
            // 239, blue 206, which GreenOleColor returns as 206*65536 + 239*256 + 198 = 13561798.
            GreenColor = Color.FromArgb(198, 239, 206);
            RedColor = Color.FromArgb(255, 199, 206);
            BrownColor = Color.FromArgb(255, 192, 128);
            YellowColor = Color.FromArgb(255, 235, 156);
            BarGreenColor = Color.FromArgb(155, 200, 89);
            BarRedColor = Color.FromArgb(200, 80, 77);
            // BarYellowColor starts with the same RGB values as YellowColor but is its own
            // property, so setting one leaves the other unchanged.
            BarYellowColor = Color.FromArgb(255, 235, 156);
        }

        // Initializes report settings
        public void Initialize(RQSStats107.clsRQSGroupsStats Stats, Zalbevio.Remark.Analysis.Definition.Interop.Key RDD, Scripting.Dictionary Preferences, object Responses, object Err, string CultureName = null)
        {
            // verify no null inputs
            if (Stats == null)
            {
                // The four required objects are checked before anything is stored, so a failed
                // call leaves earlier fields and bInitialized as they were. Err and CultureName
                // may be null. These throws are outside any try block and reach the caller
                // directly.
                throw new ArgumentNullException("Stats");
            }
            if (RDD == null)
            {
                throw new ArgumentNullException("RDD");
            }
            if (Preferences == null)
            {
                throw new ArgumentNullException("Preferences");
            }
            if (Responses == null)
            {
                throw new ArgumentNullException("Responses");
            }

            // adjust to a specific culture if needed (for example when debugging on a localized version of Excel)
            if (!string.IsNullOrWhiteSpace(CultureName))
            {
                // Only the UI culture of the calling thread changes, and it stays changed after
                // Initialize returns; CurrentCulture and other threads keep their settings. An
                // unknown culture name makes the CultureInfo constructor throw before any field is
                // stored.
                Thread.CurrentThread.CurrentUICulture = new CultureInfo(CultureName);
            }

            // store the results data object
            oResponses = RuntimeHelpers.GetObjectValue(Responses);

            // store the scoring statistics object
            oStats = Stats;

            // store the scoring RDD object
            oRDD = RDD;

            // save the error reference object
            oError = RuntimeHelpers.GetObjectValue(Err);

            // get the preferences
            if (Preferences.Exists(RuntimeHelpers.GetObjectValue(PreferenceUserDecimalPlacesExcel)))
            {
                // Conversion.Val reads the leading number from the value's text and gives 0 when
                // there is none. Math.Round then rounds to the nearest whole number with halves
                // going to the even neighbour, so "2.5" gives 2, "3.5" gives 4 and "3 places"
                // gives 3.
                iDecimalPlaces = (int)Math.Round(Conversion.Val(RuntimeHelpers.GetObjectValue(Preferences.get_Item(RuntimeHelpers.GetObjectValue(PreferenceUserDecimalPlacesExcel)))));
            }

            // get the preferences
            if (Preferences.Exists(RuntimeHelpers.GetObjectValue(PreferenceUserPartitionFactor)))
            {
                // The partition factor is parsed the same way as the decimal places, so a text
                // value such as "abc" becomes 0 instead of raising an error.
                iPartitionFactor = (int)Math.Round(Conversion.Val(RuntimeHelpers.GetObjectValue(Preferences.get_Item(RuntimeHelpers.GetObjectValue(PreferenceUserPartitionFactor)))));
            }

            // get the preferences
            if (Preferences.Exists(RuntimeHelpers.GetObjectValue(PreferenceUserIDDelimiter)))
            {
                // Conversions.ToString turns whatever the dictionary holds into text, so a numeric
                // preference such as 5 becomes the delimiter "5".
                sIDDelimiter = Conversions.ToString(Preferences.get_Item(RuntimeHelpers.GetObjectValue(PreferenceUserIDDelimiter)));
            }

            // partial credits are treated as incorrect unless the preference says otherwise
            if (Preferences.Exists(RuntimeHelpers.GetObjectValue(PreferenceUserPartiallyCorrectCategory)))
            {
                // This uses VB object inequality with binary text comparison. A value equal to 1,
                // such as the number 1 or the string "1" (which converts to 1), sets the flag to
                // false; any other value leaves partial credit counted as incorrect.
                bTreatPartialCreditAsIncorrect = Operators.ConditionalCompareObjectNotEqual(Preferences.get_Item(RuntimeHelpers.GetObjectValue(PreferenceUserPartiallyCorrectCategory)), 1, false);
            }

            // Set the Default Number Formats
            DecimalNumberFormat = "#,##0." + new string('0', iDecimalPlaces);
            // With two decimal places the formats are "#,##0.00" for decimals and "0.00%" for
            // percentages; three places give "#,##0.000" and "0.000%".
            PercentNumberFormat = "0." + new string('0', iDecimalPlaces) + "%";
            // The string is copied at this point, so a later change to DecimalNumberFormat does
            // not update GeneralNumberFormat.
            GeneralNumberFormat = DecimalNumberFormat;

            // set that the class has been initialized
            bInitialized = true;
        }

        #endregion

        #region COM interface properties

        /// <summary>
        /// Each OLE property is an int view of the Color property that follows it, for COM callers.
        /// The getter converts with ColorTranslator.ToOle and the setter with
        /// ColorTranslator.FromOle, so both names read and write the same stored colour.
        /// </summary>
        public int HeaderBackgroundOleColor
        {
            get { return ColorTranslator.ToOle(HeaderBackgroundColor); }
            set { HeaderBackgroundColor = ColorTranslator.FromOle(value); }
        }

        public Color HeaderBackgroundColor { get; set; }

        /// <summary>
        /// The same int-to-Color pairing, backed by AnswerListColor.
        /// </summary>
        public int AnswerListOleColor
        {
            get { return ColorTranslator.ToOle(AnswerListColor); }
            set { AnswerListColor = ColorTranslator.FromOle(value); }
        }

        public Color AnswerListColor { get; set; }

        /// <summary>
        /// The same pairing, backed by TitleBackgroundColor.
        /// </summary>
        public int TitleBackgroundOleColor
        {
            get { return ColorTranslator.ToOle(TitleBackgroundColor); }
            set { TitleBackgroundColor = ColorTranslator.FromOle(value); }
        }

        public Color TitleBackgroundColor { get; set; }

        /// <summary>
        /// The same pairing, backed by GreenColor; see the worked value in the constructor.
        /// </summary>
        public int GreenOleColor
        {
            get { return ColorTranslator.ToOle(GreenColor); }
            set { GreenColor = ColorTranslator.FromOle(value); }
        }
        public Color GreenColor { get; set; }

        /// <summary>
        /// The same pairing, backed by RedColor.
        /// </summary>
        public int RedOleColor
        {
            get { return ColorTranslator.ToOle(RedColor); }
            set { RedColor = ColorTranslator.FromOle(value); }
        }

        public Color RedColor { set; get; }

        /// <summary>
        /// BrownColorColor is the OLE int form of BrownColor, following the same pattern as the
        /// other pairs.
        /// </summary>
        public int BrownColorColor
        {
            get { return ColorTranslator.ToOle(BrownColor); }
            set { BrownColor = ColorTranslator.FromOle(value); }
        }


        public Color BrownColor { set; get; }

        /// <summary>
        /// The same pairing, backed by YellowColor.
        /// </summary>
        public int YellowOleColor
        {
            get { return ColorTranslator.ToOle(YellowColor); }
            set { YellowColor = ColorTranslator.FromOle(value); }
        }

        public Color YellowColor { get; set; }

        /// <summary>
        /// The three bar colours below use the same pairing, each backed by its own Color property.
        /// </summary>
        public int BarGreenOleColor
        {
            get { return ColorTranslator.ToOle(BarGreenColor); }
            set { BarGreenColor = ColorTranslator.FromOle(value); }
        }

        public Color BarGreenColor { set; get; }

        public int BarRedOleColor
        {
            get { return ColorTranslator.ToOle(BarRedColor); }
            set { BarRedColor = ColorTranslator.FromOle(value); }
        }

        public Color BarRedColor { get; set; }

        public int BarYellowOleColor
        {
            get { return ColorTranslator.ToOle(BarYellowColor); }
            set { BarYellowColor = ColorTranslator.FromOle(value); }
        }

        public Color BarYellowColor { get; set; }

        // Returns the Excel report name that is valid for the specified ReportType
        // Throws an exception if a critical error occurs
        public string ReportName(ReportType ReportType)
        {
            // functionReturnValue and sReturn carry the same result, and sReturn is assigned on
            // every path, including the error path.
            string functionReturnValue;

            string sReturn;

            // init the return value
            sReturn = "";

            // The initialization check sits inside this try, so an uninitialized call ends in the
            // catch block and returns an empty name.
            try
            {
                // make sure the class has been initialized
                if (bInitialized == false)
                {
                    // Thrown only to send the not-initialized case to the catch block below.
                    throw new Exception(My.Resources.Resources.ExceptionNotInitialized);
                }

                // Each named case passes its report's number resource and title resource to the
                // two-string ReportName overload. The two DetailedItemAnalysis cases share one
                // title resource but use different number resources.
                switch (ReportType)
                {
                    // None uses its title resource directly, without the two-string overload.
                    case ReportType.None:
                        {
                            sReturn = My.Resources.Resources.ReportTitleNone;
                            break;
                        }
                    case ReportType.StudentStats:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberStudentStats, My.Resources.Resources.ReportTitleStudentStats);
                            break;
                        }
                    case ReportType.ClassFrequency:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberClassFreqDistr, My.Resources.Resources.ReportTitleClassFreqDistr);
                            break;
                        }
                    case ReportType.TestStatistics:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberTestStats, My.Resources.Resources.ReportTitleTestStats);
                            break;
                        }
                    case ReportType.StudentResponse:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberStudentResponse, My.Resources.Resources.ReportTitleStudentResponse);
                            break;
                        }
                    case ReportType.CondensedTest:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberCondensedTest, My.Resources.Resources.ReportTitleCondensedTest);
                            break;
                        }
                    case ReportType.LearningObjectives:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberClassLearningObj, My.Resources.Resources.ReportTitleClassLearningObj);
                            break;
                        }
                    case ReportType.StudentAchievement:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberStudentAchievement, My.Resources.Resources.ReportTitleStudentAchievement);
                            break;
                        }
                    case ReportType.DetailedItemAnalysisGrade:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberDetailedItemAnalysisGrade, My.Resources.Resources.ReportTitleDetailedItemAnalysis);
                            break;
                        }
                    case ReportType.DetailedItemAnalysisSurvey:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberDetailedItemAnalysisSurvey, My.Resources.Resources.ReportTitleDetailedItemAnalysis);
                            break;
                        }
                    case ReportType.ItemAnalysisGraph:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberItemAnalysisGraph, My.Resources.Resources.ReportTitleItemAnalysisGraph);
                            break;
                        }
                    case ReportType.CondensedItemAnalysis:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberCondensedItemAnalysis, My.Resources.Resources.ReportTitleCondensedItemAnalysis);
                            break;
                        }
                    case ReportType.BasicItemAnalysis:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberBasicItemAnalysis, My.Resources.Resources.ReportTitleBasicItemAnalysis);
                            break;
                        }
                    case ReportType.ItemStatistics:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberItemStatistics, My.Resources.Resources.ReportTitleItemStatistics);
                            break;
                        }
                    case ReportType.TestItemStatistics:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberTestItemStats, My.Resources.Resources.ReportTitleTestItemStats);
                            break;
                        }
                    case ReportType.QuestionMean:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberQuestionMean, My.Resources.Resources.ReportTitleQuestionMean);
                            break;
                        }
                    case ReportType.AnalysisGroup:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberAnalysisGroup, My.Resources.Resources.ReportTitleAnalysisGroup);
                            break;
                        }
                    case ReportType.BasicItemAnalysisStatistics:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberBasicItemAnalysisStatistics, My.Resources.Resources.ReportTitleBasicItemAnalysisStatistics);
                            break;
                        }
                    case ReportType.CondensedItemAnalysisStatistics:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberCondensedItemAnalysisStatistics, My.Resources.Resources.ReportTitleCondensedItemAnalysisStatistics);
                            break;
                        }
                    case ReportType.BallotResults:
                        {
                            sReturn = ReportName(My.Resources.Resources.ReportNumberBallotResults, My.Resources.Resources.ReportTitleBallotResults);
                            break;
                        }
                    // Any value without its own case ends up here, such as a combination of
                    // several flags or Objetivo, and gets the shared multi-report title.
                    default:
                        {
                            sReturn = My.Resources.Resources.ReportTitleMulti;
                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                // display the error
                basError.HandleError(RuntimeHelpers.GetObjectValue(oError), basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000);

                // make sure no data is returned
                sReturn = "";
            }

            // set the function return
            functionReturnValue = sReturn;

            // return value
            return functionReturnValue;
        }

        // Returns a bitmask which is the combination of all report types applicable to this analysis
        // Throws an exception if a critical error occurs
        public int GetAvailableReports()
        {
            // On the error path iReturn becomes 0, an empty bitmask in which no report flag is
            // set.
            int functionReturnValue;

            int iReturn;

            // There are three outcomes: IsTest true with a survey version type gives
            // SurveyReports, IsTest true otherwise gives TestReports, and IsTest false gives
            // BallotReports. oRDD.Versions is read only in the test branch.
            try
            {
                // make sure the class has been initialized
                if (bInitialized == false)
                {
                    // Thrown only to send the not-initialized case to the catch block, which then
                    // returns 0.
                    throw new Exception(My.Resources.Resources.ExceptionNotInitialized);
                }

                // setup the bitmask value of available reports
                if (IsTest())
                {
                    // for a test
                    if (oRDD.Versions.VersionType == Definition.Interop.Key.RQSVersionType.rqsVersionTypeSurvey)
                    {
                        // for surveys, exclude Student Responses
                        iReturn = SurveyReports;
                    }
                    else
                    {
                        // for tests, all graded reports are available
                        iReturn = TestReports;
                    }
                }
                else
                {
                    // for a ballot, exclude tests specific reports
                    iReturn = BallotReports;
                }
            }
            catch (Exception ex)
            {
                // display the error
                basError.HandleError(RuntimeHelpers.GetObjectValue(oError), basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000);

                // make sure no data is returned
                iReturn = 0;
            }

            // set the function return
            functionReturnValue = iReturn;

            // return value
            return functionReturnValue;
        }

        // Exports the report to the provide file name in Microsoft Excel.  Excel is not actually required to be installed because the underlying object uses a native Excel mechanism
        // Throws an exception if a critical error occurs
        public bool Export(ReportType eReportTypes, string sFileName)
        {
            // bReturn is true only after the workbook has been saved and closed and the version ID
            // has been cleared.
            bool functionReturnValue;

            bool bReturn;

            // The not-initialized check throws inside this try, so that case comes back as false
            // after basError.HandleError has received it.
            try
            {
                // make sure the class has been initialized
                if (bInitialized == false)
                {
                    throw new Exception(My.Resources.Resources.ExceptionNotInitialized);
                }

                // setup the temporary Excel object
                using (var oExcelWriter = new ExcelEngine())
                {
                    // Define the version of the workbook to create.
                    var oExcelApp = oExcelWriter.Excel;
                    // DefaultVersion controls the workbook the engine creates, and the using block
                    // disposes the engine after SaveAs and Close; the file itself is written with
                    // ExcelSaveType.SaveAsXLS below.
                    oExcelApp.DefaultVersion = ExcelVersion.Excel2010;

                    // Create a new workbook with one worksheet.
                    var oWorkBook = oExcelApp.Workbooks.Create(1);

                    // assign all reports if necessary
                    if ((eReportTypes & ReportType.All) == ReportType.All)
                    {
                        // The test requires every bit of ReportType.All to be present, so a
                        // request holding only some of those bits keeps its own flags. When it
                        // passes, the request is replaced by TestReports when IsTest is true and
                        // by BallotReports otherwise. SurveyReports is not used here, so for a
                        // survey only the version-type check on the Student Response block can
                        // keep that sheet out.
                        if (IsTest())
                        {
                            eReportTypes = (ReportType)TestReports;
                        }
                        else
                        {
                            eReportTypes = (ReportType)BallotReports;
                        }
                    }

                    // Every block below follows one pattern: create a worksheet, which is added
                    // after the existing ones, pass it by ref to one exporter, and remove the last
                    // worksheet if the exporter returns false. Sheets appear in the order of these
                    // blocks, not in the order of the flag values.
                    IWorksheet oWorksheet;
                    // Student Stats
                    if (eReportTypes.HasFlag(ReportType.StudentStats))
                    {
                        // Example: with only the template at index 0, the new sheet gets index 1,
                        // so a failed ExportStudentStatistics removes index Count - 1 = 1 and
                        // leaves just the template.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportStudentStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Class Frequency
                    if (eReportTypes.HasFlag(ReportType.ClassFrequency))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportFrequencyDistribution(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Test Statistics
                    if (eReportTypes.HasFlag(ReportType.TestStatistics))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportTestStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Student Response
                    if (eReportTypes.HasFlag(ReportType.StudentResponse) && (oRDD.Versions.VersionType != Definition.Interop.Key.RQSVersionType.rqsVersionTypeSurvey))
                    {
                        // This block needs both the flag and a non-survey version type, so a
                        // survey gets no Student Response sheet even when the flag is set,
                        // including after the All expansion.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportStudentResponse(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Condensed Test
                    if (eReportTypes.HasFlag(ReportType.CondensedTest))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportCondensedTest(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Learning Objectives
                    if (eReportTypes.HasFlag(ReportType.LearningObjectives))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportLearningObjective(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Student Achievement
                    if (eReportTypes.HasFlag(ReportType.StudentAchievement))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportStudentAchievement(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Detailed Item Analysis
                    if (eReportTypes.HasFlag(ReportType.DetailedItemAnalysisSurvey) || eReportTypes.HasFlag(ReportType.DetailedItemAnalysisGrade))
                    {
                        // Either detailed item analysis flag, or both together, produce one sheet,
                        // and the flag that matched is not passed to ExportDetailedItemAnalysis.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportDetailedItemAnalysis(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Item Analysis Graph
                    if (eReportTypes.HasFlag(ReportType.ItemAnalysisGraph))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportItemAnalysisGraph(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Condensed Item Analysis
                    if (eReportTypes.HasFlag(ReportType.CondensedItemAnalysis))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportCondensedItemAnalysis(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Basic Item Analysis
                    if (eReportTypes.HasFlag(ReportType.BasicItemAnalysis))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportBasicItemAnalysis(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Condensed Item Analysis Statistics
                    if (eReportTypes.HasFlag(ReportType.CondensedItemAnalysisStatistics))
                    {
                        // Condensed statistics are added before basic statistics, so their sheet
                        // comes earlier in the workbook whatever the flag values are.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportCondensedItemAnalysisStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Basic Item Analysis Statisitcs
                    if (eReportTypes.HasFlag(ReportType.BasicItemAnalysisStatistics))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportBasicItemAnalysisWithStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Ballot Results
                    if (eReportTypes.HasFlag(ReportType.BallotResults))
                    {
                        // Ballot Results follows the same create, export and remove-on-failure
                        // pattern as the test reports.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportBallotResults(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Item Statistics
                    if (eReportTypes.HasFlag(ReportType.ItemStatistics))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportItemStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Test Item Statistics
                    if (eReportTypes.HasFlag(ReportType.TestItemStatistics))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportTestItemStatistics(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Question Mean
                    if (eReportTypes.HasFlag(ReportType.QuestionMean))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportQuestionMean(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Analysis Group
                    if (eReportTypes.HasFlag(ReportType.AnalysisGroup))
                    {
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportAnalysisGroup(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Objetivo
                    if (eReportTypes.HasFlag(ReportType.Objetivo))
                    {
                        // Objetivo is exported like the other reports here, although ReportName
                        // has no case of its own for it.
                        oWorksheet = oWorkBook.Worksheets.Create();
                        if (!ExportObjetivo(ref oWorksheet))
                        {
                            oWorkBook.Worksheets.Remove(oWorkBook.Worksheets.Count - 1);
                        }
                    }

                    // Delete the remaining template worksheet
                    oWorkBook.Worksheets.Remove(0);

                    // The template sheet from Create(1) is removed only after all report sheets
                    // have been added, so the workbook still holds that sheet while the exporters
                    // run; SaveAs then writes whichever report sheets remain.
                    oWorkBook.SaveAs(sFileName, ExcelSaveType.SaveAsXLS);
                    // The version ID is cleared only after a successful save; if any step throws,
                    // the catch block runs instead and VersionID keeps its value.
                    oWorkBook.Close();
                }

                // Clear the version id reference so it does not appear in subsequently exported files
                oRDD.Questions.VersionID = string.Empty;

                // report success
                bReturn = true;
            }
            catch (Exception ex)
            {
                // display the error
                basError.HandleError(RuntimeHelpers.GetObjectValue(oError), basError.GetLineNumber(ex.ToString()), ex.ToString(), Assembly.GetExecutingAssembly().GetName().Name + "." + MethodBase.GetCurrentMethod().Name, 9000);

                // report failure
                bReturn = false;
            }

            // set the function return
            functionReturnValue = bReturn;

            // return the success indicator
            return functionReturnValue;
        }

        #endregion
    }
}
