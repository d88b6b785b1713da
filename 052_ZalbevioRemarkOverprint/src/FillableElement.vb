' Holds the fill-in settings of an element: bubble shape, fill style, offsets, orientation and
' child form fields. DeepClone produces an independent copy of these settings.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Zalbevio.Remark.DeepCloning

<Serializable>
<EditorBrowsable(EditorBrowsableState.Never)>
Public Class FillableElement
    Implements IDeepCloneable(Of FillableElement)

    Public Enum FillStyles
        None
        TextEntry
        MultiSelection
        SingleSelection
    End Enum

    Public Enum BubbleShapes
        Rectangle = -1
        Cross = 0
        Check = 1
        Circular = 2
        Diamond = 5
        Square = 6
        Star = 7
    End Enum

    Public Property BubbleShape As BubbleShapes = BubbleShapes.Circular
    Public Property Style As FillStyles = FillStyles.None
    Public Property SchemaLength As Integer
    Public Property LocationOffset As Point = New Point(0, 0)
    Public Property SizeOffset As Size = New Size(0, 0)
    Public Property Orientation As Orientation = New Orientation()
    Public Property Fields As List(Of FormFieldElement) = New List(Of FormFieldElement)
    Public Property IsPresluggable As Boolean

#Region "DeepCloneable"

    ''' <summary>
    ''' Names the eight properties that DeepClone copies, and Enforce runs at the start of each
    ''' clone. A property added to the class belongs both in this list and in the copy below.
    ''' </summary>
    Private Shared ReadOnly Property DeepCloneInvariant() As DeepCloneInvariant(Of FillableElement) = New DeepCloneInvariant(Of FillableElement)(New String() {
        NameOf(BubbleShape),
        NameOf(Fields),
        NameOf(IsPresluggable),
        NameOf(LocationOffset),
        NameOf(Orientation),
        NameOf(SchemaLength),
        NameOf(SizeOffset),
        NameOf(Style)
    })

    Public Function DeepClone() As FillableElement Implements IDeepCloneable(Of FillableElement).DeepClone
        DeepCloneInvariant.Enforce()

        ' Fields gets a new list holding a DeepClone of each field, so edits to the copy's fields
        ' leave the source untouched. Point and Size values are structures and are copied on
        ' assignment.
        Return New FillableElement() With {
            .BubbleShape = BubbleShape,
            .Fields = New List(Of FormFieldElement)(Fields.Select(Function([field]) [field].DeepClone())),
            .IsPresluggable = IsPresluggable,
            .LocationOffset = LocationOffset,
            .Orientation = Orientation,
            .SchemaLength = SchemaLength,
            .SizeOffset = SizeOffset,
            .Style = Style
        }
    End Function

#End Region

End Class
