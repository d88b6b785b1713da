-- The scored data set the analysis reports (Excel102, Excel11) read: the tables and the saved
-- query QuestionsQuery the main program fills after scoring, as plain SQL (SQLite). A run adds
-- one column per question to TextData1 (the raw responses) and the rows of its data set.
CREATE TABLE Subtests ([Subtest] INTEGER PRIMARY KEY, [Subtest Name] TEXT, [Subtest Benchmark] REAL);

CREATE TABLE TestStats ([Data Set] TEXT, [Subtest] INTEGER, [Grade] TEXT, [Number Tests] INTEGER,
  [Number Graded Items] INTEGER, [Number Graded Items Extra Credit] INTEGER, [Number Graded Items Objective] INTEGER, [Number Graded Items Subjective] INTEGER,
  [Total Possible Points] REAL, [Total Extra Credit Points] REAL, [Total Objective Points] REAL, [Total Subjective Points] REAL,
  [Possible Extra Credit Points] REAL, [Possible Objective Points] REAL, [Possible Subjective Points] REAL,
  [HighScore] REAL, [HighScore Extra Credit] REAL, [HighScore Objective] REAL, [HighScore Subjective] REAL,
  [LowScore] REAL, [LowScore Extra Credit] REAL, [LowScore Objective] REAL, [LowScore Subjective] REAL,
  [Mean] REAL, [Mean Extra Credit] REAL, [Mean Objective] REAL, [Mean Subjective] REAL,
  [Standard Deviation] REAL, [Standard Deviation Extra Credit] REAL, [Standard DeviationObjective] REAL, [Standard DeviationSubjective] REAL,
  [Median] REAL, [Range] REAL, [Variance] REAL, [Test 25 Percentile] REAL, [Test 75 Percentile] REAL, [Test Inter-Quartile Range] REAL,
  [Test 1 Confidence Interval] REAL, [Test 5 Confidence Interval] REAL, [Test 95 Confidence Interval] REAL, [Test 99 Confidence Interval] REAL,
  [KR20] REAL, [KR21] REAL, [Cronbach Alpha] REAL, [Standard Error of Measurement] REAL,
  [Range Extra Credit] REAL, [Range Objective] REAL, [Range Subjective] REAL, [Variance Extra Credit] REAL, [Variance Objective] REAL,
  [Variance Subjective] REAL, [Median Extra Credit] REAL, [Median Objective] REAL, [Median Subjective] REAL);

CREATE TABLE RespondentStats ([Data Set] TEXT, [Subtest] INTEGER, [RecordID] INTEGER, [Respondent ID] TEXT, [Grade] TEXT,
  [Total Score] REAL, [Total Possible Points] REAL, [Percent Score] REAL, [Extra Credit Score] REAL, [Possible Extra Credit Points] REAL,
  [Objective Score] REAL, [Possible Objective Points] REAL, [Subjective Score] REAL, [Possible Subjective Points] REAL);

CREATE TABLE QuestionStats ([Data Set] TEXT, [Question ID] INTEGER, [Question Name] TEXT, [Question Text] TEXT, [Question Order] INTEGER,
  [Number Valid] INTEGER, [Number NA] INTEGER, [Blank Total] INTEGER, [Multiple Total] INTEGER, [Missing Total] INTEGER,
  [Question Mean] REAL, [Question Low] REAL, [Question High] REAL, [Question Median] REAL, [Question Variance] REAL,
  [Question Standard Deviation] REAL, [Question Standard Error] REAL, [Question Skewness] REAL, [Question Kurtosis] REAL,
  [Question T Value] REAL, [Question Mean Absolute Deviation] REAL, [Question 25 Percentile] REAL, [Question 75 Percentile] REAL,
  [Question Inter Quartile Range] REAL, [Question Point Biserial] REAL, [Question Percent Correct Upper27] REAL, [Question Percent Correct Lower27] REAL);

CREATE TABLE QuestionSubtests ([Question ID] INTEGER, [Subtest] INTEGER);

CREATE TABLE AnswerItemStats ([Data Set] TEXT, [Question ID] INTEGER, [Answer ID] INTEGER, [Answer Value] TEXT, [Answer Code] REAL,
  [Answer Total] INTEGER, [Answer Percent] REAL, [Answer Point Biserial] REAL);

-- The raw responses, one row a respondent; the reports read TextData1, TextData2 … up to the first empty one.
CREATE TABLE TextData1 ([Data Set] TEXT, [RecordID] INTEGER);
CREATE TABLE TextData2 ([Data Set] TEXT, [RecordID] INTEGER);

CREATE VIEW QuestionsQuery AS
  SELECT QuestionStats.*, QuestionSubtests.[Subtest] FROM QuestionStats
  INNER JOIN QuestionSubtests ON QuestionStats.[Question ID] = QuestionSubtests.[Question ID];
