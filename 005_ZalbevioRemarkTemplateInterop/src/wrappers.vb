' Exposes template pages and their ordered collection to COM clients by wrapping Page and Pages
' objects and forwarding nearly every member to the wrapped object. COM callers count positions
' from 1 while the wrapped objects count from 0, so positions are decremented on the way in and
' incremented on the way out. Keys, link-group numbers and counts pass through unchanged. Child
' objects come back as fresh wrappers on every access, so two reads never return the same wrapper
' instance. Free disposes the wrapped object and drops the reference, which WasFreed then reports;
' most other members dereference it directly and so need it alive.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template
Imports Zalbevio.Remark.TemplateInterop.My.Resources

''' <summary>
''' The three GUIDs fix the COM class, interface and events identities that ComClass registers, so
''' registered clients depend on them staying the same.
''' </summary>
<ComClass(OfficePage.ClassId, OfficePage.InterfaceId, OfficePage.EventsId)> Public Class OfficePage

    Public Const ClassId As String = "e2d02fcb-a389-457b-b90d-18a66eb022fc"
    Public Const InterfaceId As String = "97c24617-47ae-4417-ace0-fd867c6a4eb5"
    Public Const EventsId As String = "b6feff0f-bfa2-4ff5-96d5-9acbc84110a4"

    Private _Base As Page

    ''' <summary>
    ''' With no argument the wrapper creates its own empty Page to wrap.
    ''' </summary>
    Public Sub New()
        Me.New(New Page)
    End Sub

    Public Sub New(ByVal page As Page)
        _Base = page
    End Sub

    ''' <summary>
    ''' Hidden from COM; other wrappers such as OfficePages and IDField use it to reach the wrapped
    ''' Page.
    ''' </summary>
    <ComVisible(False)> Public ReadOnly Property Base As Page
        Get
            Return _Base
        End Get
    End Property

    ''' <summary>
    ''' A new wrapper is built on every read, so comparing two results by reference never matches.
    ''' </summary>
    Public ReadOnly Property Attributes As OfficeAttributes
        Get
            Return New OfficeAttributes(_Base.Attributes)
        End Get
    End Property

    Public ReadOnly Property WasFreed As Boolean
        Get
            Return _Base Is Nothing
        End Get
    End Property

    Public ReadOnly Property Pages As OfficePages
        Get
            ' The null-conditional returns Nothing both for a freed page and for a page with no
            ' Pages collection, instead of wrapping Nothing; the Key setter relies on this test.
            If _Base?.Pages Is Nothing Then Return Nothing
            Return New OfficePages(_Base.Pages)
        End Get
    End Property

    Public ReadOnly Property Fields As OfficeFields
        Get
            Return New OfficeFields(_Base.Fields)
        End Get
    End Property

    Public ReadOnly Property TimingMarks As OfficeTimingMarks
        Get
            Return New OfficeTimingMarks(_Base.TimingMarks)
        End Get
    End Property

    Public ReadOnly Property NumTimingMarks As Integer
        Get
            Return _Base.TimingMarks.Count
        End Get
    End Property

    Public Property ImageFile As String
        Get
            Return _Base.ImageFile
        End Get
        Set(ByVal file As String)
            _Base.ImageFile = file
        End Set
    End Property

    Public Property Key As String
        Get
            Return _Base.Key
        End Get
        Set(ByVal value As String)
            ' A page attached to a collection cannot be re-keyed, since OfficePages looks pages up
            ' by these string keys; only a detached page accepts a new key.
            If Me.Pages IsNot Nothing Then Throw New InvalidOperationException(ExceptionCannotUpdateKey)
            _Base.Key = value
        End Set
    End Property

    Public Property Tag As String
        Get
            Return _Base.Tag
        End Get
        Set(ByVal value As String)
            _Base.Tag = value
        End Set
    End Property

    Public Property XDPI As Integer
        Get
            Return _Base.XDPI
        End Get
        Set(ByVal dpi As Integer)
            _Base.XDPI = dpi
        End Set
    End Property

    Public Property YDPI As Integer
        Get
            Return _Base.YDPI
        End Get
        Set(ByVal dpi As Integer)
            _Base.YDPI = dpi
        End Set
    End Property

    Public Property ImageWidth As Integer
        Get
            Return _Base.ImageWidth
        End Get
        Set(ByVal width As Integer)
            _Base.ImageWidth = width
        End Set
    End Property

    Public Property ImageHeight As Integer
        Get
            Return _Base.ImageHeight
        End Get
        Set(ByVal height As Integer)
            _Base.ImageHeight = height
        End Set
    End Property

    Public Property DropOutColor As OfficeTemplate.rooTemplateDropOutColor
        Get
            Return _Base.DropOutColor
        End Get
        Set(ByVal color As OfficeTemplate.rooTemplateDropOutColor)
            _Base.DropOutColor = color
        End Set
    End Property

    Public Property DropOutThreshold As Integer
        Get
            Return _Base.DropOutThreshold
        End Get
        Set(ByVal threshold As Integer)
            _Base.DropOutThreshold = threshold
        End Set
    End Property

    Public Property ColumnWidth As Single
        Get
            Return _Base.ColumnWidth
        End Get
        Set(ByVal width As Single)
            _Base.ColumnWidth = width
        End Set
    End Property

    Public Property WeightedRotate As Integer
        Get
            Return _Base.WeightedRotate
        End Get
        Set(ByVal degrees As Integer)
            _Base.WeightedRotate = degrees
        End Set
    End Property

    Public Property FilledPixels As Integer
        Get
            Return _Base.FilledPixels
        End Get
        Set(ByVal count As Integer)
            _Base.FilledPixels = count
        End Set
    End Property

    Public Function GetTriggerDependencyChain(Optional minDepth As Integer = 1) As String()
        Return _Base.GetTriggerDependencyChain(minDepth).ToArray()
    End Function

    Public Function GetQuestionByID(ByVal id As String) As OfficeQuestion
        Dim Q = _Base.GetQuestion(id)
        If Q IsNot Nothing Then Return New OfficeQuestion(Q)
        Return Nothing
    End Function

    Public Function GetQuestion(ByVal position As Integer, Optional ByRef fieldIndex As Integer = Nothing, Optional ByRef itemIndex As Integer = Nothing) As OfficeQuestion
        ' Converts the 1-based position to 0-based and lets the base report where the question
        ' sits. For example, position 1 goes in as 0, and a base result of field 0, item 2 reaches
        ' the caller as 1 and 3. When no question is found the ByRef indexes are not shifted.
        position -= 1
        Dim Q = _Base.GetQuestion(position, fieldIndex, itemIndex)
        If Q IsNot Nothing Then
            fieldIndex += 1
            itemIndex += 1
            Return New OfficeQuestion(Q)
        End If
        Return Nothing
    End Function

    Public Function GetFieldByID(ByVal id As String) As OfficeField
        Dim F = _Base.GetField(id)
        If F IsNot Nothing Then Return New OfficeField(F)
        Return Nothing
    End Function

    Public Function GetField(ByVal position As Integer, Optional ByRef fieldIndex As Integer = Nothing, Optional ByRef itemIndex As Integer = Nothing) As OfficeField
        ' Same 1-based to 0-based conversion and ByRef adjustment as GetQuestion, but it returns
        ' the field.
        position -= 1
        Dim F = _Base.GetField(position, fieldIndex, itemIndex)
        If F IsNot Nothing Then
            fieldIndex += 1
            itemIndex += 1
            Return New OfficeField(F)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Both flags are forwarded unchanged; OfficePages.Move passes True for both so the re-added
    ''' copy keeps its links and key.
    ''' </summary>
    Public Function Copy(Optional ByVal keepFieldLinks As Boolean = False, Optional ByVal keepKeys As Boolean = False) As OfficePage
        Return New OfficePage(_Base.Copy(keepFieldLinks, keepKeys))
    End Function

    ''' <summary>
    ''' Calling it again after the page is freed does nothing, because _Base is already Nothing.
    ''' </summary>
    Public Sub Free()
        If _Base IsNot Nothing Then
            _Base.Dispose()
            _Base = Nothing
        End If
    End Sub


    Public ReadOnly Property NumFields As Integer
        Get
            Return _Base.FieldCount
        End Get
    End Property

    Public ReadOnly Property NumQuestions As Integer
        Get
            Return _Base.QuestionCount
        End Get
    End Property

    Public ReadOnly Property NumItems As Integer
        Get
            Return _Base.ItemCount()
        End Get
    End Property

    ' Returns the number of GRADED items in this page
    Public ReadOnly Property NumGradedItems As Integer
        Get
            Return _Base.ItemCount(Page.rooItemAttribute.Graded)
        End Get
    End Property

    ' Returns the number of SUBJECTIVE items in this page
    Public ReadOnly Property NumSubjectiveItems As Integer
        Get
            Return _Base.ItemCount(Page.rooItemAttribute.Subjective)
        End Get
    End Property

    ''' <summary>
    ''' The value is handed to the base as its underlying number (None = 0 through Rubric = 6), so
    ''' it keeps its meaning only while this order matches Page.rooItemAttribute.
    ''' </summary>
    Public Enum rooItemAttribute
        None
        Graded
        Subjective
        ExtraCredit
        Tallied
        Required
        Rubric
    End Enum
    Public Function ItemCount(Optional ByVal itemType As rooItemAttribute = rooItemAttribute.None) As Integer
        Return _Base.ItemCount(itemType)
    End Function

    Public Function FieldCount() As Integer
        Return _Base.FieldCount()
    End Function

    Public Function QuestionCount() As Integer
        Return _Base.QuestionCount()
    End Function

    Public Function Questions() As OfficeQuestion()
        Dim qs As List(Of Question) = _Base.Questions()
        ' Wraps each Question in its own OfficeQuestion and keeps the order of the base list.
        Return qs.Select(Function(_Question) New OfficeQuestion(_Question)).ToArray()
    End Function

    Public Function LargestFieldIndex() As Integer
        ' Whatever 0-based index the base returns comes back one higher.
        Return _Base.LargestFieldIndex() + 1            '1-based
    End Function

    Public Function LargestField() As OfficeField
        Return New OfficeField(_Base.LargestField())
    End Function

    Public Function GetItemIndex(ByVal fieldIndex As Integer, Optional returnEnd As Boolean = False) As Integer
        ' For example, field 3 is passed as 2, and a base item index of 7 is returned as 8.
        fieldIndex -= 1             'convert to 0-based
        Dim index = _Base.GetItemIndex(fieldIndex, returnEnd)
        Return index + 1            '1-based
    End Function

    Public Function IDFieldIndex(idType As OfficeTemplate.rooIDType, Optional ByRef questionIndex As Integer = -1) As Integer
        ' When the caller omits questionIndex, -1 is sent to the base, and whatever the base
        ' leaves there is raised by one along with the returned index.
        Dim index = _Base.IDFieldIndex(idType, questionIndex)
        index += 1
        questionIndex += 1
        Return index
    End Function

    Public Function IDField(idType As OfficeTemplate.rooIDType, Optional ByRef question As OfficeQuestion = Nothing) As OfficeField
        ' The null-conditional passes Nothing to the base when no question is given. The ByRef
        ' question argument is only read, never reassigned here.
        Return New OfficeField(_Base.IDField(idType, question?.Base))
    End Function


    Public Function IDCount(Optional idType As OfficeTemplate.rooIDType = OfficeTemplate.rooIDType.Any, Optional visibleOnly As Boolean = False) As Integer
        Return _Base.IDCount(idType, visibleOnly)
    End Function

    Public Function ImageImport(ByVal imageFile As String, Optional pageIndex As Integer = 0) As Boolean
        ' An explicit page 1 becomes 0, and the default of 0 reaches the base as -1.
        pageIndex -= 1      '1 based
        Return _Base.ImageImport(imageFile, pageIndex)
    End Function

    Public Function Align() As Boolean
        Return _Base.Align()
    End Function

    ''' <summary>
    ''' templateBased selects the same result as ReturnTemplateBasedIndex, and both results are
    ''' shifted to 1-based.
    ''' </summary>
    Public Function ReturnIndex(Optional templateBased As Boolean = False) As Integer
        '1-based!
        If templateBased Then Return _Base.ReturnTemplateBasedIndex() + 1
        Return _Base.ReturnIndex() + 1
    End Function

    Public Function ReturnTemplateBasedIndex() As Integer
        Return _Base.ReturnTemplateBasedIndex() + 1    '1-based!
    End Function


    Public Function Link(ByRef fieldKeys As String()) As Integer
        ' The array is copied into a List for the base, so the caller's array is not modified. The
        ' returned link-group number is not shifted, and UnLink, LinkFirst and LinkLast accept it
        ' as is.
        Return _base.Link(fieldKeys.ToList())
    End Function

    Public Function UnLink(ByVal linkGroup As Integer) As Boolean
        Return _Base.UnLink(linkGroup)
    End Function

    Public Function LinkFirst(ByVal linkGroup As Integer) As Integer
        Return _base.LinkFirst(linkGroup) + 1           '1 based
    End Function

    Public Function LinkLast(ByVal linkGroup As Integer) As Integer
        Return _base.LinkLast(linkGroup) + 1            '1-based
    End Function

    Public Function LinkNext(ByVal fieldIndex As Integer) As Integer
        ' For example, field 3 goes in as 2; if the base answers 3, the caller gets 4.
        fieldIndex -= 1                                 'switch to 0 based
        Return _base.LinkNext(fieldIndex) + 1           '1-based
    End Function

    Public Function LinkPrevious(ByVal fieldIndex As Integer) As Integer
        fieldIndex -= 1                                 'switch to 0 based
        Return _base.LinkPrevious(fieldIndex) + 1       '1-based
    End Function
End Class


''' <summary>
''' Wraps a Pages collection for COM. Members take either a string key or a 1-based position, and
''' numeric ids are converted to 0-based before they reach the collection.
''' </summary>
<ComClass(OfficePages.ClassId, OfficePages.InterfaceId, OfficePages.EventsId)> Public Class OfficePages
    Public Const ClassId As String = "a56e9d05-d8e1-4a2d-84ae-6bf58c877190"
    Public Const InterfaceId As String = "d73ae419-8c2b-4f5d-b7ca-22abb06bb7c0"
    Public Const EventsId As String = "de7ee73b-ba81-4667-b752-8b564356eaa3"
    Private _Base As Pages

    Public Sub New()
        Me.New(New Pages())
    End Sub

    Public Sub New(ByVal pages As Pages)
        _Base = pages
    End Sub

    <ComVisible(False)> Public ReadOnly Property Base As Pages
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property WasFreed As Boolean
        Get
            Return _Base Is Nothing
        End Get
    End Property

    Public ReadOnly Property Template As OfficeTemplate
        Get
            If _Base?.Template Is Nothing Then Return Nothing
            Return New OfficeTemplate(_Base.Template)
        End Get
    End Property

    ''' <summary>
    ''' The id is untyped: IsIdNumeric decides whether it is a position, which is decremented, or a
    ''' key, which is passed through. For example, Item(1) reads _Base(0), while Item("k") looks up
    ''' key "k". The setter stores the wrapped Page itself, not a copy.
    ''' </summary>
    Public Default Property Item(ByVal id) As OfficePage
        Get
            If IsIdNumeric(id) Then id = id - 1
            Return New OfficePage(_Base(id))
        End Get
        Set(ByVal value As OfficePage)
            If IsIdNumeric(id) Then id = id - 1
            _Base(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            ' The cast exposes the collection as an ordered dictionary of string keys to pages, so
            ' LINQ Any can test it for emptiness.
            Return CType(_Base, Open.Collections.OrderedDictionary(Of String, Page)).Any()
        End Get
    End Property

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.HasMultiple()
        End Get
    End Property

    Public ReadOnly Property First As OfficePage
        Get
            Return New OfficePage(_Base.First())
        End Get
    End Property

    Public ReadOnly Property Last As OfficePage
        Get
            Return New OfficePage(_Base.Last())
        End Get
    End Property

    Public ReadOnly Property FirstKey As String
        Get
            Return _Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey As String
        Get
            Return _Base.LastKey
        End Get
    End Property

    Public Sub Free()
        If _Base IsNot Nothing Then
            _Base.Dispose()
            _Base = Nothing
        End If
    End Sub

    Public Sub Insert(ByVal index As Integer, ByVal page As OfficePage)
        index -= 1      '1 Based Input
        ' The 1-based index is turned into the key of the page currently in that slot, which is
        ' then used as the beforeKey anchor. For example, Insert(2, p) anchors before the page at
        ' 0-based 1, so p ends up at position 2.
        Add(page, _Base.KeyFromIndex(index))
    End Sub

    Public Sub Add(ByVal page As OfficePage, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        'see also OfficeFields.Add if you change this one!
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then beforeKey = beforeKey - 1      '1 based input
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then afterKey = afterKey - 1          '1 based input
        ' A blank or duplicate key is replaced with a new GUID string so each key stays unique.
        ' Assigning the key goes through OfficePage.Key, which throws if the page is already
        ' attached to a collection.
        If String.IsNullOrWhiteSpace(page.Key) OrElse Exists(page.Key) Then page.Key = Guid.NewGuid().ToString()         'generate a key for the page
        _Base.Add(page.Base, beforeKey, afterKey)
    End Sub

    ' Removes the page identified by the specified id from the collection.
    Public Sub Remove(ByVal id)
        If IsIdNumeric(id) Then id = id - 1      '1 based input
        _Base.Remove(id)
    End Sub


    Public Sub RemoveAll()
        _Base.Clear()
    End Sub

    Public Function Exists(ByVal id) As Boolean
        If IsIdNumeric(id) Then id = id - 1      '1 based input
        Return _Base.Exists(id)
    End Function

    Public Function KeyFromIndex(ByVal index As Integer) As String
        index = index - 1             '1 Based Input
        Return _Base.KeyFromIndex(index)
    End Function


    Public Function Items() As OfficePage()
        Dim pgs As List(Of Page) = _Base.Values
        Return pgs.Select(Function(_Page) New OfficePage(_Page)).ToArray()
    End Function

    Public ReadOnly Property Keys As ArrayList
        Get
            ' Returns a snapshot copy, so later adds or removes do not change the returned list.
            Return New ArrayList(CType(_Base.Keys, System.Collections.ICollection))
        End Get
    End Property

    Public Function IndexOf(ByVal id As String) As Integer
        Return _Base.IndexOf(id) + 1            '1 Based Output
    End Function

    Public Function IndexOfValue(ByVal value As OfficePage) As Integer
        ' Compares the wrapped Page objects rather than the wrappers, so any wrapper around the
        ' same page is found.
        Return _Base.Values.IndexOf(value.Base) + 1
    End Function

    Public Function Move(ByVal id, Optional ByVal beforeKey = Nothing, Optional ByVal afterKey = Nothing) As Boolean
        ' At least one anchor is required, and each anchor or id that does not exist raises
        ' ArgumentException before anything changes.
        If beforeKey Is Nothing AndAlso afterKey Is Nothing Then Throw (New ArgumentException())
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then beforeKey = beforeKey - 1    '1 based input
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then afterKey = afterKey - 1       '1 based input
        ' Anchors are resolved to keys before the removal below, because removing a page shifts
        ' every later position, and a numeric anchor would then point at a different page. For
        ' example, Move(1, 3) anchors on the key of the third page and still lands the page just
        ' before it.
        If beforeKey IsNot Nothing Then
            If Not _Base.Exists(beforeKey) Then Throw New ArgumentException()
            beforeKey = _Base.GetID(beforeKey)
        End If
        If afterKey IsNot Nothing Then
            If Not _Base.Exists(afterKey) Then Throw New ArgumentException()
            afterKey = _Base.GetID(afterKey)
        End If
        If IsIdNumeric(id) Then id = id - 1                 '1 based input
        If Not _Base.Exists(id) Then Throw (New ArgumentException())
        id = _Base.GetID(id)
        ' The page is re-added as a copy that keeps its links and key, so Add does not generate a
        ' new key. A wrapper the caller obtained earlier still wraps the removed original.
        Dim f As OfficePage = Me.Item(id).Copy(True, True)
        Me.Remove(id)
        Me.Add(f, beforeKey, afterKey)
        Return True
    End Function
End Class
