''' <summary>
''' This class is used to store questions.  It is implemented as a list of Questions objects and accept objects of type 'Question'.
''' </summary>
''' <remarks>This object corresponds 1:1 with the Remark questions object, which consists of a list of objects of type 'Question'</remarks>
<Serializable()> Public Class Questions

    Inherits System.Collections.Generic.List(Of Question)

#Region "variables"

    ''' <summary>
    ''' Parent field that Update reads to size this list and its answers; Update throws while it is
    ''' Nothing.
    ''' </summary>
    Private _Field As Field

#End Region

#Region "constructors"

    Public Sub New(ByVal Parent As Field)

        Me.Field = Parent

    End Sub

    Public Sub New()

    End Sub

#End Region

#Region "properties"

    Public Property Field As Field
        Get
            Return _Field
        End Get
        Set(value As Field)
            _Field = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides the base indexer, so this one and the key indexer below are reached only
    ''' through a reference typed as Questions.
    ''' </summary>
    Default Public Shadows Property Item(iIndex As Integer) As Question
        Get
            Return MyBase.Item(iIndex)
        End Get
        Set(value As Question)
            MyBase.Item(iIndex) = value
        End Set
    End Property

    Default Public Shadows Property Item(sKey As String) As Question
        Get
            ' Returns the first question whose Key matches, or Nothing when none does.
            Return Me.Find(Function(q As Question) q.Key = sKey)
        End Get
        Set(value As Question)
            ' The setter stores the value as given at the index of the matching question; unlike
            ' Add, it does not check the key or set the parent.
            Dim iItem As Integer = Me.Find(Function(q As Question) q.Key = sKey).ReturnIndex()
            MyBase.Item(iItem) = value
        End Set
    End Property

    Public Shadows ReadOnly Property Exists(iIndex As Integer) As Boolean
        Get
            ' Plain bounds check, for example with Count 3, index 2 gives True and index 3 gives
            ' False.
            If iIndex < 0 OrElse iIndex >= Me.Count Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Shadows ReadOnly Property Exists(sKey As String) As Boolean
        Get
            Return MyBase.Exists(Function(q As Question) q.Key = sKey)
        End Get
    End Property

    Public Shadows ReadOnly Property Exists(oMatch As System.Predicate(Of Question)) As Boolean
        Get
            Return MyBase.Exists(oMatch)
        End Get
    End Property

#End Region

#Region "methods"

    Public Shadows Sub Add(oItem As Question)

        Try

            ' The empty branch keeps a non-blank key that is not yet in the list; a blank or
            ' duplicate key, such as a second "Q1", is replaced with a new GUID string.
            If Not String.IsNullOrWhiteSpace(oItem.Key) AndAlso Not Me.Exists(oItem.Key) Then

            Else
                oItem.Key = System.Guid.NewGuid.ToString

            End If

            ' Links the question back to this list before it is stored.
            oItem.Questions = Me

            MyBase.Add(oItem)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Shadows Sub AddRange(Collection As System.Collections.Generic.IEnumerable(Of Question))

        Try

            ' Each item goes through Add, so the same key rules apply one by one, and each item
            ' sees the items added before it.
            For Each oQuestion As Question In Collection

                oQuestion.Questions = Me

                Me.Add(oQuestion)

            Next


        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Shadows Sub Insert(iIndex As Integer, oItem As Question)

        Try

            ' Same key rule as Add; List.Insert accepts an index from 0 to Count and otherwise
            ' throws ArgumentOutOfRangeException.
            If Not String.IsNullOrWhiteSpace(oItem.Key) AndAlso Not Me.Exists(oItem.Key) Then

            Else
                oItem.Key = System.Guid.NewGuid.ToString

            End If

            oItem.Questions = Me

            MyBase.Insert(iIndex, oItem)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Shadows Sub InsertRange(iIndex As Integer, Collection As System.Collections.Generic.IEnumerable(Of Question))

        Try

            ' Holds the keys kept so far in this batch, so a batch holding "A" twice keeps the
            ' first and gives the second a GUID.
            Dim oSeenKeys As New List(Of String)
            For Each oQuestion As Question In Collection
                ' Keys are checked against the list as it stands before the insert and against the
                ' questions before this one.
                If Not String.IsNullOrWhiteSpace(oQuestion.Key) AndAlso Not Me.Exists(oQuestion.Key) AndAlso Not oSeenKeys.Contains(oQuestion.Key) Then

                Else
                    oQuestion.Key = System.Guid.NewGuid.ToString

                End If

                oQuestion.Questions = Me
                oSeenKeys.Add(oQuestion.Key)

            Next

            ' Collection is enumerated a second time here, so it must yield the same objects that
            ' had their keys fixed above.
            MyBase.InsertRange(iIndex, Collection)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Resizes the list to the parent field's item count and, for an OMRField, each question's
    ''' answers to its choice count; returns whether the counts match.
    ''' </summary>
    Public Function Update() As Boolean

        Try

            If Me.Field Is Nothing Then
                Throw New System.InvalidOperationException(My.Resources.Resources.ExceptionQuestionsMissingField)
            End If

            Dim iFieldItem As Integer

            iFieldItem = Me.Field.ItemCount(True)

            Dim iQuestion As Integer = 0
            Dim iChoicei As Integer = 0

            If iFieldItem < Me.Count Then
                ' Removes from the end downward so the remaining indices stay valid, for example
                ' field 2 and Count 4 removes index 3, then index 2.
                For iQuestion = Me.Count - 1 To iFieldItem Step -1
                    Me.RemoveAt(iQuestion)
                Next
            ElseIf iFieldItem > Me.Count Then
                Dim oQuestion As Question

                ' The last question is the template for new ones, or a blank Question when the
                ' list is empty.
                If Me.Count > 0 Then
                    oQuestion = Me(Me.Count - 1)
                Else
                    oQuestion = New Question(Me)
                End If

                ' With Count 1 and field 4, this runs for 2 to 4 and adds three copies through
                ' Add, which applies the key rules to each copy.
                For iQuestion = Me.Count + 1 To iFieldItem
                    Me.Add(oQuestion.Copy)
                Next

            End If

            If TypeOf Me.Field Is OMRField Then
                Dim iFieldChoice As Integer

                iFieldChoice = DirectCast(Me.Field, OMRField).ChoiceCount


                For iQuestion = 0 To Me.Count - 1

                    ' Answers are trimmed from the end or padded with new Answer objects, in the
                    ' same way as the questions.
                    If iFieldChoice < Me.Item(iQuestion).Answers.Count Then
                        For iChoicei = Me.Item(iQuestion).Answers.Count - 1 To iFieldChoice Step -1
                            Me.Item(iQuestion).Answers.RemoveAt(iChoicei)
                        Next
                    ElseIf iFieldChoice > Me.Item(iQuestion).Answers.Count Then
                        For iChoicei = Me.Item(iQuestion).Answers.Count + 1 To iFieldChoice
                            Me.Item(iQuestion).Answers.Add(New Answer)
                        Next

                    End If

                Next


            End If


            Return (iFieldItem = Me.Count)

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

End Class
