' Defines the abstract base for printable items. The constructor fixes the item kind, and the Data
' setter normalizes line breaks through FormatNewLineCharacters. Size and MaxSize work together so
' that a non-empty maximum always clamps the stored size.
Imports System.ComponentModel
Imports System.Drawing

<Serializable>
<EditorBrowsable(EditorBrowsableState.Never)>
Public MustInherit Class Element

    Public Enum ElementType
        Text
        Barcode1D
        Barcode2D
        Image
        Shape
    End Enum

    Protected _MaxSize As Size
    Protected _Size As New Size(0, 0)

    Protected Sub New(Value As String, Type As ElementType)
        _Type = Type
        Data = Value
    End Sub

    Public Property IsDebugElement As Boolean

    Public Overridable Property Data As String
        Get
            Return _Data
        End Get
        Set(value As String)
            If (value Is Nothing) Then
                _Data = String.Empty
            Else
                _Data = FormatNewLineCharacters(value)
            End If
        End Set
    End Property
    Private _Data As String = String.Empty

    Public Property Fill As FillableElement = New FillableElement()

    Public Property WrapText As Boolean = True

    Public Property Location As Point = New Point()

    Public Property PrintPages As New List(Of Integer)

    ''' <summary>
    ''' Each dimension is capped separately, and an empty MaxSize (0 by 0) turns capping off. With
    ''' MaxSize 100x50, assigning 120x40 stores 100x40.
    ''' </summary>
    Public Overridable Property Size As Size
        Get
            Return _Size
        End Get
        Set(value As Size)
            If (Not _MaxSize.IsEmpty) Then
                value = New Size(Math.Min(value.Width, _MaxSize.Width), Math.Min(value.Height, _MaxSize.Height))
            End If
            _Size = value
        End Set
    End Property
    Public Overridable Property MaxSize As Size
        Get
            Return _MaxSize
        End Get
        Set(value As Size)
            _MaxSize = value
            ' Reassigning the current size sends it back through the Size setter, so a lowered
            ' maximum clamps it at once.
            Size = _Size
        End Set
    End Property

    Public ReadOnly Property Type As ElementType

End Class
