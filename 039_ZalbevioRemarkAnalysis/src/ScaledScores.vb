Option Explicit On

Imports System.Text
Imports Open.Collections

''' <summary>
''' Keys are strings. Find, Clear and Copy all go through Keys(), so they follow the base
''' collection's enumeration order.
''' </summary>
Public Class ScaledScores
    Inherits CollectionBase(Of String, ScaledScore)   ' The SemVar is primary Key.

#Region "Events"

    ''' <summary> The Deleted event fires an object when it is removed from the collection. </summary>
    Public Event Deleted(ByVal id As String)
#End Region

#Region "Methods"

    ''' <summary>
    ''' This method will remove the object from the collection.
    ''' </summary>
    ''' <param name="id">The ID of the object to be removed from the collection.</param>
    Public Overloads Sub Remove(ByVal id As Object)

        ' call base class to complete the remove
        MyBase.Remove(id)

        RaiseEvent Deleted(CType(id, String))

    End Sub

    ''' <summary> This method will remove all objects from the collection. </summary>
    Public Overloads Sub Clear()

        ' remove all of the items
        For Each obj As String In Keys()

            ' This calls MyBase.Remove rather than this class's Remove, which would raise
            ' Deleted a second time.
            MyBase.Remove(obj)

            ' Deleted is raised after the item is gone, so handlers no longer see it in the
            ' collection.
            RaiseEvent Deleted(obj)

        Next

    End Sub

    ''' <summary> Prefered way to find. </summary>
    Public Function Find(ByVal name As String, Optional ByVal caseSensitive As Boolean = True) As String

        ' If several scores share a name, the first one in enumeration order wins.
        Dim rv = Me.FirstOrDefault(Function(_Item) String.Equals(_Item.Value.Name, name, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)))
        ' FirstOrDefault returns an empty pair when nothing matches, so comparing against one
        ' tells a miss from a hit.
        If (Not rv.Equals(New KeyValuePair(Of String, ScaledScore)())) Then
            Return rv.Key
        End If

        ' An empty string means no match, so callers should test for empty rather than
        ' Nothing.
        Return String.Empty

    End Function

    ''' <summary>
    ''' The copy uses the same keys, but it has none of this instance's Deleted handlers.
    ''' </summary>
    Public Function Copy() As ScaledScores

        ' create a new scales
        Dim scales As New ScaledScores

        ' go thru all scales - clone them in the new scales
        For Each id As Object In Keys()

            ' copy the scales and add it to the new collection - use the same ID that is used in the src scales
            scales.Add(id, Me(id).Copy)

        Next

        ' return the new scales object
        Return scales

    End Function

    ''' <summary> Loads the contents of the ScaledScores object from a string. </summary>
    Public Sub LoadFromString(ByVal scales As String)

        ' remove any existing items from the scales collection
        Me.Clear()

        ' are we loading content from the string?
        If (Not String.IsNullOrWhiteSpace(scales)) Then

            ' split the string into scales
            Dim list As String() = Split(scales, vbVerticalTab)

            ' for each scale in the string
            For i As Integer = list.GetLowerBound(0) To list.GetUpperBound(0)

                ' add the scale to the scales collection
                Me.Add(Guid.NewGuid.ToString(), New ScaledScore(list(i)))

            Next

        End If

    End Sub

    ''' <summary> Serializes the contents of the object as a string. </summary>
    Public Function SaveToString(Optional ByVal delimiter As String = "=", Optional ByVal itemDelimter As String = vbTab, Optional ByVal scaleDelimiter As String = vbVerticalTab) As String

        ' create a string to build
        Dim str As New StringBuilder

        ' go thru all items - get the string for each and concatenate it together
        For Each key As String In Keys()

            ' append the item
            str.Append(Me.Item(key).ToString(delimiter, itemDelimter) & scaleDelimiter)

        Next

        ' This drops the trailing delimiter, so "a", "b" become "a" & vbVerticalTab & "b".
        ' LoadFromString splits only on vbVerticalTab and gives each score a new Guid key.
        Return str.ToString.TrimEnd(scaleDelimiter)

    End Function

    ''' <summary> Reset all scaled scores in this collection to their starting raw scores. </summary>
    Public Sub Reset()

        'Effectively same as Clear
        Me.Clear()

    End Sub
#End Region

End Class
