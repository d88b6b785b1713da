' Reads template sections from a text stream and turns question sections into Question objects
' attached to the most recent field; it also converts settings dictionaries to and from delimited
' strings. ProcessSection collects key=value lines until a blank line or the next section header.
' ProcessQuestionSection maps those keys onto a new Question and adds its correct answer. It then
' calls CheckQuestionRequired, which uses ForceNumItems to make the answer count match the OMR
' field layout, before storing the question. Call order matters: a page and a field must already
' exist, and the first question of a field takes over ID and version settings left as field
' attributes.
Partial Friend Module Utilities
  ''' <summary>
  ''' Number of leading key characters that ConstructSchemaFillValueArrays compares with
  ''' SchemaFillKeyIsArrayToken.
  ''' </summary>
  Friend Const SchemaFillKeyPrependLength As Integer = 11

  Private Function ProcessQuestionSection(oStream As System.IO.StreamReader, oTemplate As Template) As Boolean
    Try
      If ((oStream Is Nothing) OrElse (oTemplate Is Nothing)) Then
        Throw New ArgumentNullException()
      End If

      'Process template settings
      Dim oSection As New Dictionary(Of String, String)
      If (ProcessSection(oStream, oSection)) Then
        ' The question always belongs to the last field of the last page, so at least one page
        ' holding at least one field must already have been read, or the index of -1 throws.
        Dim oQuestion As New Question(oTemplate.Pages(oTemplate.Pages.Count - 1).Fields(oTemplate.Pages(oTemplate.Pages.Count - 1).Fields.Count - 1).Questions)
        Dim sResponse As String = String.Empty
        Dim sValue As String = String.Empty

        'Process each setting within the section
        For Each kvp As KeyValuePair(Of String, String) In oSection
          ' Keys arrive already trimmed and upper-cased from ProcessSection, and unknown keys fall
          ' through untouched. Val reads a leading number and gives 0 for non-numeric text, so a
          ' flag such as "yes" becomes False.
          Select Case kvp.Key.Trim.ToUpper
            Case SettingQuestionBlanksFlag
              oQuestion.BlanksFlag = Val(kvp.Value)
            Case SettingQuestionBlanksReturn
              oQuestion.BlanksReturn = kvp.Value
            Case SettingQuestionCorrectResponse
              ' Response and value are only held here and applied after the loop, so they pair up
              ' correctly whatever order the two keys appear in.
              If (kvp.Value.Length > 0) Then sResponse = kvp.Value
            Case SettingQuestionCorrectValue
              If (kvp.Value.Length > 0) Then sValue = kvp.Value
            Case SettingQuestionCorrectWeight
              oQuestion.Points.CorrectResponse = Val(kvp.Value)
            Case SettingQuestionDiscriminate
              oQuestion.Discriminate = (Val(kvp.Value) <> 0)
            Case SettingQuestionDuplicateReturn
              oQuestion.DuplicateReturn = kvp.Value
            Case SettingQuestionErrorReturn
              oQuestion.ErrorReturn = kvp.Value
            Case SettingQuestionExtraCredit
              oQuestion.IsExtraCredit = (Val(kvp.Value) <> 0)
            Case SettingQuestionGrade
              oQuestion.IsGradedObjective = (Val(kvp.Value) <> 0)
            Case SettingQuestionIDAdd
              oQuestion.IDAdd = (Val(kvp.Value) <> 0)
            Case SettingQuestionIDType
              oQuestion.IDType = CType(Val(kvp.Value), Template.rooIDType)
            Case SettingQuestionIDValue
              oQuestion.IDValue = kvp.Value.TrimStart
            Case SettingQuestionIncorrectWeight
              oQuestion.Points.IncorrectResponse = Val(kvp.Value)
            Case SettingQuestionKey
              oQuestion.Key = kvp.Value.Trim
            Case SettingQuestionMultsAllowed
              oQuestion.MultsAllowed = CType(Val(kvp.Value), Template.rooOMRMults)
            Case SettingQuestionMultsReturn
              oQuestion.MultsReturn = kvp.Value
            Case SettingQuestionNAChoice
              ' The section stores the choice 1-based and the question 0-based: "3" becomes 2,
              ' while an empty or non-numeric value becomes -1.
              oQuestion.NAChoice = (CInt(Val(kvp.Value)) - 1)
            Case SettingQuestionNoResponseWeight
              oQuestion.Points.NoResponse = Val(kvp.Value)
            Case SettingQuestionName
              oQuestion.QuestionName = kvp.Value.TrimStart
            Case SettingQuestionText
              oQuestion.QuestionText = kvp.Value.TrimStart
            Case SettingQuestionRequired
              oQuestion.Required = (Val(kvp.Value) <> 0)
            Case SettingQuestionRespondentID
              oQuestion.RespondentID = (Val(kvp.Value) <> 0)
            Case SettingQuestionRubricEntry
              oQuestion.IsGradedRubric = (Val(kvp.Value) <> 0)
            Case SettingQuestionSubjective
              oQuestion.IsGradedSubjective = (Val(kvp.Value) <> 0)
            Case SettingQuestionSubjectiveMax
              oQuestion.Points.SubjectiveMaximum = Val(kvp.Value)
            Case SettingQuestionTag
              oQuestion.Tag = kvp.Value.TrimStart
            Case SettingQuestionTally
              oQuestion.IsTallied = (Val(kvp.Value) <> 0)
            Case SettingQuestionVersion
              oQuestion.IsTestVersionIdentifier = (Val(kvp.Value) <> 0)
              'case else; ignore 
          End Select
        Next kvp

        'Ensure question answer stuff is configured with the symantic pair added below 
        Dim oField As Field = oTemplate.Pages(oTemplate.Pages.Count - 1).Fields(oTemplate.Pages(oTemplate.Pages.Count - 1).Fields.Count - 1)
        ' Text fields pair the response with an optional separate value. Every other data type
        ' uses the response as its own value, so "B" is stored as B/B.
        If Not String.IsNullOrWhiteSpace(sResponse) Then
          Select Case oField.DataType
            Case Template.rooDataType.Text
              If String.IsNullOrWhiteSpace(sValue) Then
                oQuestion.Answers.Add(sResponse, ControlChars.Tab)
              Else
                oQuestion.Answers.Add(sResponse, sValue, ControlChars.Tab)
              End If
            Case Else
              oQuestion.Answers.Add(sResponse, sResponse, ControlChars.Tab)
          End Select
        End If

        'Ensure question properties (answers) are correctly defined to agree with the underlying field type 
        If Not CheckQuestionRequired(oQuestion, oField) Then
          ' The page and field positions are counts, so they are 1-based, and the question number
          ' is Count + 1 because this question is not yet added.
          Throw New InvalidOperationException(String.Format(My.Resources.ExceptionQuestionInvalid, oField.FieldName, oTemplate.Pages.Count, oTemplate.Pages(oTemplate.Pages.Count - 1).Fields.Count, oField.Questions.Count + 1))
        End If

        'If this is the first question for the field; portions of the configuration were saved as field attributes 
        'So migrate those to the question structure 
        If oField.Questions.Count = 0 Then
          If oField.Attributes.ContainsKey(AttributeQuestionIDAdd) Then
            oQuestion.IDAdd = CType(oField.Attributes.Item(AttributeQuestionIDAdd), Boolean)
            oField.Attributes.Remove(AttributeQuestionIDAdd)
          End If
          If oField.Attributes.ContainsKey(AttributeQuestionIDType) Then
            oQuestion.IDType = CType(Val(oField.Attributes.Item(AttributeQuestionIDType)), Template.rooIDType)
            oField.Attributes.Remove(AttributeQuestionIDType)
          End If
          If oField.Attributes.ContainsKey(AttributeQuestionIDValue) Then
            oQuestion.IDValue = CType(oField.Attributes.Item(AttributeQuestionIDValue), String)
            oField.Attributes.Remove(AttributeQuestionIDValue)
          End If
          If oField.Attributes.ContainsKey(AttributeQuestionIsTestVersionIdentifier) Then
            oQuestion.IsTestVersionIdentifier = CType(oField.Attributes.Item(AttributeQuestionIsTestVersionIdentifier), Boolean)
            oField.Attributes.Remove(AttributeQuestionIsTestVersionIdentifier)
          End If
        End If

        'Now save the question to the field 
        oField.Questions.Add(oQuestion)
        Return True
      Else 'Empty section
        ' Nothing is added to the field, and the stream is left at the line that ended the
        ' section.
        Return False
      End If
    Catch ex As Exception
      Throw
    End Try
  End Function

  Private Function ProcessSection(oStream As System.IO.StreamReader, oSection As Dictionary(Of String, String)) As Boolean
    Try
      If ((oStream Is Nothing) OrElse (oSection Is Nothing)) Then
        Return False
      End If

      Dim sLine As String
      Dim sArray As String()
      ' Stops at end of stream, at a blank line (consumed), or at a header; a header caught by
      ' Peek is not consumed.
      While Not (oStream.EndOfStream)
        ' A following section header is left unread so the caller still sees it.
        If (oStream.Peek = AscW(SectionStartPrefix.Chars(0))) Then Exit While
        'Read line
        sLine = oStream.ReadLine

        ' The line is split at its first '=' only, so a value may itself contain '='. The key is
        ' trimmed and upper-cased, the value is kept raw, and a repeated key overwrites the
        ' earlier value. Lines with no delimiter that are neither blank nor headers are skipped.
        If sLine.Contains(SettingValueDelimiter) Then
          'Save discovered key=value pair
          sArray = sLine.Split(New Char() {"="c}, 2)
          oSection.Item(sArray(0).Trim.ToUpper) = sArray(1)
        ElseIf String.IsNullOrWhiteSpace(sLine) Then
          Exit While
        ElseIf ((sLine.StartsWith(SectionStartPrefix)) AndAlso (sLine.EndsWith(SectionStartSuffix))) Then
          Exit While
        End If
      End While
      ' True only when at least one pair was collected, so a header followed directly by a blank
      ' line yields False.
      Return (oSection.Count > 0)
    Catch ex As Exception
      Throw
    End Try
  End Function

