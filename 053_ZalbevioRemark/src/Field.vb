Imports System.Collections.Generic
Imports System.Text

''' <summary>
''' Members cast Me to OMRField, ImageField, BarcodeField, OCRField or ICRField according to
''' RecognitionType. RecognitionType therefore has to match the concrete subclass, or those casts
''' throw InvalidCastException.
''' </summary>
Public MustInherit Class Field
    Inherits ItemBase

#Region "Properties"

    ''' <summary>
    ''' WithEvents connects the GetParent handler below whenever _Questions is assigned.
    ''' </summary>
    Friend WithEvents _Questions As Questions = Nothing
    Friend _DB As FieldDB = Nothing
    Friend _RecognitionType As Template.RecognitionType = Template.RecognitionType.None
    Private _Top As Short
    Private _Left As Short
    Private _Bottom As Short
    Private _Right As Short
    Private _pattern As String = String.Empty

#End Region

#Region "Inherited Properties"

    Public Shadows Property Key() As String
        Get
            Return MyBase.Key
        End Get
        Set(ByVal value As String)
            ' Once the field belongs to a Fields collection, which finds fields by key, the key is
            ' frozen.
            If Fields IsNot Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionCannotUpdateKey)
            MyBase.Key = value
        End Set
    End Property

#End Region

    Public ReadOnly Property Fields() As Fields
        Get
            Dim parent As Fields = Nothing
            ' The parent comes from the GetParent handler, so a field not attached to a collection
            ' gets Nothing.
            RaiseEvent GetParent(parent)
            Return parent
        End Get
    End Property

    'questions!
    Public ReadOnly Property Questions() As Questions
        Get
            ' Reading Questions always creates the collection, so it is never Nothing afterwards.
            If _Questions Is Nothing Then _Questions = New Questions
            Return _Questions
        End Get

    End Property

    Public ReadOnly Property DB() As FieldDB
        Get
            If _DB Is Nothing Then _DB = New FieldDB
            Return _DB
        End Get
    End Property

    Public Property RecognitionType() As Template.RecognitionType
        Get
            Return _RecognitionType
        End Get
        Set(ByVal value As Template.RecognitionType)
            _RecognitionType = value
        End Set
    End Property

    'This is more of an output thing, nothing in field is going to be looking this up
    Public ReadOnly Property DBVerify() As Boolean
        Get
            ' Verification needs a Name or Connect value plus non-blank Table, LookupField and
            ' ReplaceField. When it holds, ItemCount adds the DB return fields.
            If _DB Is Nothing Then
                Return False
            ElseIf String.IsNullOrWhiteSpace(_DB.Name) AndAlso String.IsNullOrWhiteSpace(_DB.Connect) Then
                Return False
            End If

            Return Not String.IsNullOrWhiteSpace(_DB.Table) AndAlso Not String.IsNullOrWhiteSpace(_DB.LookupField) AndAlso Not String.IsNullOrWhiteSpace(_DB.ReplaceField)
        End Get
    End Property

    Public Property Orientation() As Template.FieldOrientation = Template.FieldOrientation.None
    Public Property DataType() As Template.DataType = Template.DataType.None
    Public Property FieldName() As String = String.Empty
    Public Property Top() As Short
        Get
            Return _Top
        End Get
        Set(ByVal value As Short)
            _Top = value
        End Set
    End Property

    Public Property Left() As Short
        Get
            Return _Left
        End Get
        Set(ByVal value As Short)
            _Left = value
        End Set
    End Property

    Public Property Bottom() As Short
        Get
            Return _Bottom
        End Get
        Set(ByVal value As Short)
            _Bottom = value
        End Set
    End Property

    Public Property Right() As Short
        Get
            Return _Right
        End Get
        Set(ByVal value As Short)
            _Right = value
        End Set
    End Property

    Public ReadOnly Property Width() As Short
        Get
            ' This is Short arithmetic: Right 100 and Left 40 give 60. Right below Left gives a
            ' negative width, and nothing here prevents it.
            Return Right - Left
        End Get
    End Property

    Public ReadOnly Property Height() As Short
        Get
            Return Bottom - Top
        End Get
    End Property

    Public Property Read() As Boolean = True
    Public Property Threshold() As Short
    Public Property Tag() As String = String.Empty

    Public Property Pattern() As String
        Get
            ' Legacy placeholders are converted on every read while the stored value stays as set,
            ' so the getter can differ from what was assigned.
            Return If(InputMask.ContainsLegacyPlaceholders(_pattern), InputMask.ConvertLegacyPattern(_pattern), _pattern)
        End Get
        Set(ByVal value As String)
            ' For backwards compatibility to allow Nothing to be used to clear the value.
            If value Is Nothing Then value = String.Empty
            _pattern = value
        End Set
    End Property

    ' Async Read Services
    Public Property TriggerValue() As String = String.Empty
    Public Property TriggerKey() As String = String.Empty

    Public Function HasTrigger() As Boolean
        Return GetTriggerField() IsNot Nothing
    End Function

    ''' <summary>
    ''' The start field's own key is not seeded. For A triggered by B triggered by A, B and A are
    ''' recorded, and the second visit to B returns True.
    ''' </summary>
    Public Function IsTriggerDependencyChainCircular() As Boolean
        Dim chain As New HashSet(Of String)
        Dim f As Field = GetTriggerField()
        While f IsNot Nothing
            If chain.Contains(f.Key) Then
                Return True
            End If
            chain.Add(f.Key)
            f = f.GetTriggerField()
        End While

        Return False
    End Function

    ''' <summary>
    ''' A field without a trigger has depth 0. In a cycle the repeated field is counted before
    ''' stopping, so A to B to A gives 3.
    ''' </summary>
    Public Function TriggerDepth() As Integer
        Dim chain As New HashSet(Of String)
        Dim f As Field = GetTriggerField()
        Dim depth As Integer
        While f IsNot Nothing
            depth += 1
            If chain.Contains(f.Key) Then
                Exit While
            End If
            chain.Add(f.Key)
            f = f.GetTriggerField()
        End While

        Return depth
    End Function

    Public Function GetTriggerField() As Field
        If String.IsNullOrWhiteSpace(TriggerKey) Then
            Return Nothing
        End If

        Dim t As Template = Utilities.GetTemplate(Me, False)
        If t Is Nothing Then Return Nothing

        ' Try question first
        Dim question As Question = t.GetQuestion(TriggerKey)
        ' A question key wins over a field key when both match TriggerKey.
        If question IsNot Nothing Then
            Return Utilities.GetField(question, True)
        End If

        Return t.GetField(TriggerKey)
    End Function

    Public Function GetTriggerQuestion() As Question
        If String.IsNullOrWhiteSpace(TriggerKey) Then
            Return Nothing
        End If

        Dim t As Template = Utilities.GetTemplate(Me, False)
        If t Is Nothing Then Return Nothing
        Return t.GetQuestion(TriggerKey)
    End Function

