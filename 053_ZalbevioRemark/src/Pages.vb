''' <summary>
''' Keyed, ordered collection of the template's pages. The owning template is not stored; it is
''' requested through GetParent each time Template is read.
''' </summary>
Public Class Pages
    Inherits CollectionBase(Of String, Page)

    Friend Event GetParent(ByRef parent As Template)

    Public ReadOnly Property Template As Template
        Get
            Dim parent As Template = Nothing
            RaiseEvent GetParent(parent)
            Return parent
        End Get
    End Property

    Public Function Copy(Optional ByVal keepFieldLinks As Boolean = False, Optional ByVal keepKeys As Boolean = False) As Pages
        Dim result As New Pages()
        For Each page As Page In Values
            result.Add(page.Copy(keepFieldLinks, keepKeys))
        Next
        Return result
    End Function

    ''' <summary>
    ''' beforeKey wins over afterKey; a numeric anchor is read as a position.
    ''' </summary>
    Public Overloads Sub Add(ByVal page As Page, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If page Is Nothing Then Throw New ArgumentNullException("page")
        MyBase.Add(page.Key, page, beforeKey, afterKey)
        AddHandler page.GetParent, AddressOf Item_GetParent
    End Sub

    Public Overloads Sub Remove(ByVal index As Integer)
        RemoveHandler MyBase.Item(index).GetParent, AddressOf Item_GetParent
        MyBase.Remove(index)
    End Sub

    Public Overloads Sub Remove(ByVal id As Object)
        Dim page As Page = MyBase.Item(id)
        RemoveHandler page.GetParent, AddressOf Item_GetParent
        MyBase.Remove(page.Key)
    End Sub

    Public Overloads Sub Clear()
        For Each key As String In MyBase.Keys.ToArray()
            Remove(CObj(key))
        Next
    End Sub

    Private Sub Item_GetParent(ByRef parent As Pages)
        parent = Me
    End Sub

End Class
