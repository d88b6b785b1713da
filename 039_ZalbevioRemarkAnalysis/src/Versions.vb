#Region "Version"

''' <summary>
''' Version: 
''' Question/Value Pair collection which identifies the possible answers for this version
''' The QuestionID is a pointer to the possible answers for this version
''' </summary>
Public Class Version
    Inherits CollectionBase(Of String, String)

    ''' <summary>
    ''' Entries added through this class store the question id as both key and value, in exam
    ''' order. Copy and AsArray rely on the value being the id.
    ''' </summary>
    Private _Properties As Zalbevio.Remark.Analysis.Properties = Nothing
    Private _Identifier As String = String.Empty

    Public Sub New()

    End Sub
    Public ReadOnly Property [Properties] As Zalbevio.Remark.Analysis.Properties
        Get
            ' Properties is created on first read, so even the Any check in Copy leaves the
            ' source with an empty Properties object.
            If _Properties Is Nothing Then _Properties = New Zalbevio.Remark.Analysis.Properties
            Return _Properties
        End Get
    End Property

    Public Property Identifier As String
        Get
            Return _Identifier
        End Get
        Set(value As String)
            _Identifier = value
        End Set
    End Property

    Public Function Copy() As Version
        Dim ver As New Version
        ver.Identifier = Identifier
        ' Properties and question ids go into new collections, so adding to or removing from
        ' the copy leaves this version's membership and order unchanged.
        If Me.Properties.Any Then ver.Properties.AddArray(Me.Properties.Keys, Me.Properties.Items)
        ' The ids are rebuilt from the values through Add, so the copy keeps the same order
        ' and the same key-equals-value pairs.
        If Me.Any Then ver.AddArray(AsArray)
        Return ver
    End Function

    ''' <summary>
    ''' Add a new key to the collection
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(ByVal value As String, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        ' When both beforeKey and afterKey are given, beforeKey wins and afterKey is ignored.
        Select Case True
            Case (beforeKey IsNot Nothing)

                ' A numeric beforeKey is read as a position, not a question id, so an id such
                ' as "5" cannot be targeted by name here.
                If ([Shared].IsNumeric(CStr(beforeKey))) Then beforeKey = KeyFromIndex(CInt(beforeKey))

                If (Not Exists(beforeKey)) Then Throw New System.Collections.Generic.KeyNotFoundException("beforeKey")
                Dim index As Integer = IndexOfKey(CStr(beforeKey))
                Insert(index, value, value)
            Case (afterKey IsNot Nothing)
                ' A numeric afterKey is likewise read as a position.
                If ([Shared].IsNumeric(CStr(afterKey))) Then afterKey = KeyFromIndex(CInt(afterKey))
                If (Not Exists(afterKey)) Then Throw New System.Collections.Generic.KeyNotFoundException("afterKey")
                ' Inserting after the last entry would land at Count, so that case appends
                ' instead.
                Dim index As Integer = IndexOfKey(CStr(afterKey)) + 1
                If (index >= Count) Then
                    Add(value, value)
                Else
                    Insert(index, value, value)
                End If
            Case Else
                Add(value, value)
        End Select
    End Sub
    Public Sub AddArray(ByRef ids() As String)
        If (ids Is Nothing) Then Throw New ArgumentNullException("ids")

        For ii As Integer = ids.GetLowerBound(0) To ids.GetUpperBound(0)
            Add(ids(ii))
        Next
    End Sub
    Public Sub AddDelimitedStrings(ByVal ids As String, Optional ByVal delimiter As String = vbTab)
        ' Empty or whitespace-only input throws ArgumentNullException rather than adding
        ' nothing.
        If (String.IsNullOrWhiteSpace(ids)) Then Throw New ArgumentNullException("ids")
        Dim data() As String = [Shared].Split(ids, delimiter, -1)
        AddArray(data)
    End Sub
    Public Function AsArray() As String()
        Return Items().ToArray
    End Function
    ''' <summary>
    ''' Access all of the ids stored in a collection as a delimited string
    ''' </summary>
    ''' <param name="delimiter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AsString(Optional ByVal delimiter As String = vbTab) As String
        Return String.Join(delimiter, AsArray)
    End Function
    ''' <summary>
    ''' Returns the number of questions in a key that are graded or subjective. 
    ''' Note: This version may not have responded to all questions so we don't simply return the graded/subjective count in the key
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="groupKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NumGradedOrSubjective(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        ' Only ids present in both this version and the key are counted, so questions that
        ' this version leaves out do not add to the total.
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        ' A key with no groups yields 0 regardless of its questions.
        If (key.Groups.HasAny) Then
            ' Without a groupKey, the key's first group is used. The same default applies in
            ' every Num and Possible function.
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    If (item.Groups.Exists(groupKey) AndAlso item.IsGradedOrSubjective) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    Public Function NextGradedOrSubjective(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        ' A blank questionID gives -1, so the search starts at the first question. An id that
        ' is not in this version throws ArgumentOutOfRangeException.
        Dim index As Integer = GetStartPositionForSearch(questionID)

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim id As String = String.Empty
        Dim ids() As String = Me.Keys
        ' The Next functions ignore groups, unlike the Num functions, so they can return a
        ' question outside the group being counted.
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IsGradedOrSubjective Then Return id
        Next

        ' String.Empty means that no later question matches.
        Return String.Empty
    End Function
    Public Function NumGraded(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    If (item.Groups.Exists(groupKey) AndAlso item.IncludeGrade) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    Public Function NextGraded(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim index As Integer = GetStartPositionForSearch(questionID)

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim id As String = String.Empty
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IncludeGrade Then Return id
        Next

        Return String.Empty
    End Function
    Public Function NumPartialCredit(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    ' A partial-credit question is counted only when it is also graded or
                    ' subjective. A partial-credit flag on any other question is ignored.
                    If (item.Groups.Exists(groupKey) AndAlso item.IsGradedOrSubjective AndAlso item.PartialCredit) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    Public Function NumExtraCredit(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then

                    Dim item As Question = key.Items.Item(id)
                    ' An extra-credit question is counted only when it is also graded or
                    ' subjective.
                    If (item.Groups.Exists(groupKey) AndAlso item.IsGradedOrSubjective AndAlso item.ExtraCredit) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    ''' <summary>
    ''' Return next partial credit question id
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="questionID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NextPartialCredit(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim index As Integer = GetStartPositionForSearch(questionID)
        Dim id As String = String.Empty

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IsGradedOrSubjective AndAlso key.Items.Item(id).PartialCredit Then Return id
        Next

        Return String.Empty
    End Function
    ''' <summary>
    ''' Returns the id of the next response item which is of extra credit type.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="questionID">The id of initial (starting) question.</param>
    ''' <returns>The id of the next matching response item that is of extra credit type.</returns>
    ''' <remarks></remarks>
    Public Function NextExtraCredit(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim index As Integer = GetStartPositionForSearch(questionID)
        Dim id As String = String.Empty

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IsGradedOrSubjective AndAlso key.Items.Item(id).ExtraCredit Then Return id
        Next

        Return String.Empty
    End Function
    ''' <summary>
    ''' Return next ID question id
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="questionID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NextIDField(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim index As Integer = GetStartPositionForSearch(questionID)
        Dim id As String = String.Empty

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IDField Then Return id
        Next

        Return String.Empty
    End Function
    ''' <summary>
    ''' Return the number of ID questions in the key.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="groupKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NumIDField(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    If (item.Groups.Exists(groupKey) AndAlso item.IDField) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    ''' <summary>
    ''' NumSubjective
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="groupKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NumSubjective(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    If (item.Groups.Exists(groupKey) AndAlso item.SubjectiveField) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    ''' <summary>
    ''' Return the next subjective marked question id
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="questionID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NextSubjective(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim index As Integer = GetStartPositionForSearch(questionID)
        Dim id As String = String.Empty

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).SubjectiveField Then Return id
        Next

        Return String.Empty
    End Function
    Public Function NumTallied(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Integer
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        Dim num As Integer = 0
        If (key.Groups.HasAny) Then
            If (groupKey Is Nothing) Then groupKey = key.Groups.FirstKey

            For Each id As String In Keys()
                If key.Items.Exists(id) Then
                    Dim item As Question = key.Items.Item(id)
                    If (item.Groups.Exists(groupKey) AndAlso item.IncludeTally) Then
                        num += 1
                    End If
                End If
            Next
        End If
        Return num
    End Function
    Public Function NextTallied(ByVal key As Key, Optional ByVal questionID As Object = Nothing) As String
        If (key Is Nothing) Then Throw New ArgumentNullException("key")

        Dim index As Integer = GetStartPositionForSearch(questionID)

        ' Start at next question and search to till end of the exam for the next graded question:
        Dim id As String = String.Empty
        Dim ids() As String = Me.Keys
        For x As Integer = index + 1 To Count - 1
            id = ids(x)
            If key.Items.Exists(id) AndAlso key.Items.Item(id).IncludeTally Then Return id
        Next

        Return String.Empty
    End Function
    ''' <summary>
    ''' Compute the possible points the Exam iMark (based on the Exam Key) for this particular Version Key
    ''' This is used by the ImportExam to ensure that the Score Key is properly weighted per version
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="groupKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PossibleObjectivePoints(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Double
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        ' Unlike the Num functions, a key with no groups does not return 0 here. groupKey
        ' stays Nothing, and each question is filtered with Groups.Exists(Nothing).
        If (groupKey Is Nothing AndAlso key.Groups.HasAny) Then groupKey = key.Groups.FirstKey
        Dim pts As Double = 0

        ' Only include objective questions 
        For Each id As String In Keys()
            ' Extra-credit questions with IncludeGrade are summed here, and they are summed
            ' again in PossibleExtraCreditPoints.
            If key.Items.Exists(id) AndAlso key.Items.Item(id).Groups.Exists(groupKey) AndAlso key.Items.Item(id).IncludeGrade Then
                pts += key.Items.Item(id).Points.Correct
            End If
        Next

        Return pts
    End Function
    ''' <summary>
    ''' Compute the possible points the Exam iMark (not including blind question possible points)
    ''' (based on the Exam Key) for this particular Version Key.
    ''' 
    ''' Require: All subjective questions have been marked for the answer key and the version keys.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="groupKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PossibleSubjectivePoints(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Double
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        If (groupKey Is Nothing AndAlso key.Groups.HasAny) Then groupKey = key.Groups.FirstKey
        Dim pts As Double = 0

        ' Only the subjective questions 
        For Each id As String In Keys()
            If key.Items.Exists(id) AndAlso key.Items.Item(id).Groups.Exists(groupKey) AndAlso key.Items.Item(id).SubjectiveField Then
                ' Subjective questions add Points.RangeMax, not Points.Correct.
                pts += key.Items.Item(id).Points.RangeMax
            End If
        Next

        Return pts
    End Function
    ''' <summary>
    ''' Compute the possible points of all extra credit questions in the Exam key. This is the sum of all
    ''' extra credit subjective question marks and or items that are marked extra credit.
    ''' </summary>
    ''' <param name="key">The Exam Key.</param>
    ''' <param name="groupKey">An optional group id.</param>
    ''' <returns>
    ''' The number of possible points for all the Key's extra credit questions.
    ''' </returns>
    Public Function PossibleExtraCreditPoints(ByVal key As Key, Optional ByVal groupKey As Object = Nothing) As Double
        If (key Is Nothing) Then Throw New ArgumentNullException("key")
        If (groupKey Is Nothing AndAlso key.Groups.HasAny) Then groupKey = key.Groups.FirstKey
        Dim pts As Double = 0

        For Each id As String In Keys()
            If key.Items.Exists(id) AndAlso key.Items.Item(id).Groups.Exists(groupKey) AndAlso key.Items.Item(id).ExtraCredit Then
                ' Subjective is checked first, so a question that is both subjective and
                ' graded adds RangeMax, not Correct. An extra-credit question that is neither
                ' adds nothing. Example: an extra-credit subjective question with RangeMax 5
                ' plus an extra-credit graded question with Correct 2 gives 7.
                If key.Items.Item(id).SubjectiveField Then
                    pts += key.Items.Item(id).Points.RangeMax
                ElseIf key.Items.Item(id).IncludeGrade Then
                    pts += key.Items.Item(id).Points.Correct
                End If
            End If
        Next
        Return pts
    End Function
    Private Function GetStartPositionForSearch(ByVal id As Object) As Integer

        ' Starting at -1 makes the caller's loop, which begins at index + 1, start at position
        ' 0.
        Dim index As Integer = -1
        Dim questionID As String = GetID(id)

        ' Find out where to start searching in the version keys for the next item:
        If Not String.IsNullOrWhiteSpace(questionID) Then
            ' Start looking for the next question from the current question
            If Not Exists(questionID) Then Throw New System.ArgumentOutOfRangeException("id")
            index = IndexOfKey(questionID)
        End If
        Return index
    End Function
End Class
#End Region

#Region "Versions"

''' <summary>
''' Versions:
''' Version', which is used to identify different versions (number) of the Exam Key
''' The [Version Number] is used to identify the appropriate version of the Version Keys (Possible Answers) for this version to the Reference Exam Key. 
''' (Note: This implies that the ordering of questions in all versions of a test (exam forms) is the same and match the Reference Exam Key).
''' For any submitted answer for a question using [Version Number]X, the corresponding [Possible Answers for Version X] Key is used when grading/marking the answer correct/incorrect/blind.
''' </summary>
''' <remarks></remarks>
Public Class Versions
    Inherits CollectionBase(Of String, Version)

    ''' <summary>
    ''' While this is blank, VersionType reports None.
    ''' </summary>
    Private _IdentifierQuestionID As String = String.Empty

    Public Sub New()

    End Sub

    Public Property IdentifierQuestionID As String
        Get
            Return _IdentifierQuestionID
        End Get
        Set(value As String)
            _IdentifierQuestionID = value
        End Set
    End Property
    Public ReadOnly Property VersionType As Zalbevio.Remark.Analysis.Key.RQSVersionType
        Get
            Dim ty As Key.RQSVersionType = Key.RQSVersionType.None
            ' Fewer than two versions, or no identifier question, gives None.
            If Count > 1 AndAlso Not String.IsNullOrWhiteSpace(IdentifierQuestionID) Then
                Dim id As Object = FirstKey
                For x As Integer = 1 To Count - 1
                    Dim id2 As Object = KeyFromIndex(x)
                    ' This only checks that each other version's question ids exist in the
                    ' first version. Ids that the first version has and another version lacks
                    ' do not make the type Standard.
                    For Each itemKey As String In Me.Item(id2).Keys
                        If Not Me.Item(id).Exists(itemKey) Then
                            ty = Key.RQSVersionType.Standard
                            ' This leaves only the inner loop. Later versions are still
                            ' scanned, but they cannot change the result back from Standard.
                            Exit For
                        End If
                    Next
                Next
                ' Advanced means every question id of every other version was found in the
                ' first version.
                If ty = Key.RQSVersionType.None Then ty = Key.RQSVersionType.Advanced
            End If
            Return ty
        End Get
    End Property
    Public Sub RemoveExtras()

        ' Only the first version is kept. Removing from the end means each removal leaves the
        ' positions still to be removed unchanged.
        For ii As Integer = Count - 1 To 1 Step -1
            Remove(ii)
        Next

    End Sub
    Public Function Find(ByVal id As String, Optional ByVal caseSensitive As Boolean = True) As String
        ' A null id is treated as empty, so it matches the first version whose Identifier was
        ' never set.
        If (String.IsNullOrEmpty(id)) Then id = String.Empty
        Dim comp As StringComparison = If(caseSensitive, System.StringComparison.Ordinal, System.StringComparison.OrdinalIgnoreCase)
        ' The match is on Version.Identifier, not on the collection key, and the first match
        ' in collection order is taken.
        Dim kvp As System.Collections.Generic.KeyValuePair(Of String, Version) = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value.Identifier, id, comp))
        ' The return value is the collection key of the match, or String.Empty when nothing
        ' matched.
        Return If(Not kvp.Equals(New System.Collections.Generic.KeyValuePair(Of String, Version)), kvp.Key, String.Empty)
    End Function
    Public Function Copy() As Versions
        Dim vers As New Versions
        For Each key As Object In Keys()
            ' Each Version is copied through Version.Copy under the same key, so its question
            ' list and Properties are new collections in the copy.
            vers.Add(CStr(key), Item(key).Copy)
        Next
        ' IdentifierQuestionID is copied as well, so the copy reports the same VersionType.
        vers.IdentifierQuestionID = IdentifierQuestionID
        Return vers
    End Function
End Class

#End Region