#Region "Schema"
  Private Function CheckQuestionRequired(oQuestion As Question, oField As Field) As Boolean
    Try
      ' Only OMR fields are checked; every other field type returns True with its answers
      ' unchanged.
      Select Case True
        Case TypeOf oField Is OMRField
          Dim oOMRField As OMRField = CType(oField, OMRField)
          Select Case oOMRField.Type
            Case Template.rooOMRFieldType.Mult, _
                 Template.rooOMRFieldType.Grid, _
                 Template.rooOMRFieldType.Rank
              ' Options run down the rows of a vertical field and across the columns otherwise.
              ' For example, a vertical grid with 5 rows and 1 answer is padded to 5 answers.
              Dim numOptions As Integer = If(oField.Orientation = Template.rooFieldOrientation.Vertical, oOMRField.NumRows, oOMRField.NumCols)
              If oQuestion.Answers.Count <> numOptions Then
                ForceNumItems(oQuestion.Answers, numOptions)
              End If
            Case Template.rooOMRFieldType.Add, _
                 Template.rooOMRFieldType.List
              If oQuestion.Answers.Count <> oOMRField.NumMarks Then
                ForceNumItems(oQuestion.Answers, oOMRField.NumMarks)
              End If
            Case Template.rooOMRFieldType.Boolean, _
                 Template.rooOMRFieldType.Binary
              If oQuestion.Answers.Count <> 2 Then
                ForceNumItems(oQuestion.Answers, 2)
              End If
            Case Else
              ' Other OMR types have no defined option count, so the caller rejects the question.
              Return False
          End Select
        Case Else
          'Ignore other field types 
      End Select
      Return True
    Catch ex As Exception
      Throw
    End Try
  End Function
  ''' <summary>
  ''' Makes the answer list exactly iDesiredCount long. It appends empty answers with value 0 or
  ''' removes answers from the end, so the first answers keep their positions.
  ''' </summary>
  Private Sub ForceNumItems(oAnswers As Answers, iDesiredCount As Integer)
    Try
      Dim i As Integer
      If (oAnswers.Count < iDesiredCount) Then
        ' The loop bounds are fixed at entry: going from 1 answer to 5 runs i = 2..5 and adds 4.
        For i = oAnswers.Count + 1 To iDesiredCount Step 1
          oAnswers.Add(String.Empty, 0)
        Next
      ElseIf (oAnswers.Count > iDesiredCount) Then
        ' Going from 7 answers to 4 removes indexes 6, 5 and 4, highest first, so the earlier
        ' indexes stay valid.
        For i = oAnswers.Count - 1 To iDesiredCount Step -1
          oAnswers.RemoveAt(i)
        Next
      End If
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Adds an integer-array entry for each key that starts with the array token, case-insensitively,
  ''' and whose value holds at least two comma-separated items. Each item is passed through
  ''' ParseRoundedInt. The new entry is stored under the key with the token removed; the prefixed
  ''' key stays, and a single item such as "10" adds nothing.
  ''' </summary>
  Private Sub ConstructSchemaFillValueArrays(oDictionary As Dictionary(Of String, Object))
    Try
      Dim aIntArray As Integer()
      Dim aStringArray As String()
      ' New entries are gathered separately because writing to oDictionary while enumerating its
      ' Keys would throw.
      Dim oArrayDictionary As New Dictionary(Of String, Integer())
      For Each sKey As String In oDictionary.Keys
        If StrComp(Left(sKey, Utilities.SchemaFillKeyPrependLength), Utilities.SchemaFillKeyIsArrayToken, CompareMethod.Text) = 0 Then
          aStringArray = oDictionary.Item(sKey).ToString.Split(","c)
          If UBound(aStringArray) >= 1 Then
            aIntArray = Array.ConvertAll(Of String, Integer)(aStringArray, AddressOf ParseRoundedInt)
            oArrayDictionary.Item(Replace(sKey, Utilities.SchemaFillKeyIsArrayToken, String.Empty, 1, -1, CompareMethod.Text)) = aIntArray
          End If
        End If
      Next sKey
      For Each sKey As String In oArrayDictionary.Keys
        oDictionary.Item(sKey) = oArrayDictionary.Item(sKey)
      Next sKey
    Catch ex As Exception
      Throw
    End Try
  End Sub

  Private Function SetBarcodeDelimiter(sDelimiter As String) As String
    ' Input names are matched without regard to case, and an unrecognised delimiter is returned
    ' unchanged.
    Select Case UCase(sDelimiter)
      Case SchemaProfileBarcodeDelimiterCommaInput
        Return SchemaProfileBarcodeDelimiterCommaOutput
      Case SchemaProfileBarcodeDelimiterPipeInput
        Return SchemaProfileBarcodeDelimiterPipeOutput
      Case SchemaProfileBarcodeDelimiterSemicolonInput
        Return SchemaProfileBarcodeDelimiterSemicolonOutput
      Case SchemaProfileBarcodeDelimiterSpaceInput
        Return SchemaProfileBarcodeDelimiterSpaceOutput
      Case Else
        Return sDelimiter
    End Select
  End Function

  Private Function GetBarcodeDelimiter(sDelimiter As String) As String
    ' The reverse of SetBarcodeDelimiter. The match is exact and case-sensitive, so it only
    ' recognises the output constants, and anything else is returned unchanged.
    Select Case sDelimiter
      Case SchemaProfileBarcodeDelimiterCommaOutput
        Return SchemaProfileBarcodeDelimiterCommaInput
      Case SchemaProfileBarcodeDelimiterPipeOutput
        Return SchemaProfileBarcodeDelimiterPipeInput
      Case SchemaProfileBarcodeDelimiterSemicolonOutput
        Return SchemaProfileBarcodeDelimiterSemicolonInput
      Case SchemaProfileBarcodeDelimiterSpaceOutput
        Return SchemaProfileBarcodeDelimiterSpaceInput
      Case Else
        Return sDelimiter
    End Select
  End Function

