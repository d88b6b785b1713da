''' <summary>
''' Keyed, ordered collection of fields. The owning page is not stored; it is requested through
''' GetParent each time Page is read.
''' </summary>
Public Class Fields
	Inherits CollectionBase(Of String, Field)

    ''' <summary>Occurs when parent reference is being retrieved.</summary>
    Friend Event GetParent(ByRef parent As Page)

	''' <summary>
	''' Gets the parent page of this collection.
	''' </summary>
	''' <value>The parent page.</value>
	Public ReadOnly Property Page() As Page
		Get
			Dim parent As Page = Nothing
			' If no handler is attached, parent stays Nothing, so Page can return Nothing.
			RaiseEvent GetParent(parent)
			Return parent
		End Get
	End Property

	''' <summary>
	''' Gets a list of OMR fields in this collection that are linked to each other.
	''' </summary>
	''' <param name="linkGroup">The ID of the link group.</param>
    Public Function GetLinkedFields(ByVal linkGroup As Integer) As List(Of Field)
        ' An empty collection yields a new empty list, never Nothing.
        If (Not Me.Any()) Then Return New List(Of Field)()

        ' The type test runs before the cast, so non-OMR fields are skipped rather than failing
        ' the cast.
        Return Values.FindAll(Function(omrField) TypeOf omrField Is OMRField AndAlso (DirectCast(omrField, OMRField)).LinkGroup = linkGroup)
    End Function

	''' <summary>
	''' Creates a copy of this collection.
	''' </summary>
	''' <param name="keepLinks">If True, fields in this collection that are part of a link
	''' group will be left as they are. If False, linked fields will be converted
	''' to dependent fields.</param>
	''' <param name="keepKey">Specifies whether or not copied fields should use the original key.
	''' If not, a unique key will be generated for the new collection.</param>
    Public Function Copy(Optional ByVal keepLinks As Boolean = True, Optional ByVal keepKey As Boolean = True) As Fields
        Dim copiedFields As New Fields()

        For Each field In Values
            ' Only OMR and image fields take keepLinks. A recognition type not listed here is left
            ' out of the copy.
            Select Case field.RecognitionType
                Case Template.RecognitionType.OMR
                    copiedFields.Add((DirectCast(field, OMRField)).Copy(keepLinks, keepKey))
                    Exit Select
                Case Template.RecognitionType.Image
                    copiedFields.Add((DirectCast(field, ImageField)).Copy(keepLinks, keepKey))
                    Exit Select
                Case Template.RecognitionType.Barcode
                    copiedFields.Add((DirectCast(field, BarcodeField)).Copy(keepKey))
                    Exit Select
                Case Template.RecognitionType.OCR
                    copiedFields.Add((DirectCast(field, OCRField)).Copy(keepKey))
                    Exit Select
                Case Template.RecognitionType.ICR
                    copiedFields.Add((DirectCast(field, ICRField)).Copy(keepKey))
                    Exit Select
            End Select
        Next

        Return copiedFields
    End Function

    ''' <summary>
    ''' Inserts a field that was copied from another collection.
    ''' </summary>
    ''' <param name="index">The index to insert the new field at.</param>
    ''' <param name="field">The field to insert.</param>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal field As Field)
        ' The new field goes before the field currently at index.
        Dim key As String = KeyFromIndex(index)
        Add(field, key)
    End Sub

    ''' <summary>
    ''' Adds a range of fields.
    ''' </summary>
    ''' <param name="fields">A collecion of fields to add.</param>
    Public Sub AddRange(ByVal fields As Fields)
        If fields Is Nothing Then Throw New ArgumentNullException("fields")

        ' Links are always converted and original keys kept, whatever the source collection's
        ' settings.
        For Each field As Field In fields.Values
            Select Case field.RecognitionType
                Case Template.RecognitionType.OMR
                    Add((DirectCast(field, OMRField)).Copy(False, True))
                    Exit Select
                Case Template.RecognitionType.Image
                    Add((DirectCast(field, ImageField)).Copy(False, True))
                    Exit Select
                Case Template.RecognitionType.Barcode
                    Add((DirectCast(field, BarcodeField)).Copy(True))
                    Exit Select
                Case Template.RecognitionType.OCR
                    Add((DirectCast(field, OCRField)).Copy(True))
                    Exit Select
                Case Template.RecognitionType.ICR
                    Add((DirectCast(field, ICRField)).Copy(True))
                    Exit Select
            End Select
        Next field
    End Sub

    ''' <summary>
    ''' beforeKey wins over afterKey. A value that passes IsNumeric, including a numeric string, is
    ''' treated as an index rather than a key.
    ''' </summary>
    Public Overloads Sub Add(ByVal field As Field, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If (field Is Nothing) Then Throw New ArgumentNullException("field")

        'check security code
        Utilities.CheckAuthentication(Me)

        ' handle special cases
        If beforeKey IsNot Nothing Then
            If IsNumeric(beforeKey) Then beforeKey = KeyFromIndex(CInt(beforeKey))
            If (Not Exists(beforeKey)) Then Throw New KeyNotFoundException("beforeKey")

            Dim index As Integer = IndexOf(CStr(beforeKey))
            MyBase.Insert(index, field.Key, field)
        ElseIf afterKey IsNot Nothing Then
            If IsNumeric(afterKey) Then afterKey = KeyFromIndex(CInt(afterKey))
            If (Not Exists(afterKey)) Then Throw New KeyNotFoundException("afterKey")

            Dim index As Integer = IndexOf(CStr(afterKey)) + 1
            ' Inserting after the last field is an append, so it goes through the plain Add.
            If index >= MyBase.Count Then
                Add(field.Key, field, Nothing, Nothing)
            Else
                MyBase.Insert(index, field.Key, field)
            End If
        Else
            Add(field.Key, field, Nothing, Nothing)
        End If

        ' Wired only after the field is in the collection, so the field can find its owner. The
        ' Remove overloads detach it again.
        AddHandler field.GetParent, AddressOf Item_GetParent
    End Sub

    Public Overloads Sub Remove(ByVal index As Integer)
        ' Detach while the item can still be looked up by index.
        RemoveHandler MyBase.Item(index).GetParent, AddressOf Item_GetParent
        MyBase.Remove(index)
    End Sub

    Public Overloads Sub Remove(ByVal key As String)
        RemoveHandler MyBase.Item(key).GetParent, AddressOf Item_GetParent
        MyBase.Remove(key)
    End Sub

    Public Overloads Sub Remove(ByVal id As Object)
		Dim item = MyBase.Item(id)
		RemoveHandler item.GetParent, AddressOf Item_GetParent
		MyBase.Remove(item.Key)
	End Sub

    Public Overloads Sub Clear()
        ' Keys are snapshotted because Remove changes the collection during the loop.
        Dim keys As String() = MyBase.Keys.ToArray()
        For Each key As String In keys
            Remove(key)
        Next
    End Sub

    ' handles GetParent event from its fields
    Private Sub Item_GetParent(ByRef parent As Fields)
        parent = Me
    End Sub

End Class
