<Serializable()>
Public Class Page

#Region " "

    Private _Pages As Pages
    Private _Attributes As New Dictionary(Of String, Object)
    ''' <summary>
    ''' The field collection is given this page as its owner when it is created.
    ''' </summary>
    Private _Fields As New Fields(Me)
    Private _TimingMarks As New TimingMarks
    Private _ImageFile As String = String.Empty
    Private _Key As String = String.Empty
    Private _Tag As String = String.Empty
    Private _XDPI As Integer
    Private _YDPI As Integer
    Private _ImageWidth As Integer
    Private _ImageHeight As Integer
    Private _DropOutColor As Template.rooTemplateDropOutColor = Template.rooTemplateDropOutColor.None
    Private _DropOutThreshold As Integer = 20
    Private _ColumnWidth As Single = 0.167F
    Private _WeightedRotate As Integer = -1
    ''' <summary>
    ''' ImageImport sets this back to -1 whenever a new image is stored.
    ''' </summary>
    Private _FilledPixels As Integer = -1

#End Region

#Region " Constructors "
    Public Sub New(ByVal Parent As Pages)
        Me.Pages = Parent
    End Sub
    ''' <summary>
    ''' A page built this way has no parent. ImageImport, ReturnIndex, ReturnTemplateBasedIndex and
    ''' Link then throw InvalidOperationException until Pages is set.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region " Properties "

    Public Property Pages() As Pages
        Get
            Return _Pages
        End Get
        Set(ByVal Value As Pages)
            _Pages = Value
        End Set
    End Property
    Public Property Attributes() As Dictionary(Of String, Object)
        Get
            Return _Attributes
        End Get
        Set(ByVal Value As Dictionary(Of String, Object))
            _Attributes = Value
        End Set
    End Property
    Public Property Fields() As Fields
        Get
            Return _Fields
        End Get
        Set(ByVal Value As Fields)
            _Fields = Value
        End Set
    End Property
    Public Property TimingMarks() As TimingMarks
        Get
            Return _TimingMarks
        End Get
        Set(ByVal Value As TimingMarks)
            _TimingMarks = Value
        End Set
    End Property
    Public Property ImageFile() As String
        Get
            Return _ImageFile
        End Get
        Set(ByVal Value As String)
            _ImageFile = Value
        End Set
    End Property
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property
    Public Property Tag() As String
        Get
            Return _Tag
        End Get
        Set(ByVal Value As String)
            _Tag = Value
        End Set
    End Property
    Public Property XDPI() As Integer
        Get
            Return _XDPI
        End Get
        Set(ByVal Value As Integer)
            _XDPI = Value
        End Set
    End Property
    Public Property YDPI() As Integer
        Get
            Return _YDPI
        End Get
        Set(ByVal Value As Integer)
            _YDPI = Value
        End Set
    End Property
    Public Property ImageWidth() As Integer
        Get
            Return _ImageWidth
        End Get
        Set(ByVal Value As Integer)
            _ImageWidth = Value
        End Set
    End Property
    Public Property ImageHeight() As Integer
        Get
            Return _ImageHeight
        End Get
        Set(ByVal Value As Integer)
            _ImageHeight = Value
        End Set
    End Property
    Public Property DropOutColor() As Template.rooTemplateDropOutColor
        Get
            Return _DropOutColor
        End Get
        Set(ByVal Value As Template.rooTemplateDropOutColor)
            _DropOutColor = Value
        End Set
    End Property
    Public Property DropOutThreshold() As Integer
        Get
            Return _DropOutThreshold
        End Get
        Set(ByVal Value As Integer)
            _DropOutThreshold = Value
        End Set
    End Property
    Public Property ColumnWidth() As Single
        Get
            Return _ColumnWidth
        End Get
        Set(ByVal Value As Single)
            _ColumnWidth = Value
        End Set
    End Property
    Public Property WeightedRotate() As Integer
        Get
            Return _WeightedRotate
        End Get
        Set(ByVal Value As Integer)
            _WeightedRotate = Value
        End Set
    End Property
    Public Property FilledPixels() As Integer
        Get
            Return _FilledPixels
        End Get
        Set(ByVal Value As Integer)
            _FilledPixels = Value
        End Set
    End Property

#End Region

#Region " Enumerations "
    Public Enum rooItemAttribute
        ''' <summary>
        ''' None counts every item; it does not mean "no items".
        ''' </summary>
        None            'Count total number of items
        Graded          'Count on objective graded items
        Subjective        'Count on subjectively graded items
        ExtraCredit     'Count on extra credit items
        Tallied         'Count on tallied items
        Required        'Count on required items
        Rubric
    End Enum
