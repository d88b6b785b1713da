' Presents a FieldExtra list of Short values to COM as a 1-based collection, turning each COM
' index into the zero-based position that FieldExtra uses. The named properties give fixed
' meanings to the first five slots through the private ExtraPosition enum. They address Base
' directly, so they skip the index shift. All data lives in Base, and the wrapper only converts
' indexes and forwards calls.
Imports System.Runtime.InteropServices

<ComClass(OfficeFieldExtra.ClassId, OfficeFieldExtra.InterfaceId, OfficeFieldExtra.EventsId)>
Public Class OfficeFieldExtra
    Public Const ClassId As String = "4cedb5a4-6556-43fe-a13e-46ee80ff55b0"
    Public Const InterfaceId As String = "a2b75ae9-78e6-4be0-bfaa-e0bfc8445315"
    Public Const EventsId As String = "23d20987-ec50-447c-a754-37faa0d6dc57"

    <ComVisible(False)>
    Public ReadOnly Property Base() As FieldExtra

    ''' <summary>
    ''' These are zero-based slots in Base. For example, Width is position 1, which COM callers
    ''' reach as Item(2).
    ''' </summary>
    Private Enum ExtraPosition
        Height = 0
        Width = 1
        Filled = 2
        Top = 3
        Left = 4
    End Enum

    Sub New()
        Me.New(New FieldExtra)
    End Sub

    Sub New(ByVal extra As FieldExtra)
        Me._Base = extra
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.Base.Count
        End Get
    End Property

    ''' <summary>
    ''' Index 1 maps to position 0, so Item(1) returns the same value as AverageMarkHeight.
    ''' </summary>
    Public Default Property Item(ByVal index As Integer) As Short
        Get
            index -= 1  'ComTypes are 1 based
            Return Me.Base(index)
        End Get
        Set(ByVal value As Short)
            index -= 1  'ComTypes are 1 based
            Me.Base(index) = value
        End Set
    End Property

    Public Property AverageMarkHeight() As Short
        Get
            Return Me.Base(ExtraPosition.Height)
        End Get
        Set(ByVal value As Short)
            Me.Base(ExtraPosition.Height) = value
        End Set
    End Property

    Public Property AverageMarkWidth() As Short
        Get
            Return Me.Base(ExtraPosition.Width)
        End Get
        Set(ByVal value As Short)
            Me.Base(ExtraPosition.Width) = value
        End Set
    End Property

    Public Property AveragePerecentFilled() As Short
        Get
            Return Me.Base(ExtraPosition.Filled)
        End Get
        Set(ByVal value As Short)
            Me.Base(ExtraPosition.Filled) = value
        End Set
    End Property

    Public Property AbsoluteTopPosition() As Short
        Get
            Return Me.Base(ExtraPosition.Top)
        End Get
        Set(ByVal value As Short)
            Me.Base(ExtraPosition.Top) = value
        End Set
    End Property

    Public Property AbsoluteLeftPosition() As Short
        Get
            Return Me.Base(ExtraPosition.Left)
        End Get
        Set(ByVal value As Short)
            Me.Base(ExtraPosition.Left) = value
        End Set
    End Property

    Public Sub Add(ByVal item As Short)
        Me.Base.Add(item)
    End Sub

    ''' <summary>
    ''' ToList turns the array into a list, and its items are appended in order after the existing
    ''' ones.
    ''' </summary>
    Sub AddArray(ByRef items() As Short)
        Me.Base.AddRange(items.ToList)
    End Sub

    Function AddDelimitedString(ByVal items As String, Optional ByVal delimiter As String = vbTab) As Boolean
        Return Me.Base.AddDelimitedString(items, delimiter)
    End Function

    ''' <summary>
    ''' Checks a 1-based index against Count without reading any value. With Count 3, indexes 1 to 3
    ''' give True and 0 or 4 give False. An empty list gives False for every index.
    ''' </summary>
    Public Function Exists(ByVal index As Integer) As Boolean
        If Not Me.Base.Any() Then Return False
        If index < 1 Then Return False
        If index > Me.Base.Count Then Return False
        Return True
    End Function

    Public Function Contains(ByVal item As Short) As Boolean
        Return Me.Base.Contains(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As Short)
        index -= 1  'ComTypes are 1 based
        Me.Base.Insert(index, item)
    End Sub

    ''' <summary>
    ''' Takes a 1-based position, not a value, so Remove(2) drops the second element whatever it
    ''' holds.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        index -= 1  'ComTypes are 1 based
        Me.Base.RemoveAt(index)
    End Sub

    Public Sub RemoveAll()
        Me.Base.Clear()
    End Sub

    Public Function AsString(ByVal delimiter As String) As String
        Return Me.Base.AsString(delimiter)
    End Function

    ''' <summary>
    ''' ToArray returns a separate array, so changes to it leave Base untouched.
    ''' </summary>
    Public Function AsArray() As Short()
        Return Me.Base.ToArray
    End Function

End Class
