''' <summary>
''' Holds the Field objects of one Page as a List(Of Field) and keeps their keys fit for lookup.
''' Add, Insert, AddRange and InsertRange replace a blank key, or one already in the list, with a
''' new GUID string. They also point each field's Fields property back at this list, which lets
''' OMRField.Register climb from a field to its Page.
''' </summary>
<System.Serializable()>
Public Class Fields
    Inherits List(Of Field)

#Region " Private Variables "

    Private _Page As Page

#End Region

#Region " Constructors "

    Public Sub New(Parent As Page)
        Me.Page = Parent
    End Sub
    Public Sub New()
    End Sub

#End Region

#Region " Public Properties "
    Public Property Page() As Page
        Get
            Return _Page
        End Get
        Set(value As Page)
            _Page = value
        End Set
    End Property
    Default Public Overloads Property Item(iIndex As Integer) As Field
        Get
            Return MyBase.Item(iIndex)
        End Get
        Set(value As Field)
            MyBase.Item(iIndex) = value
        End Set
    End Property
    ''' <summary>
    ''' Get returns the first field whose Key equals sKey, or Nothing if there is none. Set
    ''' overwrites the slot that ReturnIndex gives for that match and leaves the new field's Key and
    ''' Fields as passed in.
    ''' </summary>
    Default Public Overloads Property Item(sKey As String) As Field
        Get
            Return Me.Find(Function(f As Field) f.Key = sKey)
        End Get
        Set(value As Field)
            Dim iIndex As Integer = Me.Find(Function(f As Field) f.Key = sKey).ReturnIndex

            MyBase.Item(iIndex) = value
        End Set
    End Property

    Public Shadows ReadOnly Property Exists(iIndex As Integer) As Boolean
        Get
            ' True only for 0 through Count-1: with three fields, 2 is true and both 3 and -1 are
            ' false.
            Return (iIndex >= 0 AndAlso iIndex < Me.Count)
        End Get
    End Property
    Public Shadows ReadOnly Property Exists(sKey As String) As Boolean
        Get
            Return MyBase.Exists(Function(f As Field) f.Key = sKey)
        End Get
    End Property
    Public Shadows ReadOnly Property Exists(oMatch As Predicate(Of Field)) As Boolean
        Get
            Return MyBase.Exists(oMatch)
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Overloads Sub Add(oItem As Field)
        Try
            ' The key is checked before MyBase.Add, so keys stay unique and the string indexer
            ' finds one match.
            If (String.IsNullOrWhiteSpace(oItem.Key) = True OrElse Me.Exists(oItem.Key) = True) Then
                oItem.Key = Guid.NewGuid.ToString
            End If

            oItem.Fields = Me

            MyBase.Add(oItem)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overloads Sub AddRange(Collection As IEnumerable(Of Field))
        Try
            For Each oField As Field In Collection
                ' Going through Add means each field is also checked against the fields added
                ' earlier in the same batch.
                Me.Add(oField)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overloads Sub Insert(iIndex As Integer, oItem As Field)
        Try
            If (String.IsNullOrWhiteSpace(oItem.Key) = True OrElse Me.Exists(oItem.Key) = True) Then
                oItem.Key = Guid.NewGuid.ToString
            End If

            oItem.Fields = Me

            MyBase.Insert(iIndex, oItem)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overloads Sub InsertRange(iIndex As Integer, Collection As IEnumerable(Of Field))
        Try
            Dim oSeenKeys As New List(Of String)
            For Each oField As Field In Collection
                ' Incoming fields are not in the list until the final InsertRange, so oSeenKeys
                ' catches repeats within the batch. Inserting keys "A", "A" and a blank into a
                ' list without "A" keeps the first "A" and gives the other two GUIDs.
                If (String.IsNullOrWhiteSpace(oField.Key) = True OrElse Me.Exists(oField.Key) = True OrElse oSeenKeys.Contains(oField.Key) = True) Then
                    oField.Key = Guid.NewGuid.ToString
                End If

                oField.Fields = Me
                oSeenKeys.Add(oField.Key)
            Next

            ' Collection is enumerated a second time here, so it must yield the same Field objects
            ' as the loop above for the new keys and parents to carry over.
            MyBase.InsertRange(iIndex, Collection)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
