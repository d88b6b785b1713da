' Models one page of a form: its image file on disk, the image's resolution and size, drop-out
' settings, and a lazily created collection of fields whose questions the page counts, filters and
' locates by a flattened position. The page reaches its parent Pages only by raising GetParent,
' and answers its own fields' GetParent request with itself, so the key, index, link and
' template-dependent methods need the page to be attached. ImageImport writes a temporary PNG and
' fills XDPI, YDPI, ImageWidth and ImageHeight, which Register and Align then read. The page owns
' its image file: importing replaces and deletes the old one, Copy duplicates it, and Dispose
' deletes it.
Imports Zalbevio.Remark.Image

Public Class Page
    Inherits ItemBase
#Region "Events"

    ''' <summary>
    ''' Raised to ask the owning Pages collection to supply itself through the ByRef argument; with
    ''' no handler attached the argument stays Nothing.
    ''' </summary>
    Friend Event GetParent(ByRef parent As Pages)

#End Region

#Region "Constructors"

#End Region

#Region "Fields"

    ''' <summary>
    ''' Declared WithEvents so that _Fields_GetParent answers the collection's GetParent requests
    ''' with this page, including when Copy assigns the field directly.
    ''' </summary>
    Private WithEvents _Fields As Fields = Nothing
    Private _TimingMarks As TimingMarks = Nothing
    Private _ImageFile As String = String.Empty
    Private _Tag As String = String.Empty
    Private _XDPI As Integer
    Private _YDPI As Integer
    Private _ImageWidth As Integer
    Private _ImageHeight As Integer
    Private _DropOutColor As Template.DropOutColor = Zalbevio.Remark.Template.DropOutColor.None
    ''' <summary>
    ''' Passed with DropOutColor to image.DropOut during an office-type import.
    ''' </summary>
    Private _DropOutThreshold As Integer = rooPageDefaultDropOutThreshold
    Private _ColumnWidth As Single = 0.167 '12/13/2011
    Private _WeightedRotate As Integer = -1 '11/3  3rd CT Base Diff -1 is "auto-detect"; any other value is the weighted rotation to use
    ''' <summary>
    ''' ImageImport resets this to -1, and Copy carries it over unchanged.
    ''' </summary>
    Private _FilledPixels As Integer = -1 'By default, we don't know this number
    Private disposed As Boolean = False

#End Region

#Region "Properties"

    Public ReadOnly Property Pages() As Pages
        Get
            ' Stays Nothing unless a handler fills it, so a detached page reports no parent.
            Dim _Pages As Pages = Nothing
            RaiseEvent GetParent(_Pages)
            Return _Pages
        End Get
    End Property

    Public ReadOnly Property Fields() As Fields
        Get
            ' Created on first access, so callers never see Nothing here; Dispose sets the backing
            ' field back to Nothing.
            If _Fields Is Nothing Then _Fields = New Fields
            Return _Fields
        End Get
    End Property

    Public ReadOnly Property TimingMarks() As TimingMarks
        Get
            If _TimingMarks Is Nothing Then _TimingMarks = New TimingMarks
            Return _TimingMarks
        End Get
    End Property

    Public Property ImageFile() As String
        Get
            Return _ImageFile
        End Get
        Set(ByVal value As String)
            _ImageFile = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base Key so the setter can refuse changes once the page belongs to a Pages
    ''' collection, whose lookups (see ReturnIndex) go by this key.
    ''' </summary>
    Public Shadows Property Key() As String
        Get
            Return MyBase.Key
        End Get
        Set(ByVal value As String)
            ' Pages raises GetParent, so this check is true only while an owner answers that
            ' event.
            If Not Pages Is Nothing Then
                Throw New InvalidOperationException(My.Resources.ExceptionCannotUpdateKey)
            Else
                MyBase.Key = value
            End If
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
        End Set
    End Property

    Public Property XDPI() As Integer
        Get
            Return _XDPI
        End Get
        Set(ByVal value As Integer)
            _XDPI = value
        End Set
    End Property

    Public Property YDPI() As Integer
        Get
            Return _YDPI
        End Get
        Set(ByVal value As Integer)
            _YDPI = value
        End Set
    End Property

    Public Property ImageWidth() As Integer
        Get
            Return _ImageWidth
        End Get
        Set(ByVal value As Integer)
            _ImageWidth = value
        End Set
    End Property

    Public Property ImageHeight() As Integer
        Get
            Return _ImageHeight
        End Get
        Set(ByVal value As Integer)
            _ImageHeight = value
        End Set
    End Property

    Public Property DropOutColor() As Template.DropOutColor
        Get
            Return _DropOutColor
        End Get
        Set(ByVal value As Template.DropOutColor)
            _DropOutColor = value
        End Set
    End Property

    'Used with DropOutColor only. Used to determine how strict or loose we are at throwing out colors. The lower the number, the more colors we 
    '   pick-up. A value of 20 worked well for a form which used red as its background.
    Public Property DropOutThreshold() As Integer
        Get
            Return _DropOutThreshold
        End Get
        Set(ByVal value As Integer)
            _DropOutThreshold = value
        End Set
    End Property

    '08/25/2011
    'Used with DropOutColor only. Stores the width of the columns to produce from the 1 image file
    Public Property ColumnWidth() As Single
        Get
            Return _ColumnWidth
        End Get
        Set(ByVal value As Single)
            _ColumnWidth = value
        End Set
    End Property

    '11/3  3rd CT Base Diff
    Public Property WeightedRotate() As Integer
        Get
            Return _WeightedRotate
        End Get
        Set(ByVal value As Integer)
            _WeightedRotate = value
        End Set
    End Property

	Public Property FilledPixels() As Integer
		Get
			Return _FilledPixels
		End Get
		Set(ByVal value As Integer)
			_FilledPixels = value
		End Set
	End Property

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Selects the question test applied by ItemCount; None counts every eligible question.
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

