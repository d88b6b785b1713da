Option Explicit On
Option Strict On

' Field class

<Serializable()> Public MustInherit Class Field
Inherits Object


#Region "Constructors"
Protected Sub New()
    MyBase.New()
End Sub
#End Region

#Region "Properties"
Public Property Fields() As Fields
Public Property Attributes() As New Dictionary(Of String, Object)
Public Property Questions() As Questions = New Questions(Me)
Public Property DB() As FieldDB = New FieldDB
''' <summary>
''' Checks run in this order and the first match wins; any other subclass reports None.
''' </summary>
Public ReadOnly Property RecognitionType() As Template.rooRecogType
    Get
        ' Return a value depending on object type
        Select Case True
            Case TypeOf Me Is OMRField : Return Template.rooRecogType.OMR
            Case TypeOf Me Is BarcodeField : Return Template.rooRecogType.Barcode
            Case TypeOf Me Is ImageField : Return Template.rooRecogType.Image
            Case TypeOf Me Is OCRField : Return Template.rooRecogType.OCR
        End Select

        ' Not found, return default
        Return Template.rooRecogType.None
    End Get
End Property
Public ReadOnly Property DBVerify() As Boolean
    Get
        ' Checks that the DB settings hold the values a lookup needs

        ' Set default returned value
        Dim bReturn As Boolean

        ' Ensure proper values within DB object
        If DB IsNot Nothing Then
            ' Either a name or a connect string is enough to reach the source, but the table,
            ' lookup field and replace field must all be set. A null DB gives False.
            If Not String.IsNullOrWhiteSpace(DB.Name) OrElse Not String.IsNullOrWhiteSpace(DB.Connect) Then
                If Not String.IsNullOrWhiteSpace(DB.Table) AndAlso
                    Not String.IsNullOrWhiteSpace(DB.LookupField) AndAlso
                    Not String.IsNullOrWhiteSpace(DB.ReplaceField) Then

                    ' Return values exist
                    bReturn = True
                End If
            End If
        End If

        ' Return default
        Return bReturn
    End Get
End Property
Public Property Orientation() As Template.rooFieldOrientation = Template.rooFieldOrientation.None
Public Property DataType() As Template.rooDataType = Template.rooDataType.None
Public Property FieldName() As String = String.Empty
Public Property Top() As Short
Public Property Left() As Short
Public Property Bottom() As Short
Public Property Right() As Short
Public ReadOnly Property Width() As Short
    Get
        ' Negative when Right is less than Left, since nothing clamps it; a result outside the
        ' Short range throws OverflowException.
        Return CShort(Right - Left)
    End Get
End Property
Public ReadOnly Property Height() As Short
    Get
        Return CShort(Bottom - Top)
    End Get
End Property
Public Property [Read]() As Boolean = True
Public Property Threshold() As Short
Public Property Key() As String = String.Empty
Public Property Tag() As String = String.Empty
#End Region

#Region "Methods"
Public Function ItemCount() As Integer
    Return ItemCount(False)
End Function
''' <summary>
''' bIgnoreID also turns off the skipping of link-chain followers, so with True a follower
''' counts like any other field.
''' </summary>
Public Function ItemCount(ByVal bIgnoreID As Boolean) As Integer
    ' Return the total item count based on fields data
    Try
        Dim iReturn As Integer

        ' Adds the item count to a specific field according to the field type
        Select Case True
            Case TypeOf Me Is OMRField
                With DirectCast(Me, OMRField)
                    ' Ignore follower fields in link chains
                    If .LinkGroup > 0 AndAlso Not .LinkStart AndAlso Not bIgnoreID Then Return 0

                    ' Switch to type specifics
                    Select Case .Type
                        ' Mult and Rank return at once, so hidden IDs are not subtracted and
                        ' DB return fields are not added for them.
                        Case Template.rooOMRFieldType.Mult, Template.rooOMRFieldType.Rank
                            ' Establish whether the orientation is vertical or horizontal
                            Select Case Orientation
                                ' Horizontal fields give one column per row, vertical ones one
                                ' per column. Any other orientation leaves the count at 0
                                ' before the ID and DB adjustments.
                                Case Template.rooFieldOrientation.Horizontal : Return .NumRows
                                Case Template.rooFieldOrientation.Vertical : Return .NumCols
                            End Select
                        Case Template.rooOMRFieldType.Boolean
                            iReturn = .NumMarks
                        Case Else
                            iReturn = 1
                    End Select
                End With
            Case TypeOf Me Is BarcodeField
                With DirectCast(Me, BarcodeField)
                    ' Return as defined
                    If .NumCols > 1 AndAlso Len(.Delimiter) > 0 Then
                        Select Case .Type
                            Case Template.rooBarcodeFieldType.Auto, _
                                Template.rooBarcodeFieldType.Code39, Template.rooBarcodeFieldType.Code39Extended, Template.rooBarcodeFieldType.Code93, _
                                Template.rooBarcodeFieldType.Code128, Template.rooBarcodeFieldType.PDF417, _
                                Template.rooBarcodeFieldType.DataMatrix, Template.rooBarcodeFieldType.QRCode

                                iReturn = .NumCols

                            Case Else
                                iReturn = 1
                        End Select
                    Else
                        iReturn = 1
                    End If
                End With
            Case TypeOf Me Is ImageField
                With DirectCast(Me, ImageField)
                    Select Case .Type
                        Case Template.rooImageFieldType.ClipData
                            ' A clip with ClipAddColumn takes two columns, otherwise one.
                            iReturn = CInt(IIf(.ClipAddColumn, 2, 1))
                        Case Else
                            iReturn = 1
                    End Select
                End With
            Case Else
                iReturn = 1
        End Select

        ' Remove the ID count
        If Not bIgnoreID Then iReturn -= HiddenIDCount()

        ' Remove the DB fields and add THE DB returns
        If DBVerify Then iReturn += DB.ReturnFields.Count

        ' Return the final answer
        Return iReturn
    Catch ex As Exception
        Throw
    End Try
End Function
Public Function IDCount() As Integer
    Return IDCount(Template.rooIDType.Any, False)
End Function
Public Function IDCount(ByVal eIDType As Template.rooIDType) As Integer
    Return IDCount(eIDType, False)
End Function
''' <summary>
''' Counts questions of the given ID type, or of every type for Any. With bVisibleOnly only
''' IDAdd questions count, and DB return questions never count.
''' </summary>
Public Function IDCount(ByVal eIDType As Template.rooIDType, ByVal bVisibleOnly As Boolean) As Integer
    ' Gets the number of IDs each Field represents based on the rooIDContents value and IDAdd properties
    Try
        Dim iReturn As Integer

        If eIDType = Template.rooIDType.None Then Return 0

        ' Loop through the questions counting the ids
        For Each Q As Question In Questions
            If Q.IDType = eIDType OrElse eIDType = Template.rooIDType.Any Then
                ' Add in the number of questions that have this ID type
                If Q.IDAdd OrElse Not bVisibleOnly Then
                    ' Add to the total
                    If Q.IsDBReturn = False Then
                        iReturn += 1
                    End If
                End If
            End If
        Next

        Return iReturn
    Catch ex As Exception
        Throw
    End Try
End Function
Public Function HiddenIDCount() As Integer
    Return HiddenIDCount(Template.rooIDType.Any)
End Function
Public Function HiddenIDCount(ByVal eIDType As Template.rooIDType) As Integer
    ' Gets the number DB ID fields, which are not visible
    Try
        Dim iReturn As Integer

        If eIDType = Template.rooIDType.None Then Return 0

        For Each Q As Question In Questions
            ' For Any, only questions with an IDType above zero count. For a specific type,
            ' only questions of that type count.
            If Q.IDType <> eIDType AndAlso (eIDType <> Template.rooIDType.Any OrElse Q.IDType <= 0) Then _
                Continue For

            If Not Q.IDAdd Then iReturn += 1
        Next

        Return iReturn
    Catch ex As Exception
        Throw
    End Try
End Function
Public Function Copy() As Field
    ' Copies the field (and questions) returning the new copy
    Return Copy(False, False)
End Function
Public Function Copy(ByVal bKeepLink As Boolean) As Field
    ' Copies the field (and questions) returning the new copy
    Return Copy(bKeepLink, False)
End Function
''' <summary>
''' Keys are replaced unless bKeepKey, so the copy and its questions do not share keys with the
''' source.
''' </summary>
Public Function Copy(ByVal bKeepLink As Boolean, ByVal bKeepKey As Boolean) As Field
    Try
        Dim NewField As Field = Utilities.Copy(Of Field)(Me)

        ' Generate a new key, if specified
        If Not bKeepKey Then
            NewField.Key = Guid.NewGuid.ToString

            ' Apply the same to the questions
            For Each Q As Question In NewField.Questions
                Q.Key = Guid.NewGuid.ToString
            Next
        End If

        ' Clear the link group and start fields
        If Not bKeepLink Then
            ' Select based on type
            Select Case True
                ' The type test is made on Me while the cast is made on the copy, so the copy
                ' must be an OMRField whenever Me is one.
                Case TypeOf Me Is OMRField : With DirectCast(NewField, OMRField)
                        .LinkGroup = 0
                        .LinkStart = False
                    End With
            End Select
        End If

        Return NewField
    Catch ex As Exception
        Throw
    End Try
End Function
''' <summary>
''' The result is zero-based and counts the columns of earlier fields on this page, not across
''' the template.
''' </summary>
Public Function GetItemIndex(ByVal iQuestionIndex As Integer) As Integer
    ' Returns the template based item index for supplied question index
    Try
        If Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingFields)
        If Fields.Page Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPage)

        ' If link group then retrieve the first field
        Dim F As Field
        ' A follower in a link chain shares the columns of the chain's first field, so the
        ' position is worked out from that field.
        If TypeOf Me Is OMRField AndAlso DirectCast(Me, OMRField).LinkGroup <> 0 AndAlso Not DirectCast(Me, OMRField).LinkStart Then
            Dim idxLinkFirst As Integer = Fields.Page.LinkFirst(DirectCast(Me, OMRField).LinkGroup)
            If Not Fields.Exists(idxLinkFirst) Then Throw New InvalidOperationException(My.Resources.ExceptionInvalidLinkGroup)
            F = Fields.Item(idxLinkFirst)
        Else
            F = Me
        End If

        ' Only iQuestionIndex is checked, yet every question from 0 up to it is read below.
        If Not F.Questions.Exists(iQuestionIndex) Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingQuestion)

        ' Obtain the field index on the page
        Dim idxPage As Integer = F.ReturnIndex
        ' Starting at -1 makes the result zero-based. For example, earlier fields with 3 and 2
        ' columns bring it to 4; questions 0 and 1, both visible, then give 6.
        Dim iIndex As Integer = -1
        For idxP As Integer = 0 To idxPage - 1
            iIndex += Fields.Item(idxP).ItemCount
        Next
        For idxQ As Integer = 0 To iQuestionIndex
            ' Hidden ID questions take no column, so they do not move the index.
            If F.Questions(idxQ).IDType <> Template.rooIDType.None AndAlso Not F.Questions(idxQ).IDAdd Then Continue For
            iIndex += 1
        Next

        Return iIndex
    Catch ex As Exception
        Throw
    End Try
End Function
Public Function ReturnIndex() As Integer
    ' Return the index of the field on the page
    Try
        If Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingFields)

        ' Use search method
        Return Fields.IndexOf(Me)
    Catch ex As Exception
        Throw
    End Try
End Function
Public Function ReturnTemplateBasedIndex() As Integer
    ' Returns this field's template based index
    Try
        If Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingFields)
        If Fields.Page Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPage)
        If Fields.Page.Pages Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPages)
        If Fields.Page.Pages.Template Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingTemplate)

        ' Needs the whole Fields, Page, Pages and Template chain, which the checks above
        ' enforce.
        Return Fields.Page.Pages.Template.GetItemIndex(Fields.Page.ReturnIndex, Fields.IndexOf(Me))
    Catch ex As Exception
        Throw
    End Try
End Function
#End Region


#Region "Structures"
<Serializable()> Public Class FieldDB
    ' DB attributes for field
    Inherits Object
    Public Property Name() As String
    Public Property Catalog() As String
    Public Property Table() As String
    Public Property LookupField() As String
    Public Property ReplaceField() As String
    Public Property ReturnFields() As New List(Of String)
    Public Property Type() As Integer
    Public Property Connect() As String
    Public Property DirectoryBased() As Boolean
    Public Property DSNBased() As Boolean
    Public Property DSNName() As String
    Public Property User() As String
    Public Property Password() As String
    Public Property Valid() As Boolean
End Class
<Serializable()> Public Class FieldExtra
    Inherits List(Of Short)

#Region "Constructors"
    Public Sub New()
        ' Call base constructor
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Tab is the default delimiter.
    ''' </summary>
    Public Function AsString() As String
        Return AsString(vbTab)
    End Function
    Public Function AsString(ByVal Delimiter As String) As String
        ' Create a delimited string based on the values of this list object
        Try
            Dim sbReturn As New Text.StringBuilder
            For Each Item As Short In Me
                sbReturn.Append(Item.ToString + Delimiter)
            Next

            ' Trim the delimiter at the end
            Dim sReturn As String = sbReturn.ToString
            ' Every item is followed by the delimiter, so the last one is cut off. For
            ' example, {1, 2, 3} with a comma gives "1,2,3". An empty list gives an empty
            ' string.
            If sReturn.Length > 0 Then sReturn = sReturn.Substring(0, sReturn.Length - Delimiter.Length)

            ' Return the string
            Return sReturn
        Catch
            ' Any failure, such as a Nothing delimiter on a non-empty list, yields an empty
            ' string instead of throwing.
            Return String.Empty
        End Try
    End Function
    Public Function AddDelimitedString(ByVal Items As String) As Boolean
        Return AddDelimitedString(Items, vbTab)
    End Function
    Public Function AddDelimitedString(ByVal Items As String, ByVal Delimiter As String) As Boolean
        ' Add a delimited set to this list object
        Try
            ' Split returns one empty element for an empty string, so empty input adds a
            ' single 0.
            Dim asFields As String() = Split(Items, Delimiter)
            For Each sItem As String In asFields
                ' Val reads only the leading number, so text that is not numeric gives 0. A
                ' fractional value such as "1.6" rounds to 2. Values outside the Short range
                ' throw, and items added before the failure stay in the list.
                Me.Add(CType(Val(sItem), Short))
            Next

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

