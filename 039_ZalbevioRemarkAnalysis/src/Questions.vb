''' <summary>
''' Presents the questions of one version of a Key, chosen by the version id held in _VersionID. The
''' Key itself is never stored: every member raises GetKey and relies on a handler to pass the
''' current Key back by reference, so a handler must be attached or members return empty values or
''' throw. GetVersion turns that Key and _VersionID into a Version. Members then read question keys
''' and their order from the Version, and take the Question objects from key.Items. The counting and
''' navigation members pass the Key to the matching Version method and return zero or an empty
''' string when no version resolves.
''' </summary>
Public Class Questions
    ''' <summary>
    ''' Handlers fill the ByRef argument with the Key to work on. It is raised again on each member
    ''' access, so the Key can change between calls.
    ''' </summary>
    Public Event GetKey(ByRef key As Key)

    Public Property VersionID() As String
        Get
            ' Calling GetVersion first normalizes _VersionID. An id that names no version is
            ' replaced by the first version's key, or by an empty string when the Key has no
            ' versions.
            GetVersion()
            Return _VersionID
        End Get
        Set(ByVal value As String)
            _VersionID = value
            ' A numeric value is taken as a zero-based position in key.Versions and replaced by
            ' that version's key, so "1" with three versions becomes the second version's key. If
            ' there is no Key or the position is out of range, the raw text is kept, and
            ' GetVersion later falls back to the first version if that text names no version.
            If IsNumeric(value) Then
                Dim key As Key = Nothing
                RaiseEvent GetKey(key)
                Dim index As Integer = Val(value)
                If key IsNot Nothing AndAlso index >= 0 AndAlso index < key.Versions.Count Then _VersionID = key.Versions.KeyFromIndex(index)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The only state the class holds. GetVersion reads it and may rewrite it.
    ''' </summary>
    Private _VersionID As String = String.Empty

    Public ReadOnly Property Properties() As Properties
        Get
            Dim version As Version = GetVersion()
            ' Gives Nothing, rather than an empty Properties, when no version resolves.
            Return If(version Is Nothing, Nothing, version.Properties)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Dim version As Version = GetVersion()
            Return If(version Is Nothing, 0, version.Count)
        End Get
    End Property

    ''' <summary>
    ''' Numeric ids are positions within the current version, and other ids are question keys. The
    ''' key must exist in both the version and key.Items, otherwise KeyNotFoundException is thrown.
    ''' A missing version also throws.
    ''' </summary>
    Default Public Property Item(ByVal id As Object) As Question
        Get
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            If version Is Nothing Then Throw New InvalidOperationException("Version not found.")
            Dim name As String = If(IsNumeric(id), version.KeyFromIndex(id), id)
            If Not version.ContainsKey(name) Then Throw New KeyNotFoundException(String.Format("Question {0} does not exist in version {1}.", name, _VersionID))
            If Not key.Items.ContainsKey(name) Then Throw New KeyNotFoundException(String.Format("Question {0} does not exist in the items collection.", name))
            Return key.Items(name)
        End Get
        Set(value As Question)
            ' Replaces the entry in key.Items, so the new Question is seen through any version
            ' that lists the same key.
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            If version Is Nothing Then Throw New Exception("Version not found.")
            Dim name As String = If(IsNumeric(id), version.KeyFromIndex(id), id)
            If Not version.ContainsKey(name) Then Throw New KeyNotFoundException(String.Format("Question {0} does not exist in version {1}.", name, _VersionID))
            If Not key.Items.ContainsKey(name) Then Throw New KeyNotFoundException(String.Format("Question {0} does not exist in the items collection.", name))
            key.Items(name) = value
        End Set
    End Property

    Public ReadOnly Property Keys() As String()
        Get
            Dim version As Version = GetVersion()
            ' Returns an empty array, rather than Nothing, when no version resolves.
            Return If(version Is Nothing, (New List(Of String)).ToArray, version.Keys().ToArray)
        End Get
    End Property

    Public ReadOnly Property HasAny() As Boolean
        Get
            Dim version As Version = GetVersion()
            Return If(version Is Nothing, False, version.HasAny)
        End Get
    End Property

    Public ReadOnly Property First() As Question
        Get
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            If version Is Nothing Then Return Nothing
            ' Version.First yields a question key, not a Question. It is resolved in key.Items,
            ' and Nothing is returned if key.Items lacks it.
            Dim name As String = version.First
            Return If(key.Items.Exists(name), key.Items(name), Nothing)
        End Get
    End Property

    Public ReadOnly Property Last() As Question
        Get
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            If version Is Nothing Then Return Nothing
            Dim name As String = version.Last
            Return If(key.Items.Exists(name), key.Items(name), Nothing)
        End Get
    End Property

    Public ReadOnly Property FirstKey() As String
        Get
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            Return If(version Is Nothing, Nothing, version.FirstKey)
        End Get
    End Property

    Public ReadOnly Property LastKey() As String
        Get
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            Return If(version Is Nothing, Nothing, version.LastKey)
        End Get
    End Property

    ''' <summary>
    ''' Raises GetKey to obtain the Key and returns the version named by _VersionID. If that id is
    ''' unknown, it falls back to the first version and records its key, so later calls stay on it.
    ''' With no versions it clears the id. Returns Nothing when there is no Key or no version, and
    ''' hands the Key back to callers that need key.Items.
    ''' </summary>
    Private Overloads Function GetVersion(Optional ByRef key As Key = Nothing) As Version
        RaiseEvent GetKey(key)
        If key Is Nothing Then Return Nothing
        If key.Versions.Exists(_VersionID) Then
            Return key.Versions(_VersionID)
        ElseIf key.Versions.HasAny Then
            _VersionID = key.Versions.FirstKey
            Return key.Versions.First
        Else
            _VersionID = String.Empty
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Any exception, such as the KeyNotFoundException that GetID throws for an out-of-range index,
    ''' yields False. The id must be present in both key.Items and the current version.
    ''' </summary>
    Public Function Exists(ByVal id As Object) As Boolean
        Try
            Dim key As Key = Nothing
            Dim version As Version = GetVersion(key)
            If key Is Nothing OrElse version Is Nothing Then Return False
            id = GetID(id)
            Return key.Items.Exists(id) AndAlso version.Exists(id)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves against the current version without checking for Nothing, so a Key with at least
    ''' one version must be available.
    ''' </summary>
    Public Function KeyFromIndex(ByVal index As Integer) As String
        Dim key As Key = Nothing
        Return GetVersion(key).KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Questions come back in the version's key order, each looked up by its key in key.Items.
    ''' </summary>
    Public Function Items() As Question()
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then Return (New List(Of Question)).ToArray
        Dim result As New List(Of Question)
        For Each name In version.Keys()
            result.Add(key.Items(name))
        Next
        Return result.ToArray
    End Function

    Public Function IndexOfKey(ByVal id As String) As Integer
        Dim version As Version = GetVersion()
        ' Returns -1 when no version resolves, otherwise whatever Version.IndexOfKey returns.
        Return If(version Is Nothing, -1, version.IndexOfKey(id))
    End Function

    ''' <summary>
    ''' Matches on Question.Name, not on the key, and returns the key of the first match in version
    ''' order, or an empty string if nothing matches. With caseSensitive False, "q1" matches a
    ''' question named "Q1".
    ''' </summary>
    Public Function Find(ByVal name As String, Optional ByVal caseSensitive As Boolean = True) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then Return String.Empty
        Dim comparison As StringComparison = If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        For Each id As String In version.Keys
            If String.Equals(key.Items(id).Name, name, comparison) Then Return id
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The Num and Next members below share one pattern. Each resolves the version, then passes the
    ''' Key and the group or question argument to the Version method of the same name. Without a
    ''' version the result is 0 or an empty string.
    ''' </summary>
    Public Function NumGradedOrSubjective(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumGradedOrSubjective(key, groupKey)
        End If
    End Function
    Public Function NextGradedOrSubjective(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextGradedOrSubjective(key, questionID)
        End If
    End Function
    Public Function NumGraded(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumGraded(key, groupKey)
        End If
    End Function

    Public Function NextGraded(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextGraded(key, questionID)
        End If
    End Function

    Public Function NumPartialCredit(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumPartialCredit(key, groupKey)
        End If
    End Function

    Public Function NumExtraCredit(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumExtraCredit(key, groupKey)
        End If
    End Function

    Public Function NextPartialCredit(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextPartialCredit(key, questionID)
        End If
    End Function
    ''' <summary>
    ''' Returns an empty string when no version resolves. Otherwise the Key and questionID go to
    ''' Version.NextIDField.
    ''' </summary>
    Public Function NextIDField(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        Return If(version Is Nothing, String.Empty, version.NextIDField(key, questionID))
    End Function

    Public Function NextExtraCredit(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextExtraCredit(key, questionID)
        End If
    End Function

    Public Function NumIDField(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumIDField(key, groupKey)
        End If
    End Function

    Public Function NumSubjective(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumSubjective(key, groupKey)
        End If
    End Function

    Public Function NextSubjective(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextSubjective(key, questionID)
        End If
    End Function

    Public Function NumTallied(Optional ByVal groupKey As Object = Nothing) As Integer
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0
        Else
            Return version.NumTallied(key, groupKey)
        End If
    End Function

    Public Function NextTallied(Optional ByVal questionID As Object = Nothing) As String
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return String.Empty
        Else
            Return version.NextTallied(key, questionID)
        End If
    End Function

    ''' <summary>
    ''' The point totals return 0.0 when no version resolves, and otherwise delegate with the Key
    ''' and groupKey.
    ''' </summary>
    Public Function PossibleObjectivePoints(Optional ByVal groupKey As Object = Nothing) As Double
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0.0
        Else
            Return version.PossibleObjectivePoints(key, groupKey)
        End If
    End Function

    Public Function PossibleSubjectivePoints(Optional ByVal groupKey As Object = Nothing) As Double
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0.0
        Else
            Return version.PossibleSubjectivePoints(key, groupKey)
        End If
    End Function

    Public Function PossibleExtraCreditPoints(Optional ByVal groupKey As Object = Nothing) As Double
        Dim key As Key = Nothing
        Dim version As Version = GetVersion(key)
        If version Is Nothing Then
            Return 0.0
        Else
            Return version.PossibleExtraCreditPoints(key, groupKey)
        End If
    End Function

    ''' <summary>
    ''' Nothing maps to an empty string, and a non-numeric id is returned as its text. A numeric id
    ''' is a zero-based position in Keys: with Count 3, id 2 returns Keys(2) and id 3 throws
    ''' KeyNotFoundException. Count and Keys each raise GetKey again.
    ''' </summary>
    Friend Function GetID(ByVal id As Object) As String
        If id Is Nothing Then
            Return String.Empty
        ElseIf Not IsNumeric(id) Then
            Return id
        Else
            Dim count As Integer = Me.Count
            Dim index As Integer = CInt(id)
            ' A count of 0 also covers the case where no version resolves, because Count returns 0
            ' then.
            If (count = 0) OrElse (index > count - 1) Then Throw New KeyNotFoundException()
            Return Keys(id)
        End If
    End Function
End Class
