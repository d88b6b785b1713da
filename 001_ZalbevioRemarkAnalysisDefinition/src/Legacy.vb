''' <summary>
''' Converts a key read through the legacy COM reader into the current key model. Every imported
''' element is stored under a freshly generated GUID string, so importing the same file twice yields
''' different IDs.
''' </summary>
Friend Module Legacy

    ''' <summary>
    '''
    '''   Loads a legacy key (the series 95 version RQS Importer) and its constituent elements from the specified file path.
    '''    
    ''' </summary>
    '''
    ''' <param name="keyFile">
    '''
    '''   Path to the legacy key file.
    '''
    ''' </param>
    '''
    ''' <param name="key">
    '''
    '''   The key loaded with the elements of the key from the specified file.
    '''
    ''' </param>
    '''
    ''' <exception cref="FileNotFoundException">
    '''
    '''   Raised if the specified file is not available.
    '''
    ''' </exception>
    Friend Sub LoadLegacyKey(keyFile As String, key As Zalbevio.Remark.Analysis.Key)

        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        If (String.IsNullOrWhiteSpace(keyFile)) Then Throw New ArgumentNullException("keyFile")
        If Not IO.File.Exists(keyFile) Then Throw New IO.FileNotFoundException()

        Dim keyGradeGuid As String = String.Empty
        Dim keyScoreGuid As String = String.Empty
        Dim subtestGradeGuid As String = String.Empty
        Dim subtestScoreGuid As String = String.Empty

        ' The key is emptied before the file is read, so a failed read below leaves it empty
        ' rather than holding its old contents.
        key.Clear()

        ' Late-bound COM creation by ProgID. The reader component must be registered on the
        ' machine, and all later member calls on remarkKey are resolved at run time.
        Dim remarkKey = CreateObject("RQSRdd91.clsRQSRDD", "")
        If Not remarkKey.Read(keyFile) Then Throw New Exception(My.Resources.ExceptionFailedToLoadLegacyAnswerKey)

        For Each header As String In remarkKey.Header.Keys
            If Not String.IsNullOrWhiteSpace(header) Then
                ' Apparently old write code updated the tag value and didn't check for existing tag.
                ' Thus a key could be written with a duplicate See() tag but a single See property.
                ' Use the indexer to re-assign instead of throwing an exception.
                If key.Headers.Exists(header) Then
                    key.Headers(header) = CStr(remarkKey.Header(header))
                Else
                    key.Headers.Add(header, CStr(remarkKey.Header(header)))
                End If
            End If
        Next header

        key.Description = remarkKey.Description
        key.Name = remarkKey.FileName
        key.Notes = CStr(remarkKey.Notes)
        key.NumPages = CInt(remarkKey.NumPages)
        key.ReportType = CType(CInt(remarkKey.ReportType), Key.RQSReportType)
        key.Template = remarkKey.TemplateName

        'Keyscore grading
        If remarkKey.GradeScale IsNot Nothing AndAlso remarkKey.GradeScale.Validate() Then
            Dim scale = New Zalbevio.Remark.Analysis.GradeScale()
            With remarkKey.GradeScale
                scale.AddDelimitedStrings(.AsString, .AsString(True), vbTab)
                scale.Name = .ScaleName
            End With
            ' These IDs stay empty when no valid key-level scale exists. Subtests that define no
            ' scale of their own then get an empty scale reference.
            keyGradeGuid = Guid.NewGuid().ToString()
            key.GradeScales.Add(keyGradeGuid, scale)
        End If

        'SubtestScore grading
        If remarkKey.SubtestGradeScale IsNot Nothing AndAlso remarkKey.SubtestGradeScale.Validate() Then
            Dim scale = New Zalbevio.Remark.Analysis.GradeScale()
            With remarkKey.SubtestGradeScale
                scale.AddDelimitedStrings(.AsString, .AsString(True), vbTab)
                scale.Name = .ScaleName
            End With
            subtestGradeGuid = Guid.NewGuid().ToString()
            key.GradeScales.Add(subtestGradeGuid, scale)
        End If

        'Keyscore scaling
        If remarkKey.ScaledScore IsNot Nothing AndAlso remarkKey.ScaledScore.IsValid(remarkKey, False) Then
            Dim sscore = New Zalbevio.Remark.Analysis.ScaledScore()
            sscore.FromString(remarkKey.ScaledScore.ToString(), vbTab)
            keyScoreGuid = Guid.NewGuid().ToString()
            key.ScaledScores.Add(keyScoreGuid, sscore)
        End If

        'SubtestScore scaling
        If remarkKey.SubtestScaledScore IsNot Nothing AndAlso remarkKey.SubtestScaledScore.IsValid(remarkKey, True) Then
            Dim sscore = New Zalbevio.Remark.Analysis.ScaledScore()
            sscore.FromString(remarkKey.SubtestScaledScore.ToString(), vbTab)
            subtestScoreGuid = Guid.NewGuid().ToString()
            key.ScaledScores.Add(subtestScoreGuid, sscore)
        End If

        ' Groups are added in subtest order, and question groups are later matched by zero-based
        ' position (g - 1). Reordering this loop would attach weights to the wrong group.
        Dim groupCount As Integer = CInt(remarkKey.Subtests.Count)
        For i As Integer = 1 To groupCount
            Dim group = New Zalbevio.Remark.Analysis.Group()
            With remarkKey.Subtests(i)

                ' The first subtest takes the key-level scale and every other subtest takes the
                ' shared subtest scale. A valid scale on the subtest itself replaces either of
                ' these.
                Dim gradeScaleID As String = If(i = 1, keyGradeGuid, subtestGradeGuid)
                If .GradeScale IsNot Nothing AndAlso .GradeScale.Validate() Then
                    Dim scale = New Zalbevio.Remark.Analysis.GradeScale()
                    With .GradeScale
                        scale.AddDelimitedStrings(.AsString, .AsString(True), vbTab)
                        scale.Name = .ScaleName
                    End With
                    gradeScaleID = Guid.NewGuid().ToString()
                    key.GradeScales.Add(gradeScaleID, scale)
                End If

                Dim scaledScoreID As String = If(i = 1, keyScoreGuid, subtestScoreGuid)
                If .ScaledScore IsNot Nothing AndAlso .ScaledScore.IsValid(remarkKey, True) Then
                    Dim sscore = New Zalbevio.Remark.Analysis.ScaledScore()
                    sscore.FromString(.ScaledScore.ToString(), vbTab)
                    scaledScoreID = Guid.NewGuid().ToString()
                    key.ScaledScores.Add(scaledScoreID, sscore)
                End If

                group.Benchmark = .Benchmark
                group.Description = .Description
                group.GradeScaleID = gradeScaleID
                group.Name = .SubtestName
                group.ScaledScoreID = scaledScoreID

            End With

            key.Groups.Add(Guid.NewGuid().ToString(), group)

        Next

        ' Identifier keys get one pass per version answer, and every other type gets a single
        ' pass. Answer keys also stop after the first pass (see the exit below). An Identifier key
        ' with no answers creates no versions.
        For i As Integer = 1 To If(remarkKey.Versions.VType = Key.RQSVersionType.Identifier, remarkKey.Versions.Answers.Count, 1)

            Dim version = New Zalbevio.Remark.Analysis.Version()
            Dim versionID As String = Guid.NewGuid().ToString()

            ' Note - The _key.Versions.Answers (Identifier) property may be a text string. 
            ' However, according to archived documentation for series 95, the Answers property
            ' is supposed to be the number of answer options, not the identifier.
            ' Checking the old code shows this is not how the series 95 code behaves, but for
            ' legacy reasons, and caution, I retain this code as is.
            Dim versionType = remarkKey.Versions.VType
            If versionType = Key.RQSVersionType.Identifier OrElse versionType = Key.RQSVersionType.Answer Then
                version.Identifier = remarkKey.Versions.Answers(i)
            End If

            For q As Integer = 1 To remarkKey.Questions.Count

                With remarkKey.Questions(q)

                    ' On later passes, questions that are neither graded nor subjective are not
                    ' duplicated. The version refers to the item created on the first pass, whose
                    ' key was stored in Topic.
                    If i > 1 AndAlso Not .IncludeGrade AndAlso Not .SubjectiveField Then
                        ' Only add the topic once
                        If Not version.Exists(.Topic) Then
                            version.Add(.Topic)
                        End If
                        Continue For
                    End If

                    Dim question As New Zalbevio.Remark.Analysis.Question()

                    question.Benchmark = .Benchmark
                    question.BlankText = .BlankText
                    question.BlankValue = .BlankValue
                    question.CorrectAnd = .CorrectAnd
                    question.DataType = CType(CInt(.DataType), Key.RQSDataType)
                    question.Difficulty = .Difficulty
                    question.ExtraCredit = .ExtraCredit
                    question.IDField = .IDField
                    question.IncludeGrade = .IncludeGrade
                    question.IncludeTally = .IncludeTally
                    question.Keywords = .Keywords
                    question.Miscellaneous = .Miscellaneous
                    question.MissingText = .MissingText
                    question.MissingValue = .MissingValue
                    question.MultiplesPermitted = .MultiplesPermitted
                    question.MultipleText = .MultipleText
                    question.MultipleValue = .MultipleValue
                    question.Name = .QuestionName
                    question.NAValue = .NAValue
                    question.Notes = .Notes
                    question.PartialCredit = .PartialCredit

                    question.Points.Correct = .CorrectPoints
                    question.Points.Incorrect = .IncorrectPoints
                    question.Points.NoResponse = .NoResponsePoints
                    question.Points.RangeMax = .SubjectivePoints
                    question.Points.RangeMin = .MinValue

                    question.Reference = .Reference
                    question.SubjectiveField = .SubjectiveField
                    question.Text = .QuestionText
                    question.Topic = .Topic

                    ' Import answer values
                    For av As Integer = 1 To .AnswerValues.Count
                        Dim choice As New Zalbevio.Remark.Analysis.Answer()
                        choice.Value = CStr(.AnswerValues(av))
                        If (.AnswerCodes.Exists(av)) Then
                            choice.Code = CStr(.AnswerCodes(av))
                        End If
                        question.Answers.Add(System.Guid.NewGuid().ToString(), choice)
                    Next

                    For g As Integer = 1 To .Subtests.Count
                        ' Only add groups that we imported on the first pass
                        If .Subtests(g).Include AndAlso key.Groups.Exists(g - 1) Then
                            Dim questionGroup As New Zalbevio.Remark.Analysis.QuestionGroup()
                            questionGroup.Weight = .Subtests(g).Weight
                            question.Groups.Add(key.Groups.KeyFromIndex(g - 1), questionGroup)
                        End If
                    Next

                    ' Select Case True picks the first case that holds, so the order matters. AND
                    ' partial credit is tested before plain partial credit, which is tested before
                    ' explicit points.
                    Select Case True

                        ' Correct answers and points are indexed by the version pass i, so each
                        ' version can carry its own answers.
                        Case .CorrectAnswers.Exists(i) AndAlso .CorrectAnd AndAlso .PartialCredit

                            'All elements of the const must be matched, and weight is assigned evently.
                            'Weighting is not used.
                            Dim correctstr As String = CStr(.CorrectAnswers(i))
                            ' Strips one pair of enclosing parentheses, so "(A,B)" becomes "A,B".
                            If Left(correctstr, 1) = "(" AndAlso Right(correctstr, 1) = ")" Then
                                correctstr = Mid(correctstr, 2, Len(correctstr) - 2)
                            End If
                            Dim correctarr As String() = Split(correctstr, ",")
                            ' Correct points are split evenly. For example, 3 points over "A,B,C"
                            ' gives 1 point per answer.
                            AssignCombinationsOfCorrectAnswers(question, correctarr,
                                                               question.Points.Correct / (correctarr.GetUpperBound(0) - correctarr.GetLowerBound(0) + 1))

                        Case .CorrectAnswers.Exists(i) AndAlso .PartialCredit
                            'Any of the elements in the const match. Weighting is baked into the points
                            'for each correct option, and is not used to adjust the number of group points.
                            'In the case of multiple correct answers, the individual weights within the group
                            'are divided by the number of options.
                            Dim correctstr As String = CStr(.CorrectAnswers(i))
                            If Left(correctstr, 1) = "(" AndAlso Right(correctstr, 1) = ")" Then
                                correctstr = Mid(correctstr, 2, Len(correctstr) - 2)
                            End If
                            Dim correctarr As String() = Split(correctstr, ",")
                            Dim correctpointsarr As String() = Split(CStr(.CorrectAnswerPoints(i)), ",")

                            For c As Integer = correctarr.GetLowerBound(0) To correctarr.GetUpperBound(0)
                                ' When fewer point entries than answers exist, the extra answers
                                ' are dropped.
                                If (c > correctpointsarr.GetUpperBound(0)) Then Exit For
                                question.AssignCorrectAnswers(correctarr(c), correctpointsarr(c), c = correctarr.GetLowerBound(0))
                            Next

                        Case .CorrectAnswers.Exists(i) AndAlso .CorrectAnswerPoints.Exists(i)

                            'Any of the elements in the const match, and weight is assigned evently.
                            'Weighting is not used.
                            question.AssignCorrectAnswers(
                                CStr(.CorrectAnswers(i)),
                                CStr(.CorrectAnswerPoints(i)), True)

                        Case .CorrectAnswers.Exists(i)
                            'Legacy behavior is that the correct answer values and points
                            'are selectively marked as correct. Any of the elements in the
                            'const match, and weight is assigned evently.
                            're gardless of the missing points of the answers.
                            'Weighting is not used.
                            question.AssignCorrectAnswers(CStr(.CorrectAnswers(i)), Nothing, True)

                    End Select

                    Dim questionGuid As String = System.Guid.NewGuid().ToString()
                    key.Items.Add(questionGuid, question)
                    version.Add(questionGuid)

                    ' The reader's Topic is overwritten with the new item key so that later passes
                    ' can refer back to this item.
                    .Topic = questionGuid

                End With
            Next q

            key.Versions.Add(versionID, version)

            ' Answers for questions only apply to the first version and may change for
            ' all subsequent versions
            If remarkKey.Versions.VType = Key.RQSVersionType.Answer Then
                Exit For
            End If

        Next i

        Select Case remarkKey.Versions.VType

            Case Key.RQSVersionType.Identifier
                ' Identifiers applied to first version
                If key.Items.Exists(remarkKey.Versions.Question - 1) Then
                    key.Versions.IdentifierQuestionID = key.Items.KeyFromIndex(CInt(remarkKey.Versions.Question - 1))
                    Exit Sub
                End If

            Case Key.RQSVersionType.Answer
                ' Versions are answers that rotate around all questions starting at a first
                ' question with rotation to occur every question from the second to last
                If key.Items.Exists(remarkKey.Versions.Question - 1) Then
                    key.Versions.IdentifierQuestionID = key.Items.KeyFromIndex(CInt(remarkKey.Versions.Question - 1))
                End If

                ' Ignore the answers for the first version
                For v As Integer = 2 To remarkKey.Versions.Answers.Count

                    Dim version0 As New Zalbevio.Remark.Analysis.Version()
                    Dim version_guid As String = Guid.NewGuid().ToString()

                    version0.Identifier = remarkKey.Versions.Answers(v)

                    For s As Integer = 1 To remarkKey.Versions.Sequences(v).Count
                        ' Sequence entries are 1-based question numbers converted to a zero-based
                        ' index.
                        Dim questionIndex As Integer = CInt(remarkKey.Versions.Sequences(v).Item(s) - 1)
                        version0.Add(key.Questions.KeyFromIndex(questionIndex))
                    Next

                    key.Versions.Add(version_guid, version0)

                Next

        End Select

    End Sub

    ''' <summary>
    ''' Gives every non-empty combination of the correct answers the sum of its members' points. For
    ''' example, A and B at 1 point each give "A"=1, "B"=1 and "A,B"=2.
    ''' </summary>
    Private Sub AssignCombinationsOfCorrectAnswers(question As Zalbevio.Remark.Analysis.Question, correctAnswersArr As String(), correctPoints As Double)
        Dim correctAnswersDict = New Dictionary(Of String, Double)
        'Loop through each answer, and potential multiples
        For i As Integer = correctAnswersArr.GetLowerBound(0) To correctAnswersArr.GetUpperBound(0)
            ' Each duplicate answer is stored once here, but the combinations are still built from
            ' the full array, duplicates included.
            If Not (correctAnswersDict.ContainsKey(correctAnswersArr(i))) Then
                correctAnswersDict.Add(correctAnswersArr(i), correctPoints)
            End If
        Next

        ' Yields 2^n - 1 combinations for n answers, so the count doubles with each answer. For
        ' example, 10 answers give 1023 combinations.
        Dim allCombinations() As Object = CType(GenerateCombinations(correctAnswersArr), Object())
        For i As Integer = allCombinations.GetLowerBound(0) To allCombinations.GetUpperBound(0)

            Dim sCombinationsString As String = ""
            Dim dCorrectPointsAccumulated As Double = 0
            For j As Integer = allCombinations(i).GetLowerBound(0) To allCombinations(i).GetUpperBound(0)
                sCombinationsString &= allCombinations(i)(j) & ","
                dCorrectPointsAccumulated += correctAnswersDict(allCombinations(i)(j))
            Next j
            sCombinationsString = sCombinationsString.TrimEnd(","c)
            question.AssignCorrectAnswers(sCombinationsString, CStr(dCorrectPointsAccumulated), False)

        Next i

        'Now, resort the answer items. Merge sorts should 'pick up' the sorted list.
        Dim correctAnswersValuesArr() As String = question.CorrectAnswers.ValuesAsArray()
        Array.Sort(correctAnswersValuesArr)
        Using tempCorrectAnswerCollection As New Analysis.CorrectAnswers
            Dim keyvalue As String
            For i As Integer = LBound(correctAnswersValuesArr) To UBound(correctAnswersValuesArr)
                keyvalue = question.CorrectAnswers.FindByValue(correctAnswersValuesArr(i), True)
                ' A value that cannot be found back stops the copy. The count check below then
                ' leaves the original order untouched.
                If question.CorrectAnswers.Exists(keyvalue) Then
                    ' Copies are stored because the originals are cleared below before the sorted
                    ' set is written back.
                    tempCorrectAnswerCollection.Add(keyvalue, question.CorrectAnswers(keyvalue).Copy())
                Else
                    Exit For
                End If
            Next
            If question.CorrectAnswers.Count = tempCorrectAnswerCollection.Count Then
                question.CorrectAnswers.Clear()
                For Each pair In tempCorrectAnswerCollection
                    question.CorrectAnswers.Add(pair.Key, pair.Value)
                Next
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns an array of string arrays, one per combination. With 0 or 1 answers, the input array
    ''' itself is the only entry.
    ''' </summary>
    Private Function GenerateCombinations(ByRef allFieldsArr As String()) As Object
        Dim allCombinations() As Object
        Dim len As Integer = allFieldsArr.GetUpperBound(0) - allFieldsArr.GetLowerBound(0) + 1
        If len <= 1 Then
            allCombinations = New Object() {allFieldsArr}
        Else
            ' Upper bound 2^len - 2 gives 2^len - 1 slots, one per non-empty subset. With len = 31
            ' or more, the CInt conversions overflow.
            ReDim allCombinations(CInt(2 ^ len - 2))
            Dim power() As Integer
            ReDim power(len - 1)
            For j As Integer = 0 To len - 1
                power(j) = CInt(2 ^ j)
            Next

            For Combo As Integer = 0 To CInt(2 ^ len - 2)
                Dim combinationArr() As String
                ReDim combinationArr(len - 1)
                Dim count As Integer = -1

                For pos As Integer = 0 To len - 1
                    ' Combo + 1 serves as a bit mask running from 1 to 2^len - 1. Bit pos selects
                    ' element pos, so for A,B the masks 1, 2 and 3 give A, B and A,B.
                    If ((Combo + 1 And power(pos)) <> 0) Then
                        count += 1
                        combinationArr(count) = allFieldsArr(pos)
                    End If
                Next

                ' Trims the array to the selected elements. The mask is never zero, so count is at
                ' least 0.
                ReDim Preserve combinationArr(count)
                allCombinations(Combo) = combinationArr
            Next
        End If

        Return allCombinations
    End Function

End Module
