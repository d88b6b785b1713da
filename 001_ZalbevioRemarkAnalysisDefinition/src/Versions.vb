Imports Zalbevio.Remark.Analysis

''' <summary>
''' Global collection of versions which can be indexed with a version key
''' </summary>
''' <remarks>
''' </remarks>
<Microsoft.VisualBasic.ComClass(Versions.ClassId, Versions.InterfaceId, Versions.EventsId)>
Public Class Versions
    Implements System.IDisposable

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "732b52dc-03c4-4b13-9be2-be9e3ff00e43"
    Public Const InterfaceId As String = "8bb0fbd9-c970-4da1-b69d-f7e02ba9f0f9"
    Public Const EventsId As String = "0c31e10a-1191-4e4a-8201-674a82ca5b1b"
#End Region

    ''' <summary>
    ''' Hidden from COM so clients never receive the Analysis.Versions object directly.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Versions

    ''' <summary>
    ''' Constructs an empty versions collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Sub New()
        ' The parameterless path always starts from a fresh, empty Analysis.Versions.
        Me.New(New Analysis.Versions)
    End Sub

    ''' <summary>
    ''' Intialize a version with a copy of the source.
    ''' </summary>
    ''' <param name="versions">Source versions to copy into this one.</param>
    Sub New(versions As Analysis.Versions)
        ' The passed collection is stored as is, not copied, so every holder of it sees the same
        ' versions.
        Me._Base = versions
    End Sub


    '''<summary>
    ''' The Identifier for the versions ritem.  By default this is "VERSION" but can be changed
    '''</summary>
    ''' <remarks>
    ''' This is a part of the ItemInfo subobject of the versions collection.  As such, there are also other attributes
    ''' and properties of the ItemInfo object which can be set/accessed through the ItemInfo object.
    '''</remarks>
    Property IdentifierQuestionID As String
        Get
            Return Me.Base.IdentifierQuestionID
        End Get
        Set(value As String)
            ' The value is passed through unchecked, Nothing included.
            Me.Base.IdentifierQuestionID = value
        End Set
    End Property

    '''<summary>
    ''' Type of versioning collection is this is.
    ''' </summary>
    Readonly Property VersionType As Key.RQSVersionType
        Get
            Return Me.Base.VersionType
        End Get
    End Property

    ''' <summary> The count of the number of versions for the answer key </summary>
    ReadOnly Property Count As Integer
        Get
            Return Me.Base.Count
        End Get
    End Property

    '''<summary>
    ''' Accessor for contained versions (Versions ARE indexed in this class).  
    ''' If specified version is not supplied in an indexed getter, representing a "default" version of 1000, it is internally swapped for the FirstKey (the list head).
    ''' </summary>
    ''' <param name="id">Version ID</param>
    ''' <returns>Version specified by the given ID.  If not found, a System.KeyNotFoundException is thrown.</returns>
    Default Property Item(id As Object) As [Version]
        Get
            ' Each read wraps the element in a new Version object, so two reads of the same id are
            ' never the same object under Is. Edits made through the returned wrapper reach
            ' whatever object Base.Item returned.
            Return New [Version](Me.Base.Item(id))
        End Get
        Set(value As [Version])
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            ' A null version is refused. Only the wrapped Analysis.Version is passed on; the
            ' Version wrapper itself is not kept by this collection.
            Me.Base.Item(id) = value.Base
        End Set
    End Property

    ''' <summary> Collection of Version IDs (keyed to the version container's internal collection)</summary>
    ReadOnly Property Keys As String()
        Get
            Return Me.Base.Keys
        End Get
    End Property

    '''<summary>
    ''' Indicates if this collection has items.
    '''</summary>
    ReadOnly Property HasAny As Boolean
        Get
            Return Me.Base.HasAny
        End Get
    End Property

    '''<summary>
    ''' Indicates if this collection has more than one item.
    '''</summary>
    ReadOnly Property HasMultiple As Boolean
        Get
            Return Me.Base.HasMultiple
        End Get
    End Property

    '''<summary>
    ''' Returns First item in the collection, or nothing if empty
    '''</summary>
    ReadOnly Property First As [Version]
        Get
            ' The result is always a new wrapper and never Nothing, even when Base.First returns
            ' Nothing for an empty collection. Check HasAny before relying on it.
            Return New [Version](Me.Base.First)
        End Get
    End Property

    '''<summary>
    ''' Returns the final item in the collection, or nothing if collection is empty
    '''</summary>
    ReadOnly Property Last As [Version]
        Get
            ' Like First, this always returns a new wrapper, never Nothing, so an empty collection
            ' cannot be detected from the result alone.
            Return New [Version](Me.Base.Last)
        End Get
    End Property

    ''' <summary>
    ''' Version ID of the first item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property FirstKey As String
        Get
            Return Me.Base.FirstKey
        End Get
    End Property

    ''' <summary>
    ''' Version ID of the final item, or nothing if there are no Items
    ''' </summary>
    ReadOnly Property LastKey As String
        Get
            Return Me.Base.LastKey
        End Get
    End Property

    '''<summary>
    ''' Adds a copy of the version to this collection.  If a (non-Empty) version is already
    ''' in this collection, a KeyAlreadyExistsException is thrown.
    '''</summary>
    ''' <param name="id">ID of the version to add</param>
    ''' <param name="value">Version to add</param>
    ''' <param name="beforeKey">Optional key to insert this item before, or an index to insert this item at</param>
    ''' <param name="afterKey">Optional key to insert this item after, or an index to insert this item at (inclusive)</param>
    ''' <exception cref="ArgumentException">Thrown if the beforeKey or afterKey is specified which would result in a duplicate version being added</exception>
    ''' <remarks>
    ''' The version added is signaled in a PropertyChanged event.
    ''' If an empty version has a given id and a default single version of the same ID is being added to the collection, then the existing one is replacing;
    ''' otherwise it is an exception (an added version is already in this collection).
    ''' </remarks>
    Public Sub Add(id As String, value As [Version], Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        ' A null version is refused before Base sees it. Only value.Base is handed over, with the
        ' position arguments untouched.
        Me.Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub

    '''<summary>
    ''' Removes the specified version from this collection.
    '''</summary>
    ''' <param name="id">ID of version to remove.  A IndexOutOfRange or KeyNotFoundException is thrown if not found</param>
    ''' <exception cref ="KeyNotFoundException">id is not a version key or int index</exception>
    '''<remarks>
    ''' A default version (ID=1000) cannot be removed unless "RemoveAll" is called to make the collection totally empty.
    ''' The version removed is signaled in a PropertyChanged event.
    '''</remarks>
    Public Sub Remove(id As Object)
        ' id is forwarded as Object with no null check, so both key text and a number reach Base
        ' as sent.
        Me.Base.Remove(id)
    End Sub

    '''<summary>
    ''' Wipes out ALL versions.  No EventArgs are raised
    '''</summary>
    ''' <remarks> This is done silently and is purposefully undocumented in the event log</remarks>
    Public Sub RemoveAll()
        ' RemoveAll is the COM-facing name for Base.Clear.
        Me.Base.Clear()
    End Sub

    '''<summary>Removes any extra Base and/or Variant versions</summary>
    Public Sub RemoveExtras()
        Me.Base.RemoveExtras()
    End Sub

    '''<summary>
    ''' Indicates if a version with the given ID exists.  If an int can be converted to an Index, the version at that index is checked; if a string exists, it is assumed to be a key.
    '''</summary>
    ''' <param name="id"> ID of Version to check for existence.  </param>
    ''' <returns>True if it is found, false if not</returns>
    ''' <exception cref="ArgumentOutOfRangeException">Thrown if type Index, which is integer and returns index, does not fall within the range of items in the collection.</exception>
    Public Function Exists(id As Object) As Boolean
        Return Me.Base.Exists(id)
    End Function

    ''' <summary>
    ''' Retrieves the version identifier from the collection when given an integer index into the items.
    ''' </summary>
    ''' <param name="index">Integer index to retrieve at. Can be negative to reference from end (-1=Last item, N=first in this case)</param>
    ''' <returns>Version ID at that index</returns>
    ''' <remarks>
    '''Index must be within the range -N to N-1. A negative "Getter" key results in indexing from the last element; a "Setter" cannot be negative.
    ''' </remarks>
    Public Function KeyFromIndex(index As Integer) As String
        Return Me.Base.KeyFromIndex(index)
    End Function


    '''<summary>Returns the list of versions in the list. For Read-Only access: Returns an array of Versions (in the same order as the Keys)</summary>
    '''<remarks>
    ''' As an Ordered Dictionary, the version containers have a fixed order, so you can access the versions  directly
    ''' by index with the indexer or through GetItemAt or as an array.  
    '''</remarks>
    Public Function Items() As [Version]()
        ' A new array of new wrappers is built on every call, in the same order as Base.Items. An
        ' empty collection yields an empty array, not Nothing.
        Return Me.Base.Items.Select(Function(_Item) New [Version](_Item)).ToArray
    End Function

    ''' <summary>
    ''' Gets the index of the versions with the given id in the versions list, or -1 if not found.
    ''' </summary>
    ''' <param name="id">Version ID of version to find</param>
    ''' <returns>Index of item, or -1 if not found</returns>
    Public Function IndexOf(id As [String]) As Integer
        ' The parameter is String, so a number from a client is searched for as key text, not as a
        ' position.
        Return Me.Base.IndexOfKey(id)
    End Function

    ''' <summary>
    ''' If a version is sloppy and could be indexed with more than one key, and one does not exist, this function finds an equivalent
    ''' match and returns it as a string.  It allows Variant versions different by only the leading characters to match against the core version
    ''' or vice versa (or other intermixing).
    ''' </summary>
    ''' <param name="id">Version ID to find</param>
    ''' <param name="caseSensitive">Optional flag to find it in case-sensitive mode; by default matching is done case-sensitive</param>
    ''' <returns>The matching version key or Nothing if not found</returns>
    ''' <remarks>
    ''' All exact matches are found first; then partials (for example, S01 that matches an S01A... key) is considered for custom versioning.
    ''' This function does not return keys for Base or Variants when the main keys are disallowed.
    ''' </remarks>
    Public Function Find(id As String, Optional caseSensitive As Boolean = True) As String
        ' Matching is case-sensitive unless the caller passes False.
        Return Me.Base.Find(id, caseSensitive)
    End Function

    ''' <summary>
    ''' Deep copies the versions collection so that it can be added to another versions collection.
    ''' All Versions inside are also copied.
    ''' </summary>
    ''' <returns>The copied object</returns>
    ''' <remarks>Do not attempt to add the same collection to another one; add a copy instead.
    ''' </remarks>
    Public Function Copy() As Versions
        Return New Versions(Me.Base.Copy)
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Dispose passes through to the wrapped Analysis.Versions. Other references to
                ' that same collection are then left holding a disposed object.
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
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