#End Region

#Region " Structures "
    Public Structure rooReadArea
        Public Left As Integer
        Public Top As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure
#End Region

#Region " Public Functions "

    Public Function Copy() As Page

        Return Copy(False, False)

    End Function
    ''' <summary>
    ''' This overload always generates new keys. Only the link handling is left to the caller.
    ''' </summary>
    Public Function Copy(ByVal bKeepFieldLinks As Boolean) As Page

        Return Copy(bKeepFieldLinks, False)

    End Function
    ''' <summary>
    ''' Copies the page and, unless bKeepKeys is True, gives the copy fresh page, field and question
    ''' keys. If the source image file exists, it is copied to a new temp file for the clone.
    ''' Without that copy, both pages would point at one file, and ImageImport on either page
    ''' deletes its current image file before taking the new one.
    ''' </summary>
    Public Function Copy(ByVal bKeepFieldLinks As Boolean, ByVal bKeepKeys As Boolean) As Page

        Try

            'Create a copy of the page:
            Dim oPage As Page = Utilities.Copy(Of Page)(Me)

            'Generate new keys for the copy:
            If Not bKeepKeys Then

                'Base key:
                oPage.Key = Guid.NewGuid.ToString

                'Field and question keys:
                For Each oField As Field In oPage.Fields

                    ' Each field and each of its questions gets a new Guid. The copy's keys then
                    ' never match the original's, so key lookups such as Fields.Exists(sFieldKey)
                    ' in Link cannot confuse the two.
                    oField.Key = Guid.NewGuid.ToString

                    'Also, optionally remove field links:
                    If bKeepFieldLinks = False Then
                        ' Links are cleared only inside the key-regeneration branch. When
                        ' bKeepKeys is True, link groups stay as they were, whatever
                        ' bKeepFieldLinks says.
                        Select Case True
                            Case TypeOf (oField) Is OMRField
                                DirectCast(oField, OMRField).LinkGroup = 0
                                DirectCast(oField, OMRField).LinkStart = False
                        End Select
                    End If

                    For Each oQuestion As Question In oField.Questions
                        oQuestion.Key = Guid.NewGuid.ToString
                    Next

                Next
            End If


            'See if we need to copy the page's image file also:
            If System.IO.File.Exists(_ImageFile) Then

                'Get a temp filename:
                Dim sTempFilename As String = System.IO.Path.GetTempFileName()

                'Copy it to the temp image filename:
                IO.File.Copy(_ImageFile, sTempFilename, True)
                'Update the image filename reference in the clone:
                oPage.ImageFile = sTempFilename

            End If

            'Return the copied page:
            Return oPage

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Sums Field.ItemCount over every field. Unlike the filtered overload, it has no link-group or
    ''' IDAdd filtering.
    ''' </summary>
    Public Function ItemCount() As Integer

        Try

            'Get the count of available items represented by all fields contained in the page:
            Dim iCount As Integer
            For Each oField As Field In Me.Fields
                iCount += oField.ItemCount
            Next

            Return iCount

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Counts questions matching eItemType. Within a link group only the LinkStart field is
    ''' counted, so a group counts once. ID questions are counted only when IDAdd is True.
    ''' rooItemAttribute.None counts every remaining question.
    ''' </summary>
    Public Function ItemCount(ByVal eItemType As rooItemAttribute) As Integer

        Try

            'Get the count of a specific type of item within the page:
            Dim iCount As Integer
            For Each oField As Field In Me.Fields

                'Handle linked fields logic
                Select Case True
                    Case TypeOf (oField) Is OMRField
                        With DirectCast(oField, OMRField)
                            ' A linked field that is not the group start skips the whole field.
                            ' This Continue For is in the outer loop.
                            If .LinkGroup <> 0 AndAlso .LinkStart = False Then Continue For
                        End With
                End Select

                For Each oQuestion As Question In oField.Questions

                    'Lets exclude the system fields since they are not questions.
                    If oQuestion.IDType <> Template.rooIDType.None Then
                        ' This Continue For is in the inner loop. It skips only this question and
                        ' moves to the next one in the same field.
                        If oQuestion.IDAdd = False Then Continue For
                    End If

                    Select Case eItemType
                        Case rooItemAttribute.None 'All items in the field
                            iCount += 1

                        Case rooItemAttribute.Graded 'Only check objective, graded questions
                            If oQuestion.IsGradedObjective Then iCount += 1

                        Case rooItemAttribute.Subjective 'Only check subjectively graded questions
                            If oQuestion.IsGradedSubjective Then iCount += 1

                        Case rooItemAttribute.Rubric    'Only check rubric questions
                            If oQuestion.IsGradedRubric Then iCount += 1

                        Case rooItemAttribute.ExtraCredit 'Only check extra credit questions
                            If oQuestion.IsExtraCredit Then iCount += 1

                        Case rooItemAttribute.Tallied      'Only check tallied questions
                            If oQuestion.IsTallied Then iCount += 1

                        Case rooItemAttribute.Required     'Only check required questions
                            If oQuestion.Required Then iCount += 1

                    End Select
                Next
            Next

            Return iCount

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Returns the index of the mark field with the most marks. Ties go to the earliest field
    ''' because the test is strictly greater. Non-mark fields are ignored. The result is -1 when no
    ''' mark field has more than one mark, including a page with no fields.
    ''' </summary>
    Public Function LargestFieldIndex() As Integer

        Try

            'Find the field with the most marks:
            Dim iReturn As Integer
            Dim iLargestMarkCount As Integer
            Dim iNumMarks As Integer
            For iIndex As Integer = 0 To Me.Fields.Count - 1
                Select Case True
                    Case TypeOf (Me.Fields(iIndex)) Is OMRField

                        'We've got a mark field:
                        With DirectCast(Me.Fields(iIndex), OMRField)

                            'Get the number of marks within this field:
                            iNumMarks = .NumMarks

                            'Compare it to the current largest mark count:
                            If iNumMarks > iLargestMarkCount Then
                                iReturn = iIndex
                                iLargestMarkCount = iNumMarks
                            End If

                        End With

                End Select
            Next

            'Does it make more than one mark?
            If iLargestMarkCount <= 1 Then

                'No, there are no mark fields with more than one mark:
                iReturn = -1

            End If

            'Return our value:
            Return iReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' The -1 from LargestFieldIndex is not tested directly. It goes through Fields.Exists, and
    ''' Nothing comes back when that check fails.
    ''' </summary>
    Public Function LargestField() As Field

        Try

            Dim iIndex As Integer = LargestFieldIndex()
            If Me.Fields.Exists(iIndex) Then
                Return Me.Fields(iIndex)
            Else
                Return Nothing
            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Returns a 1-based item position counted across all earlier fields. Example: fields with item
    ''' counts 3, 0 and 4, and iFieldIndex = 2, give 3 + 0 = 3. With bEnd False the result is 4, the
    ''' first item of field 2. With bEnd True it is 3 + 4 = 7, the last item. In VB, CInt(True) is
    ''' -1, so Math.Abs turns "has items" into 1. A field with no items adds 0.
    ''' </summary>
    Public Function GetItemIndex(ByVal iFieldIndex As Integer, ByVal bEnd As Boolean) As Integer

        Try

            'Ensure the specified field index value is valid:
            If Not Me.Fields.Exists(iFieldIndex) Then Throw New System.ArgumentException(My.Resources.ExceptionInvalidFieldIndex)

            'Loop through the page, looking for count total number of available items:
            Dim iReturn As Integer
            For iIndex As Integer = 0 To iFieldIndex - 1
                iReturn += Me.Fields(iIndex).ItemCount
            Next

            'Are we to return the output index of the first item within the specified field?
            If bEnd = False Then

                'Yes, add one if the specified field has any available items:
                iReturn += Math.Abs(CInt((Me.Fields(iFieldIndex).ItemCount > 0)))

            Else

                'No, add the number of items within the specified field:
                iReturn += Me.Fields(iFieldIndex).ItemCount

            End If

            ' An invalid field index throws ArgumentException instead of returning a sentinel.
            Return iReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    Public Overloads Function IDFieldIndex(ByVal eIDType As Template.rooIDType) As Integer

        Try

            ' The literal 0 is passed ByRef, so the question index found is thrown away.
            Return IDFieldIndex(eIDType, 0)

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Only fields with Read = True are searched. The first match in field order wins.
    ''' iQuestionIndex is set to the question's ReturnIndex, or to -1 when nothing matches.
    ''' </summary>
    Public Overloads Function IDFieldIndex(ByVal eIDType As Template.rooIDType, ByRef iQuestionIndex As Integer) As Integer

        Try

            For Each oField As Field In Me.Fields

                If oField.Read = True Then

                    For Each oQuestion As Question In oField.Questions

                        If oQuestion.IDType = eIDType Then
                            iQuestionIndex = oQuestion.ReturnIndex

                            'Return the index of the field that contains this question:
                            Return oField.ReturnIndex
                        End If

                    Next

                End If

            Next

            'Return a default question index of -1:
            iQuestionIndex = -1

            'No ID fields defined within the current page:
            Return -1

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    Public Function IDField(ByVal eIDType As Template.rooIDType) As Field

        Return IDField(eIDType, Nothing)

    End Function
    ''' <summary>
    ''' oQuestion is reset first, so a caller never keeps a stale question. It stays Nothing when no
    ''' field matches or when the reported question index is not in the field.
    ''' </summary>
    Public Function IDField(ByVal eIDType As Template.rooIDType, ByRef oQuestion As Question) As Field

        Try

            'Reset the external reference to the system or master field:
            oQuestion = Nothing

            'Lets locate the field that contains the specified id type:
            Dim iQuestionIndex As Integer
            Dim iIndex As Integer = IDFieldIndex(eIDType, iQuestionIndex)
            If Me.Fields.Exists(iIndex) Then

                'Update the external reference to the system or master field:
                If Me.Fields(iIndex).Questions.Exists(iQuestionIndex) Then
                    oQuestion = Me.Fields(iIndex).Questions(iQuestionIndex)
                End If

                'Return the field:
                Return Me.Fields(iIndex)

            Else

                'Nope, no fields contain a question with this type
                Return Nothing

            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    Public Function IDCount() As Integer

        ' With no type given, the count is for rooIDType.Any, including hidden questions.
        Return IDCount(Template.rooIDType.Any, False)

    End Function
    Public Function IDCount(ByVal eIDType As Template.rooIDType) As Integer

        Return IDCount(eIDType, False)

    End Function
    ''' <summary>
    ''' rooIDType.None returns 0 without scanning. Linked mark fields are counted only at the
    ''' LinkStart field, so a linked group counts once. Unlinked fields (LinkGroup 0) always count.
    ''' </summary>
    Public Function IDCount(ByVal eIDType As Template.rooIDType, ByVal bVisibleOnly As Boolean) As Integer

        Try

            'Error checking:
            If eIDType = Template.rooIDType.None Then Return 0

            'Loop through the fields in the page to locate all fields containing the specified id question type/answers:
            Dim iReturn As Integer
            For Each oField As Field In Me.Fields

                'Support for links (we only need to count the first link):
                Select Case True
                    Case TypeOf (oField) Is OMRField
                        With DirectCast(oField, OMRField)
                            If .LinkGroup = 0 Then 'Not linked, just keep going
                            ElseIf .LinkStart = True Then 'We need to count it
                            Else 'Linked, but not the first, continue
                                Continue For
                            End If
                        End With
                End Select

                'Count the id count stored in this field:
                iReturn += oField.IDCount(eIDType, bVisibleOnly)

            Next

            Return iReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    Public Function ImageImport(ByVal sImportFile As String, ByVal iImagePageIndex As Integer) As Boolean

        Try

            'Ensure a valid pages reference exists:
            Dim oPages As Pages = Me.Pages
            ' Checks run in order: parent collection, then template, then template authentication.
            ' Each throws InvalidOperationException, which stops the import before any image work
            ' starts.
            If oPages Is Nothing Then Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingPages)

            'Ensure a valid template reference exists:
            Dim oTemplate As Template = Me.Pages.Template
            If oTemplate Is Nothing Then Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingTemplate)

            'Ensure we're authenticated with the template:
            If Me.Pages.Template.Authenticated = False Then Throw New System.InvalidOperationException(String.Format(My.Resources.ExceptionNotAuthenticated, Me.Pages.Template.AuthenticationStatus))

            'Create a new Imaging object:
            Using oImage As New Image.ImageCollection

                With oImage

                    'Initialize the imaging licenses:
                    If .Authenticate(DebugDetection.EmbeddedStringTable.ReadString(4725),
                                      DebugDetection.EmbeddedStringTable.ReadString(4742)) = False Then
                        ' A failed imaging authentication throws ArgumentException carrying the
                        ' engine's own status text.
                        Throw New System.ArgumentException(String.Format(My.Resources.ExceptionImageEngineAuthenticationFailure, .AuthenticatedStatus))
                    End If

                    'Load the page:
                    If .Load(sImportFile, iImagePageIndex) = True Then

                        'We've successfully loaded the image image file:

                        'Ensure the image file contains enough pages:
                        If .PageCount > iImagePageIndex Then

                            'Create a temporary image filename to write the page to:
                            Dim sTargetPath As String = IO.Path.GetTempFileName

                            'Import it into the current page:
                            With Me.Pages.Template
                                Select Case .ReadType
                                    Case Template.rooTemplateReadType.Office
                                        ' For Office read types, images deeper than 1 bit are
                                        ' reduced to 1 bit. Drop-out is applied before
                                        ' binarization, while colour information still exists to
                                        ' remove. Drop-out is skipped when DropOutColor is not
                                        ' above zero. Already 1-bit images pass through unchanged.
                                        If oImage.BitDepth > 1 Then
                                            If Me.DropOutColor > 0 Then oImage.DropOut(Me.DropOutColor, Me.DropOutThreshold)
                                            oImage.DefaultBinarizationMethod = Image.BinarizationType.BinarizationAdaptive
                                            oImage.BitDepth = 1
                                        End If
                                End Select
                            End With
                            ' The template With block has closed, so the dotted members from here
                            ' on (PageCount earlier, XDPI, YDPI, Width and Height below) belong to
                            ' oImage. The old image file is deleted only after SavePage succeeds.
                            ' A failed save leaves the previous image and page sizes untouched.
                            If oImage.SavePage(sTargetPath, Image.ImageFileType.Tiff) Then

                                'Does the current page's image file exist?
                                If System.IO.File.Exists(_ImageFile) Then

                                    'Yes, delete it:
                                    System.IO.File.Delete(_ImageFile)

                                End If

                                'Update the template page's image file pointer:
                                _ImageFile = sTargetPath

                                'Update various page properties:
                                Me._XDPI = CInt(.XDPI)
                                Me._YDPI = CInt(.YDPI)
                                Me._ImageWidth = .Width
                                Me._ImageHeight = .Height
                                ' The image has changed, so FilledPixels goes back to its initial
                                ' -1. A value taken from the previous image is then not reused.
                                Me._FilledPixels = -1

                                'We've successfully imported the image file into the image area:
                                Return System.IO.File.Exists(sTargetPath)

                            Else
                                ' Failures throw rather than return False. The messages report
                                ' iImagePageIndex + 1, so users see a 1-based page number.
                                System.IO.File.Delete(sTargetPath)
                                Throw New System.Exception(String.Format(My.Resources.ExceptionImageImportSaveFailed, sImportFile, iImagePageIndex + 1))
                            End If

                        Else
                            Throw New System.Exception(String.Format(My.Resources.ExceptionImageImportPageNotFound, sImportFile, .PageCount, iImagePageIndex + 1))
                        End If

                    Else
                        Throw New System.Exception(String.Format(My.Resources.ExceptionImageImportLoadFailed, sImportFile, iImagePageIndex + 1))
                    End If

                End With

            End Using

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Uses the DPI values stored by the last ImageImport. A page that has never imported an image
    ''' passes 0 for both.
    ''' </summary>
    Public Function Align() As Boolean

        'Process the page to prepare it for reading (performed automatically on a template read operation):
        Return Utilities.AlignPage(Me, Me.XDPI, Me.YDPI)

    End Function
    ''' <summary>
    ''' Throws when the page has no parent collection, rather than returning -1.
    ''' </summary>
    Public Function ReturnIndex() As Integer

        'Returns the current index of the page within its parent pages collection:

        Try

            'Ensure we have a parent:
            If Me.Pages Is Nothing Then Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingPages)

            'If so, lets return our current index via the custom indexof method:
            Return Me.Pages.IndexOf(Me)

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Needs both a parent collection and a template. Either missing throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Function ReturnTemplateBasedIndex() As Integer

        'Return the index within its parent template of the specified page's page number:

        Try
            'Ensure we have a parent:
            If Me.Pages IsNot Nothing Then

                'We have a parent pages collection, lets ensure we have a reference to the template object:
                If Me.Pages.Template Is Nothing Then Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingTemplate)

                'If so, lets return our current template based index:
                Return Me.Pages.Template.GetItemIndex(Me.ReturnIndex)

            Else
                Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingPages)
            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Every key must name an existing field, and the keys must cover an unbroken run of field
    ''' indexes. The lowest and highest index are found, and the span must equal the number of keys.
    ''' Indexes 2, 3, 4 give 4 - 2 + 1 = 3, which passes. Indexes 2 and 4 give a span of 3 against 2
    ''' keys. A repeated key such as 2, 2, 3 gives a span of 2 against 3 keys. An empty list leaves
    ''' both ends at -1, a span of 1 against 0. Each of these throws ArgumentException. Key order
    ''' does not matter.
    ''' </summary>
    Public Function Link(ByVal oFieldKeys As List(Of String)) As Integer

        Try

            'Ensure a valid pages and template object references exist:
            If Me.Pages IsNot Nothing Then

                If Me.Pages.Template IsNot Nothing Then

                    'Ensure a reference to the fields sub object exists as a <field> child 
                    'of the current page and has at least one child field:
                    Dim iFieldCount, iIndex As Integer
                    ' The -1 markers mean "not yet set". They rely on ReturnIndex giving indexes
                    ' of zero or more.
                    Dim iEnd As Integer = -1
                    Dim iStart As Integer = -1
                    For Each sFieldKey As String In oFieldKeys

                        'Update the field counter:
                        iFieldCount += 1

                        'Error checking:
                        If Not Me.Fields.Exists(sFieldKey) Then Throw New System.ArgumentException(My.Resources.ExceptionInvalidListOfFields)

                        'Lets ensure we've got a complete range of valid field indexes, and use only the first and last to represent the range
                        iIndex = Me.Fields(sFieldKey).ReturnIndex()
                        'If iStart has not been set or iStart is > current index value:
                        If iStart = -1 OrElse iStart > iIndex Then iStart = iIndex
                        'If iEnd has not been set or iEnd is < current index value:
                        If iEnd = -1 OrElse iEnd < iIndex Then iEnd = iIndex

                    Next

                    'Does the count of passed fields equal the sum of the end index to the start index + 1 (already included)?
                    If (iEnd - iStart + 1) <> iFieldCount Then

                        'No, we've got an invalid list of fields to link in the specified page:
                        Throw New System.ArgumentException(My.Resources.ExceptionInvalidFieldLinkOrder)

                    Else

                        'Yes, lets ensure that our start and end fields are valid fields:
                        If Me.Fields.Exists(iStart) AndAlso Me.Fields.Exists(iEnd) Then

                            'We're valid, lets update the link group pointer with the specified value on all fields between the two referenced fields:

                            'Link the fields from start to end:
                            Return Utilities.LinkOMR(Me.Pages.Template, Me.ReturnIndex(), iStart, iEnd)

                        Else
                            Throw New System.ArgumentException(My.Resources.ExceptionInvalidListOfFields)
                        End If

                    End If

                Else
                    Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingTemplate)
                End If

            Else
                Throw New System.InvalidOperationException(My.Resources.ExceptionPageMissingPages)
            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Group numbers of zero or less return False at once, since 0 is the value used for "not
    ''' linked". Clears LinkGroup and LinkStart on every mark field in the group. Returns True only
    ''' if at least one field was changed.
    ''' </summary>
    Public Function UnLink(ByVal iLinkGroup As Integer) As Boolean

        Try

            'Error checking:
            If iLinkGroup <= 0 Then
                Return False
            End If

            'Lets get a references to all fields that contain the specified linkgroup:
            Dim bReturn As Boolean
            For Each oField As Field In From oReturnField As Field In Me.Fields Where TypeOf (oReturnField) Is OMRField AndAlso DirectCast(oReturnField, OMRField).LinkGroup = iLinkGroup

                'Clear the links on this field:
                DirectCast(oField, OMRField).LinkGroup = 0
                DirectCast(oField, OMRField).LinkStart = False
                bReturn = True

            Next

            Return bReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Scans in field order and returns the first mark field's index in the group, or -1.
    ''' </summary>
    Public Function LinkFirst(ByVal iLinkGroup As Integer) As Integer

        Try

            'Lets identify the first field in the specified page whose link group assignment is equal to the specified link group number:
            Dim oField As Field = Me.Fields.Find(Function(oReturnField As Field) TypeOf (oReturnField) Is OMRField AndAlso DirectCast(oReturnField, OMRField).LinkGroup = iLinkGroup)

            'Do we have an external reference to a valid field?
            If oField IsNot Nothing Then

                'Yes, return the current index of the valid field:
                Return oField.ReturnIndex

            Else

                'No, we could not locate a field within the specified page whose LinkGroup is equal
                'to the specified group number.
                Return -1

            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Same as LinkFirst, but scans from the end for the group's last mark field.
    ''' </summary>
    Public Function LinkLast(ByVal iLinkGroup As Integer) As Integer

        Try

            'Lets identify the last (vs. first) field in the specified page whose link group assignment is equal 
            'to the specified link group number.
            Dim oField As Field = Me.Fields.FindLast(Function(oReturnField As Field) TypeOf (oReturnField) Is OMRField AndAlso DirectCast(oReturnField, OMRField).LinkGroup = iLinkGroup)

            'Do we have an external reference to a valid field?
            If oField IsNot Nothing Then

                'Yes, return the current index of the valid field:
                Return oField.ReturnIndex

            Else

                'No, we could not locate a field within the specified page whose LinkGroup is equal
                'to the specified group number.
                Return -1

            End If

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Looks only at the field directly after iFieldIndex. It returns that index when both are mark
    ''' fields with the same positive LinkGroup. Otherwise it returns -1, including for an invalid
    ''' index, an unlinked field, the last field or a non-mark neighbour.
    ''' </summary>
    Public Function LinkNext(ByVal iFieldIndex As Integer) As Integer

        Try

            'Initialize the return value:
            Dim iReturn As Integer = -1

            'Ensure the field index is valid:
            If Me.Fields.Exists(iFieldIndex) Then

                'Is the current field a OMRField?
                Select Case True

                    Case TypeOf (Me.Fields(iFieldIndex)) Is OMRField

                        'Yes it is, lets get its link group assignment:
                        Dim iLinkGroup As Integer = DirectCast(Me.Fields(iFieldIndex), OMRField).LinkGroup

                        'Is this field marked as part of a link group?
                        If iLinkGroup > 0 Then

                            'Yes, but lets ensure the next field exists first:
                            If Me.Fields.Exists(iFieldIndex + 1) Then

                                'Yes, so lets check the next field for a link group assignment of the same value:
                                Select Case True

                                    Case TypeOf (Me.Fields(iFieldIndex + 1)) Is OMRField

                                        'Yes, so lets check the next fields link group assignment against our link group:
                                        If iLinkGroup = DirectCast(Me.Fields(iFieldIndex + 1), OMRField).LinkGroup Then

                                            'Both the current and subsequent fields are in the same group,
                                            'return the subsequent fields index, making it the next field:
                                            iReturn = iFieldIndex + 1

                                        Else

                                            'No, the next field isnt in the same link group as this one, so
                                            'return -1 as there is no next field
                                            iReturn = -1

                                        End If

                                End Select

                            Else
                                'No, the next field does not exist, so
                                'return -1 as there is no next field
                                iReturn = -1

                            End If

                        End If

                    Case Else
                        'This field is not a mark field, return -1
                        iReturn = -1
                End Select

            End If

            Return iReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function
    ''' <summary>
    ''' Mirror of LinkNext for the field directly before iFieldIndex, with the same -1 cases.
    ''' </summary>
    Public Function LinkPrevious(ByVal iFieldIndex As Integer) As Integer

        Try

            'Initialize the return value:
            Dim iReturn As Integer = -1

            'Ensure the field index is valid:
            If Me.Fields.Exists(iFieldIndex) Then

                'Is the current field a OMRField?
                Select Case True

                    Case TypeOf (Me.Fields(iFieldIndex)) Is OMRField

                        'Yes it is, lets get its link group assignment:
                        Dim iLinkGroup As Integer = DirectCast(Me.Fields(iFieldIndex), OMRField).LinkGroup

                        'Is this field marked as part of a link group, and does a previous field exist?
                        If iLinkGroup > 0 AndAlso Me.Fields.Exists(iFieldIndex - 1) Then

                            'Yes, so lets check the Previous field for a link group assignment of the same value:
                            Select Case True

                                Case TypeOf (Me.Fields(iFieldIndex - 1)) Is OMRField

                                    'Yes, so lets check the Previous fields link group assignment against our link group:
                                    If iLinkGroup = DirectCast(Me.Fields(iFieldIndex - 1), OMRField).LinkGroup Then

                                        'Both the current and preceding fields are in the same group,
                                        'return the preceding fields index, making it the Previous field:
                                        iReturn = iFieldIndex - 1

                                    Else

                                        'No, the Previous field isnt in the same link group as this one, so
                                        'return -1 as there is no Previous field
                                        iReturn = -1

                                    End If

                            End Select

                        End If

                    Case Else
                        'This field is not a mark field, return -1
                        iReturn = -1
                End Select

            End If

            Return iReturn

        Catch ex As Exception

            'Throw the exception:
            Throw

        End Try

    End Function

#End Region


End Class
