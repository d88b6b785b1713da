-- A small scored data set ("Primary"): 4 respondents, 3 questions with choices A-D (values 1-4,
-- key B, C, A), one subtest. Loaded over 040_ZalbevioRemarkAnalysis/src/ScoredDataSet.sql.
ALTER TABLE TextData1 ADD COLUMN [Q1] TEXT;
ALTER TABLE TextData1 ADD COLUMN [Q2] TEXT;
ALTER TABLE TextData1 ADD COLUMN [Q3] TEXT;
INSERT INTO TextData1 VALUES ('Primary', 1, 'B', 'C', 'A'), ('Primary', 2, 'B', 'D', 'A'), ('Primary', 3, 'A', 'C', 'A'), ('Primary', 4, 'C', 'C', 'B');

INSERT INTO Subtests VALUES (1, 'Overall', 70);
INSERT INTO QuestionSubtests VALUES (1, 1), (2, 1), (3, 1);

INSERT INTO RespondentStats ([Data Set], [Subtest], [RecordID], [Respondent ID], [Grade], [Total Score], [Total Possible Points], [Percent Score], [Objective Score], [Possible Objective Points]) VALUES
  ('Primary', 1, 1, 'R1', 'A', 3, 3, 100, 3, 3), ('Primary', 1, 2, 'R2', 'B', 2, 3, 66.67, 2, 3),
  ('Primary', 1, 3, 'R3', 'B', 2, 3, 66.67, 2, 3), ('Primary', 1, 4, 'R4', 'C', 1, 3, 33.33, 1, 3);

INSERT INTO TestStats VALUES ('Primary', 1, 'B', 4, 3, 0, 3, 0, 3, 0, 3, 0, 0, 3, 0, 3, 0, 3, 0, 1, 0, 1, 0,
  2, 0, 2, 0, 0.8165, 0, 0.8165, 0, 2, 2, 0.6667, 1.75, 2.25, 0.5, 0.95, 0.8, 2.8, 3.05, 0.6, 0.5, 0.55, 0.52,
  0, 2, 0, 0, 0.6667, 0, 0, 2, 0);

INSERT INTO QuestionStats VALUES
  ('Primary', 1, 'Q1', 'Which is the largest planet?', 1, 4, 0, 0, 0, 0, 2, 1, 3, 2, 0.6667, 0.8165, 0.4082, 0, -1.5, 4.9, 0.5, 1.75, 2.25, 0.5, 0.71, 100, 50),
  ('Primary', 2, 'Q2', 'Which gas do plants take in?', 2, 4, 0, 0, 0, 0, 3.25, 3, 4, 3, 0.25, 0.5, 0.25, 2, 4, 13, 0.375, 3, 3.25, 0.25, 0.33, 100, 50),
  ('Primary', 3, 'Q3', 'What is 2 + 2?', 3, 4, 0, 0, 0, 0, 1.25, 1, 2, 1, 0.25, 0.5, 0.25, 2, 4, 5, 0.375, 1, 1.25, 0.25, 0.52, 100, 50);

INSERT INTO AnswerItemStats VALUES
  ('Primary', 1, 1, 'A', 1, 1, 25, -0.3), ('Primary', 1, 2, 'B', 2, 2, 50, 0.71), ('Primary', 1, 3, 'C', 3, 1, 25, -0.5), ('Primary', 1, 4, 'D', 4, 0, 0, 0),
  ('Primary', 2, 1, 'A', 1, 0, 0, 0), ('Primary', 2, 2, 'B', 2, 0, 0, 0), ('Primary', 2, 3, 'C', 3, 3, 75, 0.33), ('Primary', 2, 4, 'D', 4, 1, 25, -0.33),
  ('Primary', 3, 1, 'A', 1, 3, 75, 0.52), ('Primary', 3, 2, 'B', 2, 1, 25, -0.52), ('Primary', 3, 3, 'C', 3, 0, 0, 0), ('Primary', 3, 4, 'D', 4, 0, 0, 0);