#End Region

  Public Function DictionaryToString(oDictionary As System.Collections.Generic.Dictionary(Of String, Object)) As String
    ' Defaults to tab between entries, '=' between key and value, and values included.
    Return DictionaryToString(oDictionary, ControlChars.Tab, "="c, False)
  End Function
  Public Function DictionaryToString(oDictionary As System.Collections.Generic.Dictionary(Of String, Object), sDelimter As Char) As String
    Return DictionaryToString(oDictionary, sDelimter, "="c, False)
  End Function
  Public Function DictionaryToString(oDictionary As System.Collections.Generic.Dictionary(Of String, Object), sDelimter As Char, sKeyValueDelimiter As Char) As String
    Return DictionaryToString(oDictionary, sDelimter, sKeyValueDelimiter, False)
  End Function
  ''' <summary>
  ''' Builds key/value pairs such as "A=1&lt;tab&gt;B=x", or only keys when bReturnKey is True.
  ''' Empty keys are skipped.
  ''' </summary>
  Public Function DictionaryToString(oDictionary As System.Collections.Generic.Dictionary(Of String, Object), sDelimter As Char, sKeyValueDelimiter As Char, bReturnKey As Boolean) As String
    If oDictionary Is Nothing Then Throw New ArgumentNullException
    Try
      Dim oStringBuilder As New System.Text.StringBuilder
      For Each sKey As String In oDictionary.Keys
        If sKey.Length > 0 Then
          If bReturnKey = True Then
            oStringBuilder.Append(sKey & sDelimter)
          Else
            ' Only scalar and string values are written. Arrays, such as those made by
            ' ConstructSchemaFillValueArrays, and other objects are dropped silently.
            Select Case VarType(oDictionary.Item(sKey))
              Case VariantType.Boolean, _
                   VariantType.Byte, _
                   VariantType.Currency, _
                   VariantType.Date, _
                   VariantType.Decimal, _
                   VariantType.Double, _
                   VariantType.Integer, _
                   VariantType.Long, _
                   vbVariant, _
                   VariantType.Single, _
                   VariantType.String
                oStringBuilder.Append(sKey & sKeyValueDelimiter & oDictionary.Item(sKey).ToString & sDelimter)
              Case Else
                'Do not save arrays/objects in the dictionary
            End Select
          End If
        End If
      Next sKey
      ' TrimEnd removes every trailing delimiter character, not just the last one, and an empty
      ' dictionary gives an empty string.
      Return oStringBuilder.ToString.TrimEnd(sDelimter)
    Catch ex As Exception
      Throw
    End Try
  End Function
  Friend Sub StringToDictionary(sString As String, oDictionary As System.Collections.Generic.Dictionary(Of String, Object))
    ' Defaults to tab between entries and SettingValueDelimiter between key and value.
    StringToDictionary(sString, oDictionary, ControlChars.Tab.ToString, SettingValueDelimiter)
  End Sub
  Friend Sub StringToDictionary(sString As String, oDictionary As System.Collections.Generic.Dictionary(Of String, Object), sDelimiter As String)
    StringToDictionary(sString, oDictionary, sDelimiter, SettingValueDelimiter)
  End Sub
  ''' <summary>
  ''' Throws InvalidOperationException for blank input or when both delimiters are blank. Each piece
  ''' is split at its first key/value delimiter: with "=", "A=1&lt;tab&gt;B&lt;tab&gt;C=x=y" stores
  ''' A="1" and C="x=y" and skips B. Keys are not trimmed or upper-cased, values stay strings, and
  ''' later duplicates overwrite earlier ones.
  ''' </summary>
  Friend Sub StringToDictionary(sString As String, oDictionary As System.Collections.Generic.Dictionary(Of String, Object), sDelimiter As String, sKeyValueDelimiter As String)
    Try
      If (String.IsNullOrWhiteSpace(sDelimiter) AndAlso String.IsNullOrWhiteSpace(sKeyValueDelimiter)) Then
        Throw New InvalidOperationException
      ElseIf (String.IsNullOrWhiteSpace(sString)) Then
        Throw New InvalidOperationException
      ElseIf (oDictionary Is Nothing) Then
        oDictionary = New System.Collections.Generic.Dictionary(Of String, Object)
      End If

      Dim aString() As String = Split(sString, sDelimiter)
      Dim aKeyValue() As String

      For Each s As String In aString
        aKeyValue = Split(s, sKeyValueDelimiter, 2)
        If UBound(aKeyValue) = 1 Then
          oDictionary.Item(aKeyValue(0)) = aKeyValue(1)
        End If
      Next s
    Catch ex As Exception
      Throw
    End Try
  End Sub

End Module
