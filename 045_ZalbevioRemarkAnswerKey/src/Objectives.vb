''' <summary>Collection of answer key objectives.</summary>
<Serializable()> Public Class Objectives
    Inherits List(Of Objective)

    ''' <summary>Collection of questions belonging to the parent VersionList.</summary>
    Private _TestQuestions As Questions
    ''' <summary>Report type of the answer key each objective belongs to.</summary>
    Private _ReportType As Key.RQSReportType

    ''' <summary>Initializes a new instance of the Objectives class.</summary>
    ''' <param name="AllTestQuestions">Reference to all questions in a test.</param>
    Sub New(ByRef AllTestQuestions As Questions)
        ' The question collection must be stored before AddOverallObjective, which walks it to
        ' attach the overall objective to every question.
        _TestQuestions = AllTestQuestions
        AddOverallObjective()
    End Sub

    ''' <summary>Gets or sets the report type of the answer key objective's parent
    ''' (set to Grade when not in an answer key object tree).</summary>
    Property ReportType As Key.RQSReportType
        Get
            Return _ReportType
        End Get
        Set(ByVal Value As Key.RQSReportType)
            _ReportType = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates any number of Objective instances in the current collection.</summary>
    ''' <param name="Count">The number of objectives to add to the collection.</param>
    ''' <remarks>
    ''' Negative or zero values for Count result in no change to the existing collection.</remarks>
    Public Overloads Sub Create(ByVal Count As Integer)
        Try
            ' A Count of zero or less skips the loop.
            For iObjective As Integer = 1 To Count
                Add(New Objective())
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>Finds the first objective with a matching name.</summary>
    ''' <param name="ObjectiveName">Name to search for.</param>
    ''' <param name="ObjectiveIndex">If objective is found, will contain the index in the collection of the found objective. Defaults to -1 if not found.</param>
    ''' <returns>The first objective with the matching name; NULL if not found. The search is not case-sensitive.</returns>
    Public Overloads Function Find(ByVal ObjectiveName As String, ByRef ObjectiveIndex As Integer) As Objective
        Try
            Dim oObjectiveFound As Objective = Nothing
            ObjectiveIndex = -1
            Dim iObjective As Integer = 0
            For Each oObjective As Objective In Me
                ' The comparison ignores case under the current culture; String.Compare treats two
                ' Nothing values as equal, so Find(Nothing) matches an objective whose Name is
                ' Nothing.
                If (String.Compare(oObjective.Name, ObjectiveName, True) = 0) Then
                    oObjectiveFound = oObjective
                    ObjectiveIndex = iObjective
                    Exit For
                End If
                iObjective += 1
            Next
            Return oObjectiveFound
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>Finds the first objective with a matching name.</summary>
    ''' <param name="ObjectiveName">Name to search for.</param>
    ''' <returns>The first objective with the matching name; NULL if not found. The search is not case-sensitive.</returns>
    Public Overloads Function Find(ByVal ObjectiveName As String) As Objective
        ' The literal 0 is passed ByRef as a temporary, so the found index is discarded.
        Return Find(ObjectiveName, 0)
    End Function
    ''' <summary>Gets whether each contained objective is valid for the ReportType.</summary>
    ''' <param name="InvalidObjectives">The objectives that are not valid are added to the list here; if Nothing, not returned. Uses ReportType
    ''' for determining which question point types are counted (subjective, objective) for the various report types.</param>
    ''' <returns>True if valid; false otherwise.</returns>
    Public Overloads Function IsValid(ByVal InvalidObjectives As List(Of Objective)) As Boolean
        Try
            Dim bIsValid As Boolean = True

            If (InvalidObjectives IsNot Nothing) Then
                ' Cleared first so the list holds only this call's results.
                InvalidObjectives.Clear()
            End If
            For Each oObjective As Objective In Me
                If (Not oObjective.IsValid(_TestQuestions, _ReportType)) Then
                    bIsValid = False
                    ' Without a list the first invalid objective ends the check; with a list every
                    ' objective is checked and each invalid one is added. The overall objective is
                    ' checked like any other.
                    If (InvalidObjectives Is Nothing) Then
                        Exit For
                    Else
                        InvalidObjectives.Add(oObjective)
                    End If
                End If
            Next

            Return bIsValid
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>Gets whether each contained objective is valid for the ReportType.</summary>
    ''' <returns>True if valid; false otherwise.</returns>
    Public Overloads Function IsValid() As Boolean
        Return IsValid(Nothing)
    End Function
   
    ''' <summary>
    ''' Removes any references to undesired objectives.
    ''' </summary>
    ''' <remarks>
    ''' The following are removed:
    ''' <list type="bullet">
    ''' <item>Objectives not represented by any question.</item>
    ''' </list></remarks>
    Public Sub RemoveOrphans()
        Try
            ' initialize the collection of everything to indicate those found
            Dim oFound As New List(Of Objective)
            ' With no question collection nothing is removed.
            If (_TestQuestions IsNot Nothing) Then
                ' quickly mark everything that has a question through marking their objective
                For Each oObjective As Objective In Me
                    For Each oQuestion In _TestQuestions
                        If (oQuestion.Objectives.Contains(oObjective)) Then
                            oFound.Add(oObjective)
                            ' Stops at the first referencing question, so each objective is added
                            ' to oFound at most once.
                            Exit For
                        End If
                    Next
                Next

                ' remove anything that was not found
                For Each oObjective As Objective In ToArray()
                    If (Not oFound.Contains(oObjective)) Then
                        Remove(oObjective)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>Removes all weights</summary>
    Public Sub ClearWeights()
        ClearWeights(Nothing)
    End Sub
    ''' <summary>Removes the weight for the given question</summary>
    ''' <param name="QuestionID">Question ID to remove the weight of.</param>
    ''' <remarks>If such a question is not present in the collection, nothing happens.</remarks>
    Public Sub ClearWeights(ByVal QuestionID As String)
        Try
            For Each oObjective As Objective In Me
                ' A Nothing, empty or whitespace-only ID clears every weight of every objective.
                If (Not String.IsNullOrWhiteSpace(QuestionID)) Then
                    ' only clear this item
                    oObjective.ClearWeights(QuestionID)
                Else
                    ' clear the collection
                    oObjective.ClearWeights()
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Guarantees that there is an unique "overall" objective;
    ''' also ensures that every question includes it.</summary>
    ''' <returns>True if the list actually added (did not contain) the Overall objective; False otherwise.</returns>
    Public Function AddOverallObjective() As Boolean
        Try
            Dim bAdded As Boolean = False
            ' find the existing overall objective; if multiple, use the first one found
            Dim oOverall As Objective = Nothing
            For Each oObjective As Objective In ToArray()
                If (oObjective.IsOverall) Then
                    oOverall = oObjective
                    Exit For
                End If
            Next
            ' if there isn't yet an overall objective, create one
            If (oOverall Is Nothing) Then
                oOverall = New Objective()
            End If
            ' ensure the properties are correct
            oOverall._IsOverall = True
            ' The name is reset to the resource label on every call, overwriting any rename of the
            ' overall objective.
            oOverall.Name = My.Resources.LabelDefaultObjective
            ' ensure that the master list contains all questions in the overall objective 
            ' and that all questions include this objective
            If (_TestQuestions IsNot Nothing) Then
                For Each oQuestion As Question In _TestQuestions
                    ' ensure the answer key question has reference to the overall objective
                    If (Not oQuestion.Objectives.Contains(oOverall)) Then
                        ' add the question to the contained list
                        oQuestion.Objectives.Add(oOverall)
                        ' weight is always 1 for the overall objective
                        oOverall.Weight(oQuestion.ID) = 1
                    End If
                Next
            End If

            ' ensure this contains the overall ojective
            If (Not Contains(oOverall)) Then
                ' An overall objective found earlier is already in the list and is not added
                ' twice; a new one goes at the end, not at index 0, and only then is True
                ' returned.
                Add(oOverall)
                bAdded = True
            End If
            Return bAdded
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes all Objective instances from the collections, including the Overall objective.</summary>
    Public Overloads Sub Clear()
        Try
            ' empty each test question
            If (_TestQuestions IsNot Nothing) Then
                For Each oQuestion As Question In _TestQuestions
                    ' Question lists must be emptied before AddOverallObjective runs; otherwise
                    ' each question would keep the old overall objective and gain the new one
                    ' beside it.
                    oQuestion.Objectives.Clear()
                Next
            End If
            ' empty the collection
            MyBase.Clear()
            ' ensure the collection contains an overall objective 
            ' with every question in it
            AddOverallObjective()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>Gets the overall objective</summary>
    ''' <returns>The "overall" objective or NULL if called in the middle of objectives
    ''' collection initialization.</returns>
    ''' <remarks>The overall objective is the collection of all questions in the version. It is uniquely identified as
    ''' being an objective whose IsOverall member is True. If more than one objective has IsOverall set,
    ''' the first one found is returned.</remarks>
    Public Function GetOverallObjective() As Objective
        Try
            ' find the overall objective in the collection
            ' there is only one, so stop at the fist one found
            Dim oOverall As Objective = Nothing
            ' Returns the first marked objective; Nothing only while no objective is marked.
            For Each oObjective As Objective In Me
                If (oObjective.IsOverall) Then
                    oOverall = oObjective
                    Exit For
                End If
            Next

            Return oOverall
        Catch ex As Exception
            Throw
        End Try
    End Function
   
    ''' <summary>Performs a deep copy of the current object. When the copy is returned, the values and references
    ''' are all independent of the original.</summary>
    ''' <remarks>Must be the exact collection type; the copy will remain the same type as the original.</remarks>
    ''' <seealso cref="Utilities.Copy"/>
    Public Function Copy() As Objectives
        Try
            Return Zalbevio.Remark.AnswerKey.Utilities.Copy(Me)
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