#End Region

#Region "Methods"

    ''' <summary>
    ''' Only a duplex template has back sides. There, even zero-based indexes are fronts: index 0
    ''' gives (0+1) Mod 2 = 1, a front, and index 1 gives 0, a back.
    ''' </summary>
    Public Function IsFront() As Boolean
        Dim _Template As Template = Utilities.GetTemplate(Me, True)
        If _Template Is Nothing Then
            Return True
        ElseIf _Template.Duplex = False Then
            Return True
        Else
            Return ((ReturnIndex() + 1) Mod 2) = 1
        End If
    End Function

    ''' <summary>
    ''' Mirrors IsFront. With no template, or a template that is not duplex, every page is a front,
    ''' so this returns False.
    ''' </summary>
    Public Function IsBack() As Boolean
        Dim _Template As Template = Utilities.GetTemplate(Me, True)
        If _Template Is Nothing Then
            Return False
        ElseIf _Template.Duplex = False Then
            Return False
        Else
            Return ((ReturnIndex() + 1) Mod 2) = 0
        End If
    End Function

    ''' <summary>
    ''' Builds a detached duplicate of this page. With keepKeys False the copy gets a fresh GUID
    ''' key, which the Key setter accepts because the new page has no owner yet.
    ''' </summary>
    Public Function Copy(Optional ByVal keepFieldLinks As Boolean = False, Optional ByVal keepKeys As Boolean = False) As Page

        Dim _Page As New Page With {
            .ColumnWidth = ColumnWidth, '08/25/2011
            .DropOutColor = DropOutColor,
            .DropOutThreshold = DropOutThreshold,
            ._Fields = Fields.Copy(keepFieldLinks, keepKeys),
            .FilledPixels = FilledPixels,
            .ImageFile = ImageFile,
            .ImageHeight = ImageHeight,
            .ImageWidth = ImageWidth,
            .Key = If(keepKeys, Key, Guid.NewGuid.ToString),
            .Tag = Tag,
            .WeightedRotate = WeightedRotate,
            .XDPI = XDPI,
            .YDPI = YDPI
        }
        ' Attributes are copied into the new page's own collection instead of being shared.
        _Page.Attributes.AddRange(Attributes.Copy())

        ' Dispose and ImageImport delete ImageFile, so the copy gets its own temporary file.
        ' Otherwise deleting one page's image would remove the other's.
        If IO.File.Exists(_ImageFile) Then
            Dim tempFile As String = IO.Path.GetTempFileName
            IO.File.Copy(_ImageFile, tempFile, True)
            _Page.ImageFile = tempFile
        End If

        Return _Page

    End Function

    ''' <summary>
    ''' Counts questions only in fields that lead a link group, and skips ID questions unless IDAdd
    ''' is set. The switch then applies the test for the requested attribute.
    ''' </summary>
    Public Function ItemCount(Optional ByVal itemType As rooItemAttribute = rooItemAttribute.None) As Integer

        Dim _Count As Integer = 0

        'Loop through our fields
        For Each _Field As Field In Fields.Values
            'Only count the questions of the group leader.
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                'Loop through our questions
                For Each _Question As Question In _Field.Questions.Values
                    'Only count the group leader, or if we are an ad-hoc respondent (IDAdd)
                    If _Question.IDType = Template.IDType.None OrElse _Question.IDAdd Then
                        Select Case itemType
                            Case rooItemAttribute.None
                                _Count += 1
                            Case rooItemAttribute.Graded
                                If _Question.IsGradedObjective Then _Count += 1
                            Case rooItemAttribute.Subjective
                                If _Question.IsGradedSubjective Then _Count += 1
                            Case rooItemAttribute.Rubric
                                If _Question.IsGradedRubric Then _Count += 1
                            Case rooItemAttribute.ExtraCredit
                                If _Question.IsExtraCredit Then _Count += 1
                            Case rooItemAttribute.Tallied
                                If _Question.IsTallied Then _Count += 1
                            Case rooItemAttribute.Required
                                If _Question.Required Then _Count += 1
                        End Select
                    End If
                Next
            End If
        Next

        Return _Count

    End Function

    ''' <summary>
    ''' Finds the OMR field with the most marks. The strict &gt; keeps the first field on a tie: for
    ''' mark counts 1, 5, 5 it returns index 1. Fields of other recognition types are ignored.
    ''' </summary>
    Public Function LargestFieldIndex() As Integer

        Dim _MarkCount As Integer, _MarkIndex As Integer
        For Index As Integer = 0 To Fields.Count - 1
            Select Case Fields.Item(Index).RecognitionType
                Case Template.RecognitionType.OMR
                    Dim markCount As Integer = DirectCast(Fields.Item(Index), OMRField).NumMarks
                    If markCount > _MarkCount Then
                        _MarkIndex = Index
                        _MarkCount = markCount
                    End If
            End Select
        Next
        ' A winner with one mark or fewer, or no OMR field at all, yields -1 instead of the
        ' initial 0.
        If _MarkCount <= 1 Then _MarkIndex = -1

        Return _MarkIndex

    End Function

    ''' <summary>
    ''' Looks up the index once and relies on Fields.Exists to reject the -1 sentinel from
    ''' LargestFieldIndex.
    ''' </summary>
    Public Function LargestField() As Field

        'Set intiailly to our "find" method. If this returns nothing, our field does not 
        'exist. This will avoid possible multiple lookups...
        Dim fieldIndex As Integer = LargestFieldIndex()
        If Fields.Exists(fieldIndex) Then
            LargestField = Fields.Item(fieldIndex)
        Else
            LargestField = Nothing
        End If

    End Function

    ''' <summary>
    ''' Compares keys ordinally without regard to case, and searches only the questions of
    ''' link-group leader fields, because it goes through Questions. The first match in field order
    ''' wins.
    ''' </summary>
    Public Function GetQuestion(ByVal id As String) As Question

        'First check our scan data to see if our custom fields ID exists
        Dim _Query As List(Of Question) = Questions(Function(_Question As Question) _
                                        String.Equals(_Question.Key, id, StringComparison.OrdinalIgnoreCase))
        If Not _Query.Any() Then
            Return Nothing
        Else
            Return _Query.First
        End If

    End Function

    ''' <summary>
    ''' Maps a flattened item position to its field by finding the question at that position and
    ''' returning the field that owns its question collection.
    ''' </summary>
    Public Function GetField(ByVal position As Integer) As Field
        Dim fieldIndex As Integer = Nothing, itemIndex As Integer = Nothing
        Return GetField(position, fieldIndex, itemIndex)
    End Function

    Public Function GetField(ByVal position As Integer, ByRef fieldIndex As Integer) As Field
        Dim itemIndex As Integer = Nothing
        Return GetField(position, fieldIndex, itemIndex)
    End Function

    ''' <summary>
    ''' Returns Nothing when the position finds no question, so the ByRef indexes are only
    ''' meaningful when a field is returned.
    ''' </summary>
    Public Function GetField(ByVal position As Integer, ByRef fieldIndex As Integer, ByRef itemIndex As Integer) As Field

        Dim _Question As Question = GetQuestion(position, fieldIndex, itemIndex)
        If _Question Is Nothing Then Return Nothing
        Return _Question.Questions.Field

    End Function

    Public Function GetQuestion(ByVal position As Integer) As Question
        Dim fieldIndex As Integer = Nothing, itemIndex As Integer = Nothing
        Return GetQuestion(position, fieldIndex, itemIndex)
    End Function

    Public Function GetQuestion(ByVal position As Integer, ByRef fieldIndex As Integer) As Question
        Dim itemIndex As Integer = Nothing
        Return GetQuestion(position, fieldIndex, itemIndex)
    End Function

    ''' <summary>
    ''' Walks the leader fields and keeps a running total of ItemCount(False) until the position
    ''' falls inside one field. Negative positions, or positions past the total, return Nothing and
    ''' leave the ByRef indexes untouched. The default position of Nothing is 0, the first item.
    ''' </summary>
    Public Function GetQuestion(Optional ByVal position As Integer = Nothing, _
                                Optional ByRef fieldIndex As Integer = Nothing, _
                                Optional ByRef itemIndex As Integer = Nothing) As Question

        'If our position is not invalid, count through the questions to find the field and item index
        If position >= 0 Then

            'Loop through our fields
            Dim runningCount As Integer
            For Each _Field As Field In Fields.Values
                'Only count the questions of the group leader.
                If _Field.IsSubsequentPartOfLinkGroup = False Then

                    ' Subsequent members of a link group add nothing here, so positions count only
                    ' the items each leader reports.
                    runningCount += _Field.ItemCount(False)

                    'Our invalid value, if nested, is the last index. Use our nested field to calculate this number
                    If position < runningCount Then

                        ' fieldIndex is the field's index in the full Fields collection, linked
                        ' followers included, not its rank among leaders.
                        fieldIndex = _Field.ReturnIndex
                        ' Subtracts the field's starting offset. With leader counts 3 and 4,
                        ' position 5 gives a running total of 7, so itemIndex = 5 - (7 - 4) = 2.
                        itemIndex = position - (runningCount - _Field.ItemCount(False))

                        Return _Field.Questions.Item(itemIndex)

                    End If

                End If
            Next

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Gathers the keys of leader fields whose TriggerDepth is at least minDepth, then orders them
    ''' from shallowest to deepest depth.
    ''' </summary>
    Public Function GetTriggerDependencyChain(Optional ByVal minDepth As Integer = 1) As List(Of String)

        'Build a dictionary
        Dim depths As New Dictionary(Of String, Integer)
        For Each _Field As Field In Fields.Values
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                Dim depth As Integer = _Field.TriggerDepth
                ' Dictionary.Add throws if two leader fields share a key.
                If depth >= minDepth Then depths.Add(_Field.Key, depth)
            End If
        Next

        Return (From _KV As KeyValuePair(Of String, Integer) In depths _
                Order By _KV.Value Ascending _
                Select _KV.Key).ToList

    End Function

    ''' <summary>
    ''' Converts a field index into a zero-based flat item index. The sum starts at -1 and adds
    ''' ItemCount(False) for every preceding field, linked followers included.
    ''' </summary>
    Public Function GetItemIndex(ByVal fieldIndex As Integer, ByVal returnEnd As Boolean) As Integer

        Dim actualIndex As Integer = -1

        'Throw an error if the index is invalid
        If Not Fields.Exists(fieldIndex) Then
            Throw New ArgumentException(My.Resources.ExceptionInvalidFieldIndex)
        End If

        'Need to subtract one from fieldIndex because for loop is non-inclusive of the fieldIndex
        For Index As Integer = 0 To fieldIndex - 1
            actualIndex += Fields.Item(Index).ItemCount(False)
        Next

        'The largest mark count (+/- 1)...
        If returnEnd = False Then
            ' In VB, CInt(True) is -1, so Math.Abs turns a non-empty field into +1. With preceding
            ' counts 3 and 2 and a field of 4, the sum is -1 + 5 = 4. This line then gives 5, the
            ' field's first item.
            actualIndex += Math.Abs(CInt(Fields.Item(fieldIndex).ItemCount(False) > 0))
        Else
            ' Same example with returnEnd True: 4 + 4 = 8, the field's last item. An empty field
            ' returns the last item of the fields before it.
            actualIndex += Fields.Item(fieldIndex).ItemCount(False)
        End If

        'Return our position
        Return actualIndex

    End Function

    ''' <summary>
    ''' Returns the field index of the first readable field holding a question of the given ID type,
    ''' in field order, and reports that question's index through questionIndex. Both come back as
    ''' -1 when nothing matches.
    ''' </summary>
    Public Function IDFieldIndex(ByVal idType As Template.IDType, Optional ByRef questionIndex As Integer = -1) As Integer

        For Each _Field As Field In Fields.Values
            If _Field.Read = True Then
                For Each _Question As Question In _Field.Questions.Values
                    If _Question.IDType = idType Then
                        questionIndex = _Question.ReturnIndex
                        Return _Field.ReturnIndex
                    End If
                Next
            End If
        Next

        questionIndex = -1
        Return -1

    End Function

    Public Function IDField(ByVal idType As Template.IDType, Optional ByRef question As Question = Nothing) As Field

        ' Cleared first so a caller never keeps a stale question when no ID field is found.
        question = Nothing

        Dim questionIndex As Integer
        Dim fieldIndex As Integer = IDFieldIndex(idType, questionIndex)
        If Fields.Exists(fieldIndex) Then
            ' The question is set only if its index is still valid in that field, so a field can
            ' be returned with question left as Nothing.
            If Fields.Item(fieldIndex).Questions.Exists(questionIndex) Then question = Fields.Item(fieldIndex).Questions.Item(questionIndex)
            Return Fields.Item(fieldIndex)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The default idType of Nothing is the enum's zero value. Asking for Any returns 0 at once,
    ''' before any field is asked.
    ''' </summary>
    Public Function IDCount(Optional ByVal idType As Template.IDType = Nothing, Optional ByVal visibleOnly As Boolean = False) As Integer

        If idType = Template.IDType.Any Then Return 0

        Dim _Count As Integer
        For Each _Field As Field In Fields.Values
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                _Count += _Field.IDCount(idType, visibleOnly)
            End If
        Next

        Return _Count

    End Function

    Public Function FieldCount() As Integer
        Return Fields.Count
    End Function

    ''' <summary>
    ''' Applies the predicate to every field, linked followers included, unlike the question counts
    ''' below.
    ''' </summary>
    Public Function FieldCount(ByVal match As Func(Of Field, Boolean)) As Integer
        Return (From _Field As Field In Fields.Values Where match(_Field)).Count
    End Function

    ''' <summary>
    ''' Counts every question of the leader fields, without the ID filtering that ItemCount applies.
    ''' </summary>
    Public Function QuestionCount() As Integer

        Dim _Count As Integer
        For Each _Field As Field In Fields.Values
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                _Count += _Field.Questions.Count
            End If
        Next
        Return _Count

    End Function

    Public Function QuestionCount(ByVal match As Func(Of Question, Boolean)) As Integer

        Dim _Count As Integer
        For Each _Field As Field In Fields.Values
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                _Count += (From _Question As Question In _Field.Questions.Values Where match(_Question)).Count
            End If
        Next
        Return _Count

    End Function

    ''' <summary>
    ''' fieldMatch is applied before the leader check, so a follower that passes the predicate is
    ''' still skipped.
    ''' </summary>
    Public Function QuestionCount(ByVal fieldMatch As Func(Of Field, Boolean), ByVal questionMatch As Func(Of Question, Boolean)) As Integer

        Dim _Count As Integer
        For Each _Field As Field In (From f As Field In Fields.Values Where fieldMatch(f))
            If _Field.IsSubsequentPartOfLinkGroup = False Then
                _Count += (From _Question As Question In _Field.Questions.Values Where questionMatch(_Question)).Count
            End If
        Next
        Return _Count

    End Function

    Public Function Questions() As List(Of Question)
        Return Questions(Nothing, Nothing)
    End Function

    Public Function Questions(ByVal questionMatch As Func(Of Question, Boolean)) As List(Of Question)
        Return Questions(Nothing, questionMatch)
    End Function

    ''' <summary>
    ''' Null predicates are replaced by non-null tests, so the parameterless overloads return every
    ''' question of every leader field, in collection order.
    ''' </summary>
    Public Function Questions(ByVal fieldMatch As Func(Of Field, Boolean), ByVal questionMatch As Func(Of Question, Boolean)) As List(Of Question)

        Dim _Questions As New List(Of Question)

        If fieldMatch Is Nothing Then fieldMatch = Function(_Field) Not _Field Is Nothing
        If questionMatch Is Nothing Then questionMatch = Function(_Question) Not _Question Is Nothing
        For Each _Item As KeyValuePair(Of String, Field) In Fields
            ' A field that fails fieldMatch becomes Nothing and is skipped along with linked
            ' followers; questions are filtered the same way below.
            Dim _Field As Field = If(fieldMatch(_Item.Value), _Item.Value, Nothing)
            If Not _Field Is Nothing AndAlso Not _Field.IsSubsequentPartOfLinkGroup Then
                For Each _SubItem As KeyValuePair(Of String, Question) In _Field.Questions
                    Dim _Question As Question = If(questionMatch(_SubItem.Value), _SubItem.Value, Nothing)
                    If Not _Question Is Nothing Then
                        _Questions.Add(_Question)
                    End If
                Next
            End If
        Next

        Return _Questions

    End Function

    ''' <summary>
    ''' Imports the first page (index 0) of the file.
    ''' </summary>
    Public Function ImageImport(ByVal imageFile As String) As Boolean
        Return ImageImport(imageFile, 0)
    End Function

    ''' <summary>
    ''' True only when every OMR field and every image field reports itself registered. Other
    ''' recognition types are not checked, and a page with no fields counts as registered.
    ''' </summary>
    Public Function IsRegistered() As Boolean

        For Each _Field As Field In Fields.Values
            Select Case _Field.RecognitionType
                Case Template.RecognitionType.OMR
                    If DirectCast(_Field, OMRField).IsRegistered = False Then Return False
                Case Template.RecognitionType.Image
                    If DirectCast(_Field, ImageField).IsRegistered = False Then Return False
            End Select
        Next

        Return True

    End Function

    ''' <summary>
    ''' Loads the page image into the native library under a lock and registers each OMR field and
    ''' each auto-detecting image field against it. Registration stops at the first field whose call
    ''' returns non-zero, reports that field's index and returns False.
    ''' </summary>
    Public Function Register(Optional ByRef indexOfFieldThatFailedToRegister As Integer = -1) As Boolean

        'Create a black and white image to register against
        Dim _SourceImage As String = String.Empty
        With Me
            ' With a drop-out colour set, registration runs against a black-and-white conversion
            ' instead of the stored image.
            If .DropOutColor <> Template.DropOutColor.None Then _SourceImage = Utilities.ConvertToBW(Me)
        End With

        'Lock our image
        SyncLock Template.ImageLock

            'Initialize our image. Pick our source image based on the existence of our black and white image
            Dim _DeleteSourceImage As Boolean

            Try

                ' If there was no conversion the path is empty, so File.Exists is false and the
                ' original image is used; only a converted file is marked for deletion.
                If Not IO.File.Exists(_SourceImage) Then
                    _SourceImage = Me.ImageFile
                Else
                    _DeleteSourceImage = True
                End If
                ' CShort throws OverflowException for any DPI or size above 32767, before the load
                ' is attempted.
                If Not Utilities.LoadImage(_SourceImage, CShort(Me.XDPI), CShort(Me.YDPI), CShort(Me.ImageWidth), CShort(Me.ImageHeight)) Then
                    Throw New Exception("Failed to load image for registration.")
                End If

                For Each _Field As Field In Fields.Values

                    Select Case _Field.RecognitionType

                        Case Template.RecognitionType.Image

                            Dim _ImageField As ImageField = DirectCast(_Field, ImageField)
                            If _ImageField.AutoDetect AndAlso (Utilities.RegisterImage(_ImageField) <> 0) Then
                                indexOfFieldThatFailedToRegister = _Field.ReturnIndex
                                Return False
                            End If

                        Case Template.RecognitionType.OMR

                            Dim _OMRField As OMRField = DirectCast(_Field, OMRField)
                            If Utilities.RegisterOMR(_OMRField, True) <> 0 Then
                                indexOfFieldThatFailedToRegister = _Field.ReturnIndex
                                Return False
                            End If

                        ' Barcode, OCR and ICR fields need no registration and are left as they
                        ' are.
                        Case Template.RecognitionType.Barcode
                        Case Template.RecognitionType.OCR
                        Case Template.RecognitionType.ICR
                    End Select

                Next

            Finally
                'Release our loaded image
                Externs.CUnloadImage()
                'Delete our source image
                If _DeleteSourceImage AndAlso IO.File.Exists(_SourceImage) Then IO.File.Delete(_SourceImage)
            End Try

        End SyncLock

        ' The Finally block has already run, even for the early Return False paths, so the native
        ' image is unloaded and any converted file removed.
        Return True

    End Function

