Imports Zalbevio.Remark.Analysis.Definition

''' <summary>
''' Represents a Version of the answer key.  It contains the correct responses for this version, indexed by the question ID
''' </summary>
''' <remarks>
''' The object is addressable through an indexer as a dictionary, but additionally is an IOrderedDictionary so it can be iterated
''' through in the order it was added (or inserted).  It hides the AddRange and Insert methods provided by the proper CollectionBase interface as those
''' should not be expected to be supported by an ordered dictionary.  
''' </remarks>
<Microsoft.VisualBasic.ComClass(Version.ClassId, Version.InterfaceId, Version.EventsId)>
Public Class [Version]
    Implements System.IDisposable

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "690a8c9e-ff9f-4d12-afa2-f446741cd34c"
    Public Const InterfaceId As String = "fa8fef63-6009-4ac5-8f43-60a5ab0d8bba"
    Public Const EventsId As String = "c5fecc43-dfe8-40ca-be81-4af4b1eca539"
#End Region

    ''' <summary>
    ''' Hidden from COM so clients only reach the answer data through this wrapper's members. The
    ''' Analysis.Version type is never exposed across the COM boundary by this property.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Version

    ''' <summary>
    ''' Default constructor which creates a new instance
    ''' </summary>
    Sub New()
        ' The parameterless path always starts from a fresh Analysis.Version, so a COM-created
        ' instance never shares its data with anything else.
        Me.New(New Analysis.Version)
    End Sub

    ''' <summary>
    ''' Copy constructor which initializes this instance as a Copy of another instance
    ''' </summary>
    ''' <param name="version">The source instance for this instance to be initialized by</param>
    Sub New(version As Analysis.Version)
        ' The passed instance is stored as is, not copied. Changes made through this wrapper and
        ' through any other reference to the same Analysis.Version are seen by both.
        Me._Base = version
    End Sub

    ''' <summary>
    ''' Collection of classification data for this version, grouped into categories.
    ''' </summary>
    ''' <remarks>
    ''' The Version class also has proxies for getting this categorization in parts.
    ''' </remarks>
    ReadOnly Property Properties As Properties
        Get
            ' A new Properties wrapper is built on every read. Two reads are never the same
            ' object, and comparing them with Is returns False even when they wrap the same data.
            Return New Properties(Me.Base.Properties)
        End Get
    End Property

    ''' <summary>
    ''' Get or Set the Identifier (unique ID) of this version.
    ''' </summary>
    ''' <remarks>
    ''' If using a connector, the identifier must be a member of the bank of versions specified.
    ''' The adapter framework will provide the identifier and does not allow it to be changed.
    ''' If the identifier is changed, the version's items may need to be re-indexed.
    ''' </remarks>
    Property Identifier As String
        Get
            Return Me.Base.Identifier
        End Get
        Set(value As String)
            ' The value is passed through without any check here, Nothing included. Re-indexing
            ' after a change is not done by this property.
            Me.Base.Identifier = value
        End Set
    End Property

    ''' <summary>
    ''' Number of questions in this Version
    ''' </summary>
    ReadOnly Property Count As Integer
        Get
            Return Me.Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Indicates if this collection has items.
    ''' </summary>
    ReadOnly Property HasAny As Boolean
        Get
            Return Me.Base.HasAny
        End Get
    End Property

    ''' <summary>
    ''' Indicates if this collection has more than one item.
    ''' </summary>
    ReadOnly Property HasMultiple As Boolean
        Get
            Return Me.Base.HasMultiple
        End Get
    End Property

    ''' <summary>
    ''' Accessor for this collection of responses for this version which are indexed by question ID
    ''' </summary>
    ''' <param name="id">Question ID of the response</param>
    ''' <returns>The Correct Response for the question ID of this version</returns>
    ''' <exception cref="KeyNotFoundException">If the question ID is not in the version with the given ID</exception>
    Public Property Item(id) As String
        Get
            ' The id parameter has no declared type, so it is Object. Whatever the client passes,
            ' key text or otherwise, reaches Base unchanged.
            Return Me.Base.Item(id)
        End Get
        Set(value As String)
            ' The setter rejects Nothing before touching Base, so a COM client cannot store a null
            ' response this way. The getter has no matching guard.
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            Me.Base.Item(id) = value
        End Set
    End Property

    ''' <summary>
    ''' The collection of all question IDs for this version
    ''' </summary>
    ReadOnly Property Keys As String()
        Get
            Return Me.Base.Keys
        End Get
    End Property

    ''' <summary>
    ''' Response value of the first item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property First As String
        Get
            Return Me.Base.First
        End Get
    End Property

    ''' <summary>
    ''' Response value of the final item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property Last As String
        Get
            Return Me.Base.Last
        End Get
    End Property

    ''' <summary>
    ''' Question ID of the first item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property FirstKey As String
        Get
            Return Me.Base.FirstKey
        End Get
    End Property

    ''' <summary>
    ''' Question ID of the final item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property LastKey As String
        Get
            Return Me.Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' Deep copies this Version so that it can be added to another collection.
    ''' This object is just cloned;  IDs are not changed.
    ''' </summary>
    ''' <returns>The copied object</returns>
    ''' <remarks>
    ''' Do not attempt to add the same version to the same collection; add a copy instead.
    ''' </remarks>
    Public Function Copy() As [Version]
        ' The caller owns the returned wrapper and should dispose it separately from this one. Add
        ' this copy, not the original, when placing the version in another collection.
        Return New [Version](Me.Base.Copy)
    End Function

    ''' <summary>
    ''' Adds the correct response and the default partial and extra credit responses 
    ''' to the end of the version for the question ID
    ''' </summary>
    ''' <param name="value">Correct Response to set for the question</param>
    ''' <param name="beforeKey">Optional ID of the question to insert this one before, or if an int can be converted to an Index, a particular (maybe negative) index</param>
    ''' <param name="afterKey"> Optional ID of the question to insert this one after, or if an int can be converted to an Index, a particular (maybe negative) index</param>
    ''' <exception cref="ArgumentException">The optional key is an ID that was not found or an ID that is already in the version</exception>
    Public Sub Add(value As String, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        ' A null response is refused here. The position arguments are handed to Base untouched as
        ' Object, so both a question ID and a number reach it in the form the client sent.
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        Me.Base.Add(value, beforeKey, afterKey)
    End Sub

    ''' <summary>
    ''' Removes an the item for the question with the given ID.
    ''' </summary>
    ''' <param name="id">Question ID to remove from the Version</param>
    ''' <exception cref="KeyNotFoundException">id was not in the version</exception>
    Public Sub Remove(id As Object)
        ' There is no null check on id; it is forwarded as Object exactly as received.
        Me.Base.Remove(id)
    End Sub

    ''' <summary>
    '''  Removes all Items from this collection.
    ''' </summary>
    Public Sub RemoveAll()
        ' RemoveAll is the COM-facing name for Base.Clear. Clients use this name, so it should
        ' keep its spelling.
        Me.Base.Clear()
    End Sub

    ''' <summary>
    ''' Indicates if there is an item in this Version with the given ID
    ''' </summary>
    ''' <param name="id">Question ID to check for the existence of</param>
    ''' <returns>True if a correct response exists with that ID, false otherwise.</returns>
    Public Function Exists(id As Object) As Boolean
        Return Me.Base.Exists(id)
    End Function

    ''' <summary>
    ''' Returns the question ID at the given index.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    Public Function KeyFromIndex(index As Integer) As String
        ' The index is forwarded without a range check at this layer.
        Return Me.Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' For Read-Only access to the items:  Returns an array of strings of the ANSWERS (in same order as keys)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' As an Ordered Dictionary, the Items have a fixed order, so you can access the items directly
    ''' by index with the indexer or through GetItemAt or as an array.  This method can be
    ''' used to read the items as an array without changing their order and without creating
    ''' any copies.
    ''' </remarks>
    Public Function Items() As String()
        ' The array comes straight from Base with no extra copy made at this layer.
        Return Me.Base.Items
    End Function

    ''' <summary>
    ''' Gets the index of the Item with the given question id, or -1 if not found.
    ''' </summary>
    ''' <param name="id">ID (key) to find in the list</param>
    ''' <returns>Index of the location in the dictionary of the given key or -1 if not found</returns>
    Public Function IndexOf(id As [String]) As Integer
        ' This is a key lookup only. The parameter is String, so a number from a client is
        ' searched for as key text, not treated as a position, unlike Exists and Remove which take
        ' Object.
        Return Me.Base.IndexOfKey(id)
    End Function

    '''<summary> Provided for an unsorted Key list.  Adds a single array of ids for the first item, parsing the countained items as specified by options</summary>
    Public Sub AddArray(ByRef ids As String())
        ' ByRef is kept because VB6-style clients can only pass arrays by reference. Switching to
        ' ByVal would change the COM signature that existing clients were built against.
        Me.Base.AddArray(ids)
    End Sub

    '''<summary>
    ''' Adds a series of IDs to this list as the first item, parsing the containing of the string as specified by options.
    ''' </summary>
    '''<param name="ids">Delimited string of question IDs to add to this version</param>
    '''<param name="delimiter">Delimiter to parse the versions string by.  By default scanning of the string is done on one character at a time (tab delimited).</param>
    Public Sub AddDelimitedStrings(ids As String, Optional delimiter As String = vbTab)
        ' The default delimiter is a tab, the same default AsString uses.
        Me.Base.AddDelimitedStrings(ids, delimiter)
    End Sub


    ''' <summary> Returns just the answer keys as a string array in list order </summary>
    Public Function AsArray() As String()
        Return Me.Base.AsArray
    End Function

    ''' <summary>
    ''' Return the list of question IDs in this version as a delimited string.
    ''' </summary>
    ''' <param name="delimiter">character(s) to delimit the list of question IDs by.  By default a tab character</param>
    ''' <returns>Delimited String of Question IDs</returns>
    Public Function AsString(Optional delimiter As String = vbTab) As String
        ' This uses the same tab default as AddDelimitedStrings, so both sides agree when neither
        ' is given a delimiter.
        Return Me.Base.AsString(delimiter)
    End Function

#Region "Methods to Support Connectors"
    ''' <summary>
    ''' Counts the number of questions which are either Graded or Subjectively Graded per the Answer Key supplied.
    ''' </summary>
    ''' <param name="key">Reference Key containing the list of answers to check for tally grading</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of Objectively or Subjectively graded answers</returns>
    ''' <remarks>Sums up the NumGraded and NumSubjective values.</remarks>
    Public Function NumGradedOrSubjective(key As Key, Optional groupKey As Object = Nothing) As Integer
        ' A missing key is rejected with ArgumentNullException naming key. Without this check,
        ' reading key.Base would throw NullReferenceException instead. Only the unwrapped key.Base
        ' is passed on; groupKey goes through as Object, Nothing meaning no group filter.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumGradedOrSubjective(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Returns the next question in this version which is either Graded or Subjective per the supplied answer key.
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optional specification of a question ID to start after.  If not supplied, the first graded question is returned.</param>
    ''' <returns>Question ID of next question in this version which is Graded or Subjective, or NULL if none exist</returns>
    ''' <exception cref="ArgumentException">If no graded or subjective question is in the provided version</exception>
    Public Function NextGradedOrSubjective(key As Key, Optional questionID As Object = Nothing) As String
        ' questionID is optional and forwarded as Object. Nothing asks for the first match rather
        ' than the one after a given question.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextGradedOrSubjective(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Returns the count of number of questions in this version which are fully objectively graded by the provided answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of fully objectively graded answers</returns>
    Public Function NumGraded(key As Key, Optional groupKey As Object = Nothing) As Integer
        ' Same null guard as the other counting methods; each one checks key before key.Base is
        ' read.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumGraded(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Returns the next question in the version which is fully objectively graded by the reference answer key provided
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first question fully objectively graded</param>
    ''' <returns>Next question ID which is fully objectively graded by the provided answer key, or the empty string if none exist</returns>
    ''' <exception cref="ArgumentException">If no objectively graded question is in the provided version</exception>
    Public Function NextGraded(key As Key, Optional questionID As Object = Nothing) As String
        ' Same null guard as the other Next methods; the search itself happens entirely in Base.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextGraded(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Returns the count of the number of questions which carry PartialCredit as graded by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of questions which carry PartialCredit as graded by the reference answer key</returns>
    Public Function NumPartialCredit(key As Key, Optional groupKey As Object = Nothing) As Integer
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumPartialCredit(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Provides the count of number of questions which carry ExtraCredit as graded by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns></returns>
    Public Function NumExtraCredit(key As Key, Optional groupKey As Object = Nothing) As Integer
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumExtraCredit(key.Base, groupKey)
    End Function


    ''' <summary>
    ''' Returns the next question in the version which is partial credit as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first partial credit question.</param>
    ''' <returns>Next question ID which is partial credit as given by the reference answer key, or the empty string if none exist</returns>
    ''' <exception cref="ArgumentException">If no partial credit question is in the provided version</exception>
    Public Function NextPartialCredit(key As Key, Optional questionID As Object = Nothing) As String
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextPartialCredit(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Returns the next question in the version which is extra credit as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first extra credit question in the version.</param>
    ''' <returns>Next question ID which is extra credit as given by the reference answer key, or the empty string if not exist</returns>
    ''' <exception cref="ArgumentException">If no extra credit question is in the provided version</exception>
    Public Function NextExtraCredit(key As Key, Optional questionID As Object = Nothing) As String
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextExtraCredit(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Returns the next question in the version which is IDField, as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first ID Field question in the version.</param>
    ''' <returns>Next ID Field in the key starting after the question ID provided or the first one if not provided, or null if at the end</returns>
    ''' <exception cref="ArgumentException">If no ID Field question is in the provided version</exception>
    Public Function NextIDField(key As Key, Optional questionID As Object = Nothing) As String
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextIDField(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Provides a count of the number of questions in this version which carry ID Field as graded by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of questions in this version which are ID Fields as provided by the reference answer key</returns>
    Public Function NumIDField(key As Key, Optional groupKey As Object = Nothing) As Integer
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumIDField(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Returns the count of number of questions in this version which are subjective as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of questions in this version which are subjective as provided by the reference answer key</returns>
    Public Function NumSubjective(key As Key, Optional groupKey As Object = Nothing) As Integer
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumSubjective(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Returns the next question in this version which is subjectively graded by the provided reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first subjective question in the version.</param>
    ''' <returns>Next question ID in this version which is subjectively graded by the provided reference answer key, or the empty string if none exist</returns>
    ''' <exception cref="ArgumentException">If no subjective question is in the provided version</exception>
    Public Function NextSubjective(key As Key, Optional questionID As Object = Nothing) As String
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextSubjective(key.Base, questionID)
    End Function

    ''' <summary>
    ''' Returns the count of number of questions in this version which are tallied as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="groupKey">Optional sub-group to qualify within.  Will only count items in the current version with the given property as this group key property.</param>
    ''' <returns>Count of questions in this version which are tallied as given by the reference answer key</returns>
    Public Function NumTallied(key As Key, Optional groupKey As Object = Nothing) As Integer
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NumTallied(key.Base, groupKey)
    End Function

    ''' <summary>
    ''' Returns the next question in this version which is tallied as given by the reference answer key
    ''' </summary>
    ''' <param name="key">Reference key containing the list of answers to check for graded answers</param>
    ''' <param name="questionID">Optionally specify a question ID to start after.  If not supplied, returns the first tallied question in the version.</param>
    ''' <returns>Next question ID which is tallied as given by the reference answer key, or the empty string if none exist</returns>
    ''' <exception cref="ArgumentException">If no tallied question is in the provided version</exception>
    Public Function NextTallied(key As Key, Optional questionID As Object = Nothing) As String
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.NextTallied(key.Base, questionID)
    End Function

#End Region

#Region "Methods Related to Calculating Score"
    '''<summary> Returns the sum of the points possible attributable to all the questions which are objectively graded </summary>
    Public Function PossibleObjectivePoints(key As Key, Optional groupKey As Object = Nothing) As Double
        ' The result is a Double so fractional point values are kept. For example, weights of 2
        ' and 0.5 total 2.5 rather than being rounded.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.PossibleObjectivePoints(key.Base, groupKey)
    End Function

    '''<summary>Returns the sum of the points possible attributable to all the questions which are subjectively graded</summary>
    Public Function PossibleSubjectivePoints(key As Key, Optional groupKey As Object = Nothing) As Double
        ' This uses the same key guard and groupKey pass-through as PossibleObjectivePoints.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.PossibleSubjectivePoints(key.Base, groupKey)
    End Function

    '''<summary>Total number of extra credit points available if all extra credit is answered correctly</summary>
    Public Function PossibleExtraCreditPoints(key As Key, Optional groupKey As Object = Nothing) As Double
        ' Extra credit is totalled separately from objective and subjective points, so a caller
        ' wanting a grand total must add the results itself.
        If key Is Nothing Then Throw New ArgumentNullException(NameOf(key))
        Return Me.Base.PossibleExtraCreditPoints(key.Base, groupKey)
    End Function

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' This flag guards against repeated calls, so a second Dispose does nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Dispose passes through to the wrapped Analysis.Version. Any other wrapper or
                ' reference to that same instance is then left holding a disposed object.
                Me.Base.Dispose()
            End If
        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) will not release
        ' Base.
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' This type declares no finalizer. The call matters only for a derived class that adds
        ' one, which the GC then skips after an explicit Dispose.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