#Region "Async Read"
    Public Function IsAsync() As Boolean
        Select Case Me.RecognitionType
            Case Template.RecognitionType.OCR
                ' OCR fields are cast to OCRField. Only Zone, Free and Zone_Caps OCR types and all
                ' ICR fields read asynchronously.
                Dim ocr As OCRField = DirectCast(Me, OCRField)
                Select Case ocr.Type
                    Case Template.OCRFieldType.Zone, Template.OCRFieldType.Free, Template.OCRFieldType.Zone_Caps
                        Return True
                    Case Else
                        Return False
                End Select
            Case Template.RecognitionType.ICR
                Return True
            Case Else
                Return False
        End Select
    End Function
#End Region

#Region "Input Masks"

    ''' <returns>True if and only if the recognition type of the field supports input masks.</returns>
    ''' <example>Dim inputMaskSupported As Boolean = <see cref="IsInputMaskSupported()"/></example>
    Public Function IsInputMaskSupported() As Boolean
        Select Case Me.RecognitionType
            Case Template.RecognitionType.Barcode
                Return True
            Case Template.RecognitionType.ICR
                Return True
            Case Template.RecognitionType.OCR
                Return True
            Case Template.RecognitionType.OMR
                Return DirectCast(Me, OMRField).Type = Template.OMRFieldType.Grid
            Case Template.RecognitionType.Image
                Return DirectCast(Me, ImageField).Type = Template.ImageFieldType.DataEntry OrElse DirectCast(Me, ImageField).Type = Template.ImageFieldType.ClipData
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A blank mask returns data unchanged and leaves isCompatible as the caller passed it.
    ''' </summary>
    Public Function ApplyInputMask(ByVal data As String, ByVal strict As Boolean, ByRef isCompatible As Boolean) As String
        Dim mask As String = GetInputMask()
        If String.IsNullOrWhiteSpace(mask) Then Return data
        Return InputMask.ApplyInputMaskFormat(mask, data, strict, isCompatible)
    End Function
    Public Function SplitInputMask() As List(Of String)
        Return InputMask.SplitInputMask(GetInputMask)
    End Function
    ''' <summary>
    ''' Barcode, OCR and ICR copies take only keepKey, so keepLink has no effect for them. Any other
    ''' recognition type throws.
    ''' </summary>
    Public Overloads Function Copy(Optional ByVal keepLink As Boolean = False, Optional ByVal keepKey As Boolean = False) As Field
        Select Case RecognitionType()

            Case Template.RecognitionType.OMR
                Return DirectCast(Me, OMRField).Copy(keepLink, keepKey)

            Case Template.RecognitionType.Image
                Return DirectCast(Me, ImageField).Copy(keepLink, keepKey)

            Case Template.RecognitionType.Barcode
                Return DirectCast(Me, BarcodeField).Copy(keepKey)

            Case Template.RecognitionType.OCR
                Return DirectCast(Me, OCRField).Copy(keepKey)

            Case Template.RecognitionType.ICR
                Return DirectCast(Me, ICRField).Copy(keepKey)

            Case Else
                Throw New InvalidOperationException
        End Select
    End Function
    ''' <summary>
    ''' Gets the total input mask for each field.  For the most part this will equal the Field.Pattern.  
    ''' However, if the field is an OMR field and it is part of a link group, then the input mask is taken from the 
    ''' assembled input masks for all members of the link group.
    ''' </summary>
    ''' <returns>Total input mask</returns>
    Public Function GetInputMask() As String

        'If the field is not an OMR, simply grab the pattern.
        If Not TypeOf Me Is OMRField Then Return Pattern()

        'Now checking to see if we are working with a linked OMR field. If so, we need to combined all 
        'the patterns of the link group.
        If Not IsLinked() Then Return Pattern

        'Getting and looping through the fields in the field's link group.
        Dim linkedFields As List(Of Field) = Me.Fields.GetLinkedFields(DirectCast(Me, OMRField).LinkGroup)

        ' An empty link group yields an empty mask, not this field's own pattern.
        If Not linkedFields.Any Then Return String.Empty

        'The string builder that will be used to create the link group's total pattern.
        Dim linkGroupMask As New System.Text.StringBuilder
        ' Masks are joined in the order GetLinkedFields returns, and every member of the group
        ' gets the same combined mask.
        For Each l As Field In linkedFields : linkGroupMask.Append(l.Pattern) : Next

        Return linkGroupMask.ToString
    End Function

#End Region

#Region "Link Groups"

    Public ReadOnly Property IsLinked() As Boolean
        Get
            ' Only OMR fields can be linked, and a LinkGroup of 0 or less means unlinked.
            Return _RecognitionType = Template.RecognitionType.OMR AndAlso DirectCast(Me, OMRField).LinkGroup > 0
        End Get
    End Property

    ''' <returns><c>True</c> when the field is part of a link group and the link is not first; <c>False</c> otherwise. </returns>
    Public ReadOnly Property IsSubsequentPartOfLinkGroup() As Boolean
        Get
            Return IsLinked AndAlso Not DirectCast(Me, OMRField).LinkStart
        End Get
    End Property

