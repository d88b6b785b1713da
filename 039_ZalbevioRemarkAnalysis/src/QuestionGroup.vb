Option Explicit On 

Imports Open.Collections

''' <summary>
''' Represents a group item for a question.
''' </summary>
Public Class QuestionGroup
    Inherits ItemBase

    ''' <summary>
    ''' A new group weighs 1 until set otherwise.
    ''' </summary>
    Private _Weight As Double = 1

#Region "Property Declarations"

    Public Property Weight As Double
        Get
            Return _Weight
        End Get
        Set(ByVal value As Double)
            _Weight = value
        End Set
    End Property

#End Region

#Region "Function Declarations"

    ''' <summary>
    ''' Clone/Deep copy.
    ''' </summary>
    Public Function Copy() As QuestionGroup
        ' Weight is a Double, so the copy shares nothing with the source except the copied
        ' property strings.
        Dim obj As New QuestionGroup() With {
        ._Weight = Weight
        }
        If Properties.Any() Then
            obj.Properties.AddArray(Properties.Keys(), Properties.Items)
        End If

        Return obj
    End Function

#End Region

End Class

''' <summary>
''' Represents the collection of question groups.
''' </summary>
Public Class QuestionGroups
    Inherits CollectionBase(Of String, QuestionGroup)

#Region "Function Declarations"
    ''' <summary>
    ''' Adds a 'key:value' item to dictionary.
    ''' </summary>
    ''' <param name="id">Key for this added association, used for future lookups.</param>
    ''' <param name="value">The object that holds information about the
    '''  item.
    '''</param>
    ''' <param name="beforeKey">If specified, <paramref name="value"/> is added
    ''' to the dictionary 'before' this item.</param>
    ''' <param name="afterKey">If specified, <paramref name="value"/> is added
    ''' to the dictionary 'after' this item.</param>
    Public Overloads Sub Add(ByVal id As String, Optional value As QuestionGroup = Nothing, Optional beforeKey As Object = Nothing, Optional afterKey As Object = Nothing)
        ' When no group is given, a new one with weight 1 is stored under the id.
        If value Is Nothing Then
            value = New QuestionGroup()
        End If

        ' When both beforeKey and afterKey are given, only beforeKey is used.
        Select Case True
            Case beforeKey IsNot Nothing
                ' Numeric text is taken as a position, so "2" means the item at index 2. A group
                ' whose key is itself numeric text cannot be addressed by key here.
                If [Shared].IsNumeric(CStr(beforeKey)) Then
                    beforeKey = KeyFromIndex(CInt(beforeKey))
                End If
                If Not Exists(beforeKey) Then
                    Throw New KeyNotFoundException("beforeKey")
                End If
                Dim idx = IndexOfKey(CType(beforeKey, String))
                ' The new group takes the position of beforeKey, and that item and those after it
                ' move one place later.
                Insert(idx, id, value)

            Case afterKey IsNot Nothing
                If [Shared].IsNumeric(CStr(afterKey)) Then
                    afterKey = KeyFromIndex(CInt(afterKey))
                End If
                If Not Exists(afterKey) Then
                    Throw New KeyNotFoundException("afterKey")
                End If
                Dim idx = IndexOfKey(CType(afterKey, String)) + 1

                ' After the last item there is no position to insert at, so the group is appended.
                If idx >= Count Then
                    MyBase.Add(id, value, Nothing, Nothing)
                Else
                    Insert(idx, id, value)
                End If

            Case Else
                MyBase.Add(id, value, Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Clone/Deep copy.
    ''' </summary>
    Public Function Copy() As QuestionGroups
        Dim obj As New QuestionGroups()
        ' Groups are re-added in key order without positions, so the copy keeps the same order.
        For Each itemKey As Object In Keys()
            obj.Add(CStr(itemKey), Item(itemKey).Copy())
        Next
        Return obj
    End Function

#End Region

End Class
