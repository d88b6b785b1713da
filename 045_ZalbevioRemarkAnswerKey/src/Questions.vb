' Keeps an ordered list of Question objects and searches it by grading category or by name. Each
' QuestionType value is a single bit, so callers combine categories with Or, and Count, FindNext
' and FindFirst test each bit against the matching flag on every question. The search methods
' return zero-based positions and use -1 for no match, the same convention Question.Index follows.
Option Strict On
Option Explicit On
Option Infer Off

#Region "Class: Questions"
<Serializable()> _
Public Class Questions
    Inherits List(Of Question)


#Region "Types"

    ''' <summary>
    ''' The values are powers of two so they can be combined. For example, GradedObjective Or
    ''' Tallied gives 3, which matches questions that have either flag set.
    ''' </summary>
    Public Enum QuestionType
        GradedObjective = 1
        Tallied = 2
        ExtraCredit = 4
        GradedSubjective = 8
        PartialCredit = 16
    End Enum

#End Region

#Region "Methods"

    ''' <summary>
    ''' Appends Count new questions with default settings after any existing ones. A Count of zero
    ''' or less adds nothing.
    ''' </summary>
    Public Sub Create(ByVal Count As Integer)
        Try
            For index As Integer = 1 To Count
                Dim q As New Question()
                Me.Add(q)
            Next

        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Makes sure each question's Objectives list holds the overall objective. The Contains check
    ''' stops it from being added twice. If AllObjectives is Nothing, or GetOverallObjective returns
    ''' Nothing, no question changes.
    ''' </summary>
    Public Sub EnforceOverallObjectiveReferences(ByRef AllObjectives As Objectives)
        Try
            ' All questions must be linked with the OVERALL OBJECTIVE object :
            If (Not (AllObjectives Is Nothing)) Then
                Dim oOverallObjective As Objective = AllObjectives.GetOverallObjective
                If (Not (oOverallObjective Is Nothing)) Then
                    For Each q As Question In Me
                        If (Not q.Objectives.Contains(oOverallObjective)) Then
                            q.Objectives.Add(oOverallObjective)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Public Function Count(ByVal Type As QuestionType) As Integer
        Try
            Dim Total As Integer

            For Each q As Question In Me

                ' The ElseIf chain stops at the first matching category, so each question is
                ' counted at most once. For example, with Type = GradedObjective Or Tallied, a
                ' question that is both graded objective and tallied adds 1, not 2.
                If ((Type And QuestionType.GradedObjective) = QuestionType.GradedObjective) AndAlso (q.IsGradedObjective = True) Then
                    Total += 1

                ElseIf ((Type And QuestionType.Tallied) = QuestionType.Tallied) AndAlso (q.IsTallied = True) Then
                    Total += 1

                ElseIf ((Type And QuestionType.ExtraCredit) = QuestionType.ExtraCredit) AndAlso (q.IsExtraCredit = True) Then
                    Total += 1

                ElseIf ((Type And QuestionType.PartialCredit) = QuestionType.PartialCredit) AndAlso (q.IsPartialCredit = True) Then
                    Total += 1

                ElseIf ((Type And QuestionType.GradedSubjective) = QuestionType.GradedSubjective) AndAlso (q.IsGradedSubjective = True) Then
                    Total += 1
                End If

            Next

            Return Total

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FindNext(ByVal CurrentQuestionIndex As Integer, ByVal Type As QuestionType) As Integer
        Try
            Dim Index As Integer = -1

            ' A starting index of -1 searches from position 0. Any value below -1 returns -1 at
            ' once, and a value at or past the last position gives an empty loop and also returns
            ' -1.
            If (CurrentQuestionIndex >= -1) Then
                ' The ByVal parameter doubles as the loop variable, so the caller's value is left
                ' untouched.
                For CurrentQuestionIndex = CurrentQuestionIndex + 1 To Me.Count - 1

                    If ((Type And QuestionType.GradedObjective) = QuestionType.GradedObjective) AndAlso (Me(CurrentQuestionIndex).IsGradedObjective = True) Then
                        Index = CurrentQuestionIndex
                        Exit For

                    ElseIf ((Type And QuestionType.Tallied) = QuestionType.Tallied) AndAlso (Me(CurrentQuestionIndex).IsTallied = True) Then
                        Index = CurrentQuestionIndex
                        Exit For

                    ElseIf ((Type And QuestionType.ExtraCredit) = QuestionType.ExtraCredit) AndAlso (Me(CurrentQuestionIndex).IsExtraCredit = True) Then
                        Index = CurrentQuestionIndex
                        Exit For

                    ElseIf ((Type And QuestionType.PartialCredit) = QuestionType.PartialCredit) AndAlso (Me(CurrentQuestionIndex).IsPartialCredit = True) Then
                        Index = CurrentQuestionIndex
                        Exit For

                    ElseIf ((Type And QuestionType.GradedSubjective) = QuestionType.GradedSubjective) AndAlso (Me(CurrentQuestionIndex).IsGradedSubjective = True) Then
                        Index = CurrentQuestionIndex
                        Exit For
                    End If
                Next
            End If

            Return Index

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Starting from -1 makes FindNext begin its search at position 0.
    ''' </summary>
    Public Function FindFirst(ByVal Type As QuestionType) As Integer
        Return FindNext(-1, Type)
    End Function

    Public Function Find(ByVal QuestionName As String, ByVal IgnoreCase As Boolean) As Integer
        Try
            Dim idx As Integer = -1
            For index As Integer = 0 To Me.Count - 1
                ' The comparison is against the stored names, which were cleaned. A query that
                ' still contains line breaks can therefore miss a name that looks the same. The
                ' first match wins, and the result is -1 when no name matches.
                If (String.Compare(Me(index).Name, QuestionName, IgnoreCase) = 0) Then
                    idx = index
                    Exit For
                End If
            Next
            Return idx

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Class

#End Region