#End Region

#Region "Align"

    ''' <summary>
    ''' Alignment runs on a disposable copy of the page, so no other field on the real page moves.
    ''' The copy's field at this field's index supplies the new coordinates, which requires the copy
    ''' to keep the same field order. If page alignment fails, this field's coordinates are left
    ''' unchanged.
    ''' </summary>
    Public Function Align() As Boolean

        'This method will call the Align() method from the Page class; however, it requires a copy of the page to operate.
        Using p As Page = Fields.Page.Copy(False, False)

            'If the call to Align() fails, then we return false.
            If Not p.Align() Then Return False

            'Declaring a variable of type Field that will be used to hold this field's corresponding field from the 
            'page copy.  We then set this field's corresponding field from the copy to the Field variable "f".
            Dim f As Field = p.Fields(Me.ReturnIndex())

            'After calling Align on the page copy, all fields on that copy page will have shifted in association with the original correct alignment
            'of that page.  Now we just set this field's coordinates to the other cooridnates from the page copy and we are done with alignment.
            Left = f.Left
            Right = f.Right
            Top = f.Top
            Bottom = f.Bottom

            'Finally, returning true because we are assuming at this point that everything went well
            Return True

        End Using

    End Function

#End Region

#Region "Items"


    ''' <param name="ignoreID">Set as true to ignore the ID count; false to NOT</param>
    ''' <returns>The total number of items available in the field not including the ID count</returns>
    Public Function ItemCount(Optional ByVal ignoreID As Boolean = False) As Integer

        'Declaring the variable count as being of type integer.
        Dim count As Integer

        Select Case _RecognitionType

            Case Template.RecognitionType.OMR

                'Creating an object of type OMRField of value equal to this field and setting the obj variable equal 
                'to that value.
                Dim obj As OMRField = DirectCast(Me, OMRField)

                'If the field is linked and is not the first field in the link group, 
                'we want to stop and return zero immediately. 
                If obj.IsLinked AndAlso Not obj.LinkStart AndAlso Not ignoreID Then Return 0

                Select Case obj.Type

                    ' Horizontal counts rows and vertical counts columns. Any other orientation
                    ' leaves the count at 0.
                    Case Template.OMRFieldType.Mult, Template.OMRFieldType.Rank

                        'If the Orientation is set to Horizontal, then set count equal to the NumRows (number of rows) property 
                        'of this Field
                        'If the Orientation is set to Vertical, then set count equal to the NumCols (number of columns) property 
                        'of this Field
                        Select Case _Orientation

                            'If the orientation is neither horizontal nor vertical, then the count stays 0; otherwise, 
                            'if it is horizontal or vertical, then set count equal to the number of rows or columns, respectively.
                            Case Template.FieldOrientation.Horizontal : count = obj.NumRows
                            Case Template.FieldOrientation.Vertical : count = obj.NumCols

                        End Select

                    Case Template.OMRFieldType.Boolean

                        'Setting count equal to the NumMarks propery of this field if the fields type is boolean.
                        count = obj.NumMarks

                    Case Else : count = 1
                End Select

                'End of the OMR Case.

            Case Template.RecognitionType.Barcode

                Dim obj As BarcodeField = DirectCast(Me, BarcodeField)
                ' A barcode yields several items only with more than one column, a non-empty
                ' delimiter and one of the listed types. Otherwise the read is one item.
                If obj.NumCols > 1 AndAlso obj.Delimiter.Length > 0 Then
                    Select Case obj.Type
                        Case Template.BarcodeFieldType.Auto, Template.BarcodeFieldType.Code39, Template.BarcodeFieldType.Code93, Template.BarcodeFieldType.Code128, Template.BarcodeFieldType.PDF417, Template.BarcodeFieldType.DataMatrix, Template.BarcodeFieldType.QRCode, Template.BarcodeFieldType.Code39Extended
                            count = obj.NumCols
                        Case Else
                            count = 1
                    End Select
                Else
                    count = 1
                End If

            Case Template.RecognitionType.Image
                Dim obj As ImageField = DirectCast(Me, ImageField)

                'Conditional check to see if the field type is clip data and if clipAddColumn is true then
                'we need to add ONE extra column int the field item count.
                If obj.Type = Template.ImageFieldType.ClipData Then
                    ' ClipData with ClipAddColumn gives 2 items.
                    count = If(obj.ClipAddColumn, 1 + 1, 1)
                Else
                    count = 1
                End If

            Case Else
                count = 1

        End Select

        'Checking to see if we are excluding in the total item count, and if not we subtract the hidden ID count from count.
        If Not ignoreID Then count -= HiddenIDCount(Template.IDType.Any)

        'If we have the DB set to verify, then we add total number of database columns since they are part of the item list.
        If DBVerify Then
            ' DB return fields are added even when ignoreID is True. Example: a horizontal Mult
            ' field with 5 rows and 2 hidden ID questions gives 3, and a verified DB returning 2
            ' fields makes it 5. The result is not clamped, so hidden IDs can take it below zero.
            count += DB.ReturnFields.Count
        End If

        'Returning the final total item count.
        Return count

    End Function

    Public Function IDCount(Optional idType As Template.IDType = Template.IDType.Any, Optional ByVal visibleOnly As Boolean = False) As Integer
        If idType = Template.IDType.None Then Return 0

        Dim count As Integer
        ' With IDType.Any every question matches, including those whose IDType is None.
        ' visibleOnly keeps only added IDs, and DB return questions are never counted.
        For Each id As Question In Questions.Values
            If id.IDType = idType OrElse idType = Template.IDType.Any Then
                If id.IDAdd OrElse Not visibleOnly Then
                    If Not id.IsDBReturn Then count += 1
                End If
            End If
        Next

        Return count
    End Function

    Public Function HiddenIDCount(Optional idType As Template.IDType = Template.IDType.Any) As Integer
        If idType = Template.IDType.None Then Return 0

        Dim count As Integer
        For Each id As Question In Questions.Values
            ' Here Any matches only questions whose IDType is above 0, and DB return questions are
            ' not excluded.
            If id.IDType = idType OrElse (idType = Template.IDType.Any AndAlso id.IDType > 0) Then
                If id.IDAdd = False Then count += 1
            End If
        Next

        Return count
    End Function

    Public Function GetItemIndex(questionIndex As Integer) As Integer
        ' Item Index
        Dim p As Page = Utilities.GetPage(Me, True)
        Dim f As Field = Me

        ' Get First Field in Group if OMR Link Group
        If f.RecognitionType = Template.RecognitionType.OMR Then
            Dim omr As OMRField = DirectCast(Me, OMRField)
            ' Later members of a link group resolve to the group's first field, because the
            ' group's items are indexed there.
            If omr.IsSubsequentPartOfLinkGroup Then
                Dim firstFieldIndex As Integer = p.LinkFirst(omr.LinkGroup)
                If Not Fields.Exists(firstFieldIndex) Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidLinkGroup)
                f = Fields(firstFieldIndex)
            End If
        End If

        ' Validate Question Index
        If Not f.Questions.Exists(questionIndex) Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingQuestion)

        ' Add Item Count Of All Fields
        Const firstOffset As Integer = -1

        Dim fieldIndex As Integer = f.ReturnIndex
        ' Starting at -1 makes the result zero-based, so the first counted item lands on index 0.
        Dim itemIndex As Integer = firstOffset
        ' Preceding fields use ItemCount with ignoreID False, so later members of link groups add
        ' nothing. This matches the redirect to the group's first field above.
        For i As Integer = 0 To fieldIndex - 1
            itemIndex += Fields(i).ItemCount()
        Next

        ' Add Item Offset
        For i As Integer = 0 To questionIndex
            ' Hidden ID questions take no item slot, while plain questions and added IDs take one
            ' each. Example: earlier fields with 3 and 2 items, where question 0 is a hidden ID,
            ' give -1 + 5 + 1 = 5 for questionIndex 1.
            If f.Questions(i).IDType = Template.IDType.None OrElse f.Questions(i).IDAdd Then
                itemIndex += 1
            End If
        Next

        Return itemIndex
    End Function

#End Region

#Region "Return Index Helper Functions"
    Public Function ReturnIndex() As Integer
        Dim parentFields As Fields = Utilities.GetFields(Me, True)
        ' A field outside any Fields collection has no index, so this throws instead of returning
        ' a position.
        If parentFields Is Nothing Then Throw New NullReferenceException(My.Resources.ExceptionMissingFields())
        Return parentFields.IndexOf(Me.Key)

    End Function
    Public Function ReturnTemplateBasedIndex() As Integer

        ' This is the index across the whole template, built from the page's position and this
        ' field's position within the page.
        Return Utilities.GetTemplate(Me, True).GetItemIndex(Me.Fields.Page.ReturnIndex(), Me.Fields.IndexOf(Me.Key))

    End Function
#End Region

#Region "parent event"
    ''' <summary>
    ''' ByRef lets the handler hand back the owning collection.
    ''' </summary>
    Friend Event GetParent(ByRef parent As Fields)
#End Region


    ''' <summary>
    ''' Answers the Questions collection's request for its owner with this field.
    ''' </summary>
    Private Sub _Questions_GetParent(ByRef parent As Field) Handles _Questions.GetParent
        parent = Me
    End Sub

End Class
