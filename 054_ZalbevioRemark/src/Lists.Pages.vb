''' <summary>
''' Holds a template's pages as a list that checks sign-in and tidies each page on the way in. When
''' the list has a parent Template that is not authenticated, every indexer read or write and every
''' add or insert throws InvalidOperationException. Add, AddRange, Insert and InsertRange give a
''' page a new GUID key when its key is blank or already taken. In the Classic read type they copy
''' the template's column width into pages whose width is zero. They also point each page back at
''' this list.
''' </summary>
<Serializable()>
Public Class Pages
    Inherits Generic.List(Of Page)

    'Parent:
    Public Property Template As Template

    ''' <summary>
    ''' The parent set here turns on the authentication checks and the Classic column-width default
    ''' in every member below.
    ''' </summary>
    Public Sub New(ByVal Parent As Template)
        Me.Template = Parent
    End Sub

    ''' <summary>
    ''' With no parent, Template stays Nothing, so every authentication check and every column-width
    ''' default is skipped.
    ''' </summary>
    Public Sub New()
        'This "no-parent" constructor is to support older non-object-oriented models that latched the Owner on at the Template level:
    End Sub

    '***************************************************

    Default Public Shadows Property Item(ByVal iIndex As Integer) As Page
        Get
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw Utilities.FormatException(New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated), System.Reflection.MethodInfo.GetCurrentMethod())
                End If
            End If
            'Continue...
            Return MyBase.Item(iIndex)
        End Get
        Set(ByVal Value As Page)
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw Utilities.FormatException(New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated), System.Reflection.MethodInfo.GetCurrentMethod())
                End If
            End If
            'Continue...
            MyBase.Item(iIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks a page up by its Key rather than its position. The getter returns Nothing when no page
    ''' has that key, because List.Find returns the default value.
    ''' </summary>
    Default Public Shadows Property Item(ByVal sKey As String) As Page
        Get
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw Utilities.FormatException(New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated), System.Reflection.MethodInfo.GetCurrentMethod())
                End If
            End If
            'Continue...
            Return [Find](Function(ByVal p As Page) p.Key = sKey)
        End Get
        Set(ByVal Value As Page)
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw Utilities.FormatException(New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated), System.Reflection.MethodInfo.GetCurrentMethod())
                End If
            End If
            'Continue...
            Dim iIndex As Integer = Me.[Find](Function(ByVal p As Page) p.Key = sKey).ReturnIndex
            MyBase.Item(iIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Checks run in order: authentication, then key uniqueness against pages already in the list,
    ''' then the width default. Any failure throws before the page is added.
    ''' </summary>
    Public Shadows Sub Add(ByVal oItem As Page)
        Try
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated)
                End If
            End If
            'Continue...
            If String.IsNullOrWhiteSpace(oItem.Key) OrElse Exists(oItem.Key) Then
                ' For example, if "P1" is already present, a second page keyed "P1" is stored
                ' under a fresh GUID instead, so Add keeps keys distinct.
                oItem.Key = Guid.NewGuid.ToString
            End If
            If Template IsNot Nothing Then
                If Template.ReadType = Template.rooTemplateReadType.Classic Then
                    ' Only a zero width is replaced, so a width set on the page itself survives.
                    If oItem.ColumnWidth = 0 Then
                        oItem.ColumnWidth = Template.ColumnWidth
                    End If
                End If
            End If
            ' The back-reference is set before the base add, so the page already knows its owner
            ' when it lands in the list.
            oItem.Pages = Me
            MyBase.Add(oItem)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shadows Sub AddRange(ByVal Collection As IEnumerable(Of Page))
        Try
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated)
                End If
            End If
            'Continue...
            Dim miPage As Page
            For Each miPage In Collection
                ' Each page goes through Add one at a time, so later pages in the batch are
                ' checked against earlier ones already added. No separate seen-key list is needed
                ' here.
                Add(miPage)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shadows Sub Insert(ByVal iIndex As Integer, ByVal oItem As Page)
        Try
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated)
                End If
            End If
            'Continue...
            If String.IsNullOrWhiteSpace(oItem.Key) OrElse Exists(oItem.Key) Then
                oItem.Key = Guid.NewGuid.ToString
            End If
            If Template IsNot Nothing Then
                If Template.ReadType = Template.rooTemplateReadType.Classic Then
                    If oItem.ColumnWidth = 0 Then
                        oItem.ColumnWidth = Template.ColumnWidth
                    End If
                End If
            End If
            oItem.Pages = Me
            MyBase.Insert(iIndex, oItem)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shadows Sub InsertRange(ByVal iIndex As Integer, ByVal Collection As IEnumerable(Of Page))
        Try
            'Check Authentication:
            If Template IsNot Nothing Then
                If Template.Authenticated = False Then
                    Throw New InvalidOperationException(My.Resources.Resources.ExceptionNotAuthenticated)
                End If
            End If
            'Ensure unique keys:
            Dim oSeenKeys As New Generic.List(Of String)
            ' Unlike AddRange, nothing is inserted until this loop ends. Exists therefore cannot
            ' see keys from the same batch, and oSeenKeys covers them instead. For example, with
            ' "A" in the list and a batch of A, B, B, the A and the second B get GUIDs and the
            ' first B keeps its key.
            For Each oItem As Page In Collection
                If String.IsNullOrWhiteSpace(oItem.Key) OrElse Exists(oItem.Key) OrElse oSeenKeys.Contains(oItem.Key) Then
                    oItem.Key = Guid.NewGuid.ToString
                End If
                oSeenKeys.Add(oItem.Key)
                If Template IsNot Nothing Then
                    If Template.ReadType = Template.rooTemplateReadType.Classic Then
                        If oItem.ColumnWidth = 0 Then
                            oItem.ColumnWidth = Template.ColumnWidth
                        End If
                    End If
                End If
                oItem.Pages = Me
            Next
            'Continue...
            MyBase.InsertRange(iIndex, Collection)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shadows ReadOnly Property Exists(ByVal iIndex As Integer) As Boolean
        Get
            ' Valid positions run from 0 to Count minus 1. For example, with 3 pages, -1 and 3
            ' both give False.
            If (iIndex < 0) OrElse (iIndex >= Count) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public Shadows ReadOnly Property Exists(ByVal sKey As String) As Boolean
        Get
            ' Key comparison uses the = operator on strings, so case matters under the default
            ' Option Compare Binary.
            Return MyBase.Exists(Function(ByVal p As Page) p.Key = sKey)
        End Get
    End Property

    Public Shadows ReadOnly Property Exists(ByVal oMatch As Predicate(Of Page)) As Boolean
        Get
            Return MyBase.Exists(oMatch)
        End Get
    End Property

End Class