End Class
#End Region

End Class
<Serializable()> Public Class OCRField
Inherits Field

#Region "Constructors"
Public Sub New(ByVal Parent As Fields)
    ' Call base constructor
    MyBase.New()

    ' Assign the pages parent
    Me.Fields = DirectCast(Parent, Fields)
End Sub
''' <summary>
''' Only this constructor sets the threshold; the one that takes a parent leaves it at 0.
''' </summary>
Public Sub New()
    ' Call base constructor
    MyBase.New()

    ' Assign default values
    Me.Threshold = 70
End Sub
#End Region

#Region "Properties"
Public Property Type() As Template.rooOCRFieldType = Template.rooOCRFieldType.None
#End Region

End Class
<Serializable()> Public Class ImageField
Inherits Field

#Region "Constructors"
Public Sub New(ByVal Parent As Fields)
    ' Call base constructor
    MyBase.New()

    ' Assign the pages parent
    Me.Fields = DirectCast(Parent, Fields)
End Sub
''' <summary>
''' Only this constructor sets the threshold; the one that takes a parent leaves it at 0.
''' </summary>
Public Sub New()
    ' Call base constructor
    MyBase.New()

    ' Assign default values
    Me.Threshold = 3
End Sub
#End Region

#Region "Properties"
Public Property Type() As Template.rooImageFieldType = Template.rooImageFieldType.None
Public Property AutoDetect() As Boolean
Public Property ClipCompression() As Template.rooImageClipCompression = Template.rooImageClipCompression.Group4
Public Property ClipType() As Template.rooImageClipType = Template.rooImageClipType.TIF
Public Property ClipFile() As String = String.Empty
Public Property ClipAddColumn() As Boolean
Public Property LinkValue() As String = String.Empty
Public Property LinkQuestionKey() As String = String.Empty
Public Property DefaultFill() As String = String.Empty
Public Property AutoIncrement() As Boolean
''' <summary>
''' -1 marks a field that is not yet registered, which IsRegistered relies on.
''' </summary>
Public Property FillValue() As Integer = -1
#End Region

#Region "Methods"
Public Function IsRegistered() As Boolean
    ' Returns the whether the field has been registered
    Try
        Return (FillValue > -1)
    Catch ex As Exception
        Throw
    End Try
End Function
''' <summary>
''' The value is returned only and is not written to FillValue. A failed image load returns 0.
''' </summary>
Public Function Register() As Integer
    ' Returns the fill value once the image has read and registered
    Try
        Dim sColorFile As String = String.Empty
        Dim bRemoveColorFile As Boolean

        ' Must be a fixed size image
        If AutoDetect = False Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingAutoDetect)
        If Fields Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingFields)
        If Fields.Page Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPage)
        If Fields.Page.Pages Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingPages)
        If Fields.Page.Pages.Template Is Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionFieldMissingTemplate)

        ' Check if we should drop out the color in this image
        If Fields.Page.DropOutColor <> Template.rooTemplateDropOutColor.None Then
            ' Drop the color and work on the black and white image
            sColorFile = Utilities.ConvertToBW(Fields.Page)
        End If

        ' If no converted file was made, or its path does not exist, the page image is read as
        ' it is, and nothing is deleted afterwards.
        If Not System.IO.File.Exists(sColorFile) Then
            ' Use the original
            sColorFile = Fields.Page.ImageFile
        Else
            ' Only the converted file is marked for deletion, never the page image.
            bRemoveColorFile = True
        End If

        ' Set the fill value default
        Dim iFillValue As Integer
        ' The image is unloaded even when loading failed. The lock is held until then, so the
        ' next caller starts with no image loaded.
        Try
            SyncLock Template.ImageLock
                Try
                    ' Only one call at a time may access the image
                    If Utilities.LoadImage(sColorFile, CShort(Fields.Page.XDPI), CShort(Fields.Page.YDPI), CShort(Fields.Page.ImageWidth), CShort(Fields.Page.ImageHeight)) Then
                        ' Obtain the fill value from the image
                        iFillValue = Utilities.RegisterImage(Me)
                    End If
                Finally
                    ' Unload the image
                    Externs.CUnloadImage()
                End Try
            End SyncLock
        Finally
            ' Delete the file
            If bRemoveColorFile Then If IO.File.Exists(sColorFile) Then IO.File.Delete(sColorFile)
        End Try

        ' Return the answer
        Return iFillValue
    Catch ex As Exception
        Throw
    End Try
End Function
#End Region

End Class
<Serializable()> Public Class BarcodeField
Inherits Field

#Region "Constructors"
Public Sub New(ByVal Parent As Fields)
    ' Call base constructor
    MyBase.New()

    ' Assign the pages parent
    Me.Fields = DirectCast(Parent, Fields)
End Sub
Public Sub New()
    ' Call base constructor
    MyBase.New()
End Sub
#End Region

#Region "Properties"
Public Property Type() As Template.rooBarcodeFieldType = Template.rooBarcodeFieldType.None
Public Property Distance() As Short
Public Property Length() As Short
Public Property NumCols() As Short
Public Property Delimiter() As String = String.Empty
#End Region

End Class