#End Region

#Region "Image Methods"

    ''' <summary>
    ''' Opens the target file for writing with no sharing, and Using closes the stream after the
    ''' stream overload has written to it.
    ''' </summary>
    Public Function ImageExport(ByVal imageFile As String, ByVal imageFileType As Image.ImageFileType) As Boolean

        'Wrap
        Using FS As New System.IO.FileStream(imageFile, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)
            Return ImageExport(FS, imageFileType)
        End Using

    End Function

    ''' <summary>
    ''' Requires the owning template to be authenticated, then loads ImageFile into an image
    ''' collection and saves it to the stream in the requested format. A missing image file raises
    ''' ResourceNotFoundException.
    ''' </summary>
    Public Function ImageExport(ByVal imageStream As System.IO.Stream, ByVal imageFileType As Image.ImageFileType) As Boolean

        'Are we authenticated?
        If Not Utilities.GetTemplate(Pages, True).Authenticated Then
            Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
        End If

        SyncLock Utilities._ImageLock

            'Open our image library
            Using _ImageCollection As New Zalbevio.Remark.Image.ImageCollection("YOUR_LICENSE_ID", "YOUR_LICENSE_KEY")
                With Me
                    If Not IO.File.Exists(.ImageFile) Then Throw New Cloud.Common.Exceptions.ResourceNotFoundException(.ImageFile)
                    _ImageCollection.Load(.ImageFile)
                    Return _ImageCollection.Save(imageStream, imageFileType)
                End With
            End Using
        End SyncLock

    End Function

    ''' <summary>
    ''' Loads the requested zero-based page from the file under the image lock and hands the
    ''' collection to the Friend overload. Error messages show pageIndex + 1 so users see one-based
    ''' page numbers.
    ''' </summary>
    Public Function ImageImport(ByVal imageFile As String, ByVal pageIndex As Integer) As Boolean

        'Are we authenticated?
        If Not Utilities.GetTemplate(Pages, True).Authenticated Then
            Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
        End If

        SyncLock Utilities._ImageLock

            'Open our image library
            Using _ImageCollection As New Zalbevio.Remark.Image.ImageCollection("YOUR_LICENSE_ID", "YOUR_LICENSE_KEY")
                With _ImageCollection
                    If .Load(imageFile, pageIndex) Then
                        ' A load can succeed yet hold fewer pages than asked for, so the page
                        ' count is checked separately.
                        If .PageCount > pageIndex Then
                            Return ImageImport(_ImageCollection)
                        Else
                            Throw New Exception(String.Format(System.Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionImageImportPageNotFound, imageFile, .PageCount, pageIndex + 1))
                        End If
                    Else
                        Throw New Exception(String.Format(System.Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionImageImportLoadFailed, imageFile, pageIndex + 1))
                    End If
                End With
            End Using
        End SyncLock

    End Function

    ''' <summary>
    ''' Stores the collection's current page as this page's image, converting colour or grayscale
    ''' scans to 1-bit first when the template reads office documents.
    ''' </summary>
    Friend Function ImageImport(ByVal image As Image.ImageCollection) As Boolean

        'Are we authenticated?
        If Not Utilities.GetTemplate(Pages, True).Authenticated Then
            Throw New InvalidOperationException(My.Resources.ExceptionNotAuthenticated)
        End If

        'Deal with 1-bit office vs. 8-bit business documents
        If Me.Pages.Template.Type = Template.ReadType.Office AndAlso image.BitDepth > 1 Then

            'Attempt to analyze our image to dropout color
            With Me
                ' Drop-out runs before binarization so the chosen colour is removed while colour
                ' information still exists.
                If .DropOutColor > 0 Then image.DropOut(.DropOutColor, .DropOutThreshold)
            End With

            With image
                'Automatically convert the display pages to B/W
                'Note: Margins should be taken into consideration when auto-thresholding. If the document is skewed with large, black margins, the
                '       auto-threshold will be skewed, and will likely result in blobbing or inverted characters.
                .DefaultBinarizationMethod = Zalbevio.Remark.Image.BinarizationType.Grayscale_Averaging
                .BitDepth = 1
            End With

        End If

        'Save our image
        Dim imageFile As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString)
        ' The new image goes to a GUID-named file in the temp folder. The old file is deleted only
        ' after this save succeeds, so a failed save keeps the previous image.
        If image.SavePage(imageFile, Zalbevio.Remark.Image.ImageFileType.PNG) Then

            'Delete our old image file if it exists
            If IO.File.Exists(_ImageFile) Then IO.File.Delete(_ImageFile)

            'Update our properties
            _ImageFile = imageFile
            ' Resolution and size come from the image just saved, so Register and Align read
            ' values that match ImageFile.
            _XDPI = CInt(image.XDPI)
            _YDPI = CInt(image.YDPI)
            _ImageWidth = image.Width
            _ImageHeight = image.Height
            'FilledPixels is unknown at this point in time, as we only load 1 page pf a file; in the future, if we add support for images where we load more than 1 page at a time,
            '               it could potentially by known (if only 1 page was loaded)
            _FilledPixels = -1

            'Return success
            Return IO.File.Exists(imageFile)

        Else
            'Error if we failed to import our page
            Throw New Exception(String.Format(System.Globalization.CultureInfo.InvariantCulture, My.Resources.ExceptionImageImportSaveFailed, image.FileName, image.PageIndex + 1))
        End If

    End Function

    Public Function Align() As Boolean

        ' Passes this page's stored resolution to the utility routine, so it should follow an
        ' import that set XDPI and YDPI.
        Return Utilities.AlignPage(Me, XDPI, YDPI)

    End Function

#End Region

#Region "Utility Methods"

    ''' <summary>
    ''' The page's position in its parent Pages collection, found by key.
    ''' </summary>
    Public Function ReturnIndex() As Integer

        Return Utilities.GetPages(Me, True).IndexOf(Key)

    End Function

    Public Function ReturnTemplateBasedIndex() As Integer

        ' Converts the page's position within its Pages collection into an index at template level
        ' through the template's own mapping.
        Return Utilities.GetTemplate(Me, True).GetItemIndex(ReturnIndex)

    End Function

    ''' <summary>
    ''' Checks that the keys name fields forming one contiguous run of indexes, then asks the
    ''' utility to link that run of OMR fields on this page. The result of LinkOMR is returned
    ''' unchanged.
    ''' </summary>
    Public Function Link(ByVal fieldKeys As List(Of String)) As Integer

        'Validate our arguments
        If fieldKeys Is Nothing Then Throw New ArgumentNullException("fieldKeys")
        If Not Pages Is Nothing Then
            If Not Pages.Template Is Nothing Then

                'Make sure our fields are in order
                Dim fieldCursor As Integer = Nothing, minIndex As Integer = -1, maxIndex As Integer = -1, currentIndex As Integer
                For Each _Field As String In fieldKeys
                    fieldCursor += 1
                    If Not Fields.Exists(_Field) Then Throw New ArgumentException(My.Resources.ExceptionInvalidListOfFields)
                    currentIndex = Fields.Item(_Field).ReturnIndex
                    ' Tracks the smallest and largest ReturnIndex, so the order of keys in the
                    ' list does not matter.
                    If minIndex = -1 OrElse minIndex > currentIndex Then minIndex = currentIndex
                    If maxIndex = -1 OrElse maxIndex < currentIndex Then maxIndex = currentIndex
                Next
                ' The span must equal the number of keys. Indexes 2, 3, 4 give 4 - 2 + 1 = 3 and
                ' pass; 2, 4 gives 3 against 2 keys and fails. A repeated key also fails, and an
                ' empty list gives -1 - -1 + 1 = 1 against 0.
                If maxIndex - minIndex + 1 <> fieldCursor Then Throw New ArgumentException(My.Resources.ExceptionInvalidFieldLinkOrder)
                If Not Fields.Exists(minIndex) OrElse Not Fields.Exists(maxIndex) Then Throw New ArgumentException(My.Resources.ExceptionInvalidListOfFields)

                'Link our fields
                Dim pageIndex As Integer = ReturnIndex
                Return Utilities.LinkOMR(Pages.Template, pageIndex, minIndex, maxIndex)

            Else
                Throw New InvalidOperationException(My.Resources.ExceptionPageMissingTemplate)
            End If
        Else
            Throw New InvalidOperationException(My.Resources.ExceptionPageMissingPages)
        End If

    End Function

    ''' <summary>
    ''' Clears the group number and start flag on every OMR field in the group. Returns True if at
    ''' least one field changed and False otherwise, including for groups of 0 or less.
    ''' </summary>
    Public Function UnLink(ByVal linkGroup As Integer) As Boolean

        If linkGroup > 0 Then
            For Each _Field As OMRField In From f As Field In Fields.Values Where f.RecognitionType = Template.RecognitionType.OMR
                If _Field.LinkGroup = linkGroup Then
                    _Field.LinkGroup = 0
                    _Field.LinkStart = False
                    UnLink = True
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Returns the index of the first OMR field, in collection order, whose LinkGroup equals the
    ''' argument. A group of 0 matches the first unlinked OMR field, because UnLink resets groups to
    ''' 0.
    ''' </summary>
    Public Function LinkFirst(ByVal linkGroup As Integer) As Integer

        Dim _Field As Field = (From f As Field In Fields.Values Where f.RecognitionType = Template.RecognitionType.OMR Select DirectCast(f, OMRField)).FirstOrDefault(Function(f) f.LinkGroup = linkGroup)
        If Not _Field Is Nothing Then
            Return _Field.ReturnIndex
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Same search as LinkFirst but returns the last matching OMR field, or -1.
    ''' </summary>
    Public Function LinkLast(ByVal linkGroup As Integer) As Integer

        Dim _Field As Field = (From f As Field In Fields.Values Where f.RecognitionType = Template.RecognitionType.OMR Select DirectCast(f, OMRField)).LastOrDefault(Function(f) f.LinkGroup = linkGroup)
        If Not _Field Is Nothing Then
            Return _Field.ReturnIndex
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Looks only at the immediate neighbour. It returns fieldIndex + 1 when both fields are OMR
    ''' and share the same positive group, and -1 otherwise, including for the last field in the
    ''' collection.
    ''' </summary>
    Public Function LinkNext(ByVal fieldIndex As Integer) As Integer

        Dim nextIndex As Integer = -1

        If Fields.Exists(fieldIndex) AndAlso Fields.Item(fieldIndex).RecognitionType = Template.RecognitionType.OMR Then
            Dim linkGroup As Integer = DirectCast(Fields.Item(fieldIndex), OMRField).LinkGroup
            'Loop through our fields
            If linkGroup > 0 AndAlso
               Fields.Exists(fieldIndex + 1) AndAlso Fields.Item(fieldIndex + 1).RecognitionType = Template.RecognitionType.OMR AndAlso
               linkGroup = DirectCast(Fields.Item(fieldIndex + 1), OMRField).LinkGroup Then nextIndex = fieldIndex + 1
        End If

        Return nextIndex

    End Function

    ''' <summary>
    ''' The mirror of LinkNext for the field just before, returning -1 at index 0 or at a group
    ''' boundary.
    ''' </summary>
    Public Function LinkPrevious(ByVal fieldIndex As Integer) As Integer

        Dim previousIndex As Integer = -1

        If Fields.Exists(fieldIndex) AndAlso Fields.Item(fieldIndex).RecognitionType = Template.RecognitionType.OMR Then
            Dim linkGroup As Integer = DirectCast(Fields.Item(fieldIndex), OMRField).LinkGroup
            'Loop through our fields
            If linkGroup > 0 AndAlso
               Fields.Exists(fieldIndex - 1) AndAlso Fields.Item(fieldIndex - 1).RecognitionType = Template.RecognitionType.OMR AndAlso
               linkGroup = DirectCast(Fields.Item(fieldIndex - 1), OMRField).LinkGroup Then previousIndex = fieldIndex - 1
        End If

        Return previousIndex

    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Lets each field in the collection find its page without holding a reference to it.
    ''' </summary>
    Private Sub _Fields_GetParent(ByRef parent As Page) Handles _Fields.GetParent
        parent = Me
    End Sub

#End Region

#Region "Disposal"

    ''' <summary>
    ''' Runs its cleanup once. It deletes the page's image file, ignoring any error from the delete,
    ''' and then disposes attributes, answers, questions, fields and the field collection, innermost
    ''' first.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If Not disposed Then
            If disposing Then

                'Delete our image file
                Try
                    If IO.File.Exists(ImageFile) Then IO.File.Delete(ImageFile)
                Catch ex As Exception
                End Try

                'Release our attributes
                If Not _Attributes Is Nothing Then
                    _Attributes.Dispose()
                    _Attributes = Nothing
                End If

                'Release our fields, questions and answers
                If Not _Fields Is Nothing Then
                    For Each _Field As Field In _Fields.Values
                        For Each _Question As Question In _Field.Questions.Values
                            For Each _Answer As Answer In _Question.Answers.Values
                                _Answer.Dispose()
                            Next
                            _Question.Dispose()
                        Next
                        _Field.Dispose()
                    Next
                    _Fields.Dispose()
                    _Fields = Nothing
                End If

                ' Set only on the disposing path, so a later Dispose call does nothing.
                disposed = True

            End If
        End If

    End Sub

#End Region

End Class
