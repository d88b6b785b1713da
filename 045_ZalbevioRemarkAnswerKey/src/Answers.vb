' Answers is a list of Answer objects tied to one Question, which is fixed at construction. It
' compares two lists position by position, renders choices, positions or numeric values as
' delimited text or string lists, bulk-loads answers from parallel arrays or delimited strings,
' and finds an entry by its choice. ToList is built on the four-argument ToString with a comma
' delimiter, and both Add overloads end in the Answer(Choice, NumericValue) constructor.
Option Explicit On
Option Strict On

#Region " Answers "
#End Region
' <Summary>
' a class that represents a list of (simple or correct) answers
' </Summary>
<Serializable()> Public Class Answers
    Inherits List(Of Answer)
#Region " General Code (Class)"

#Region " Data "
    ''' <summary>
    ''' Backing field for the private _Question property; only the constructor sets it, so the
    ''' owning question never changes afterwards.
    ''' </summary>
    Private __Question As Question
#End Region

#End Region

#Region " Public Events "
#End Region

#Region " Public Methods "
    ' <Summary>
    ' Default constructor
    ' </Summary>
    Public Sub New(ByVal Question As Question)
        MyBase.New()
        Try
            ' A Nothing question raises ArgumentNullException; the Catch below only rethrows, so
            ' the caller receives that exception unchanged.
            If (Question IsNot Nothing) Then
                _Question = Question
            Else
                Throw New ArgumentNullException
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ' <Summary>
    ' Determines if the answers equals to another Answers object
    ' </Summary>
    Public Function Matches(ByVal oAnswersToCompare As Answers, ByVal bIncludeValues As Boolean, ByVal bIgnoreCase As Boolean) As Boolean
        ' Returns False for Nothing or a different count; two empty lists match because the loop
        ' never runs. Example: ("A","1"),("B","2") against ("a","1"),("B","3") with bIgnoreCase
        ' True gives True without values and False with values, failing at index 1.
        Dim bMatched As Boolean = False

        Try
            If (oAnswersToCompare IsNot Nothing) Then
                If (oAnswersToCompare.Count = Me.Count) Then
                    bMatched = True

                    ' Entries are paired by index, so the same choices in a different order do not
                    ' match.
                    For i As Integer = 0 To Me.Count - 1
                        If (String.Compare(Me.Item(i).Choice, oAnswersToCompare.Item(i).Choice, bIgnoreCase) = 0) Then
                            If (bIncludeValues = True) Then
                                If Me.Item(i).NumericValue <> oAnswersToCompare.Item(i).NumericValue Then
                                    bMatched = False
                                    Exit For
                                End If
                            End If
                        Else
                            bMatched = False
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
        Return bMatched
    End Function

    Public Overrides Function ToString() As String
        ' Default output is tab-delimited choices, not index-only, zero-based.
        Return ToString(ControlChars.Tab, AnswerType.Choices)
    End Function

    Public Overloads Function ToString(ByVal Delimiter As Char, ByVal Type As AnswerType) As String
        Return ToString(Delimiter, Type, False, True)
    End Function

    Public Overloads Function ToString(ByVal Delimiter As Char, ByVal Type As AnswerType, ByVal IndexOnly As Boolean, ByVal IsZeroBased As Boolean) As String
        Try
            Dim sString As String = String.Empty

            Dim oBuilder As Text.StringBuilder = New Text.StringBuilder
            Dim nSequence As Integer = 0

            ' A one-based sequence starts at 1. The sequence is printed only for Choices with
            ' IndexOnly True: three answers, comma delimiter and IsZeroBased False give "1,2,3".
            If (IsZeroBased = False) Then
                nSequence += 1
            End If

            For Each oAnswer As Answer In Me
                Select Case Type
                    Case AnswerType.Choices
                        oBuilder.Append(If(IndexOnly = False, oAnswer.Choice, nSequence.ToString) + CType(Delimiter, String))
                    ' Both numeric types produce the same text here.
                    Case AnswerType.NumericValues, AnswerType.NumericValueOfAllPossibleAnswers
                        oBuilder.Append(oAnswer.NumericValue + CType(Delimiter, String))
                End Select
                nSequence += 1
            Next

            ' Only the final delimiter is removed, so trailing empty choices are kept:
            ' choices "A", "", "" give "A,,".
            sString = If(oBuilder.Length > 0, oBuilder.ToString(0, oBuilder.Length - 1), String.Empty)

            Return sString
        Catch
            ' Any failure yields an empty string instead of an exception.
            Return String.Empty
        End Try
    End Function
    ' <Summary>
    ' Overload Method
    ' </Summary>
    Public Function ToList(ByVal Type As AnswerType) As List(Of String)
        Return ToList(Type, False, True)
    End Function
    ' <Summary>
    ' Overload Method
    ' </Summary>
    Public Function ToList(ByVal Type As AnswerType, ByVal IndexOnly As Boolean, ByVal IsZeroBased As Boolean) As List(Of String)
        Dim items As List(Of String) = New List(Of String)
        Try
            ' Empty or whitespace text gives an empty list, not one blank item. So a single empty
            ' choice yields no items, while two empty choices give "," and therefore two empty
            ' items. A choice that contains a comma splits into several items.
            Dim sString As String = ToString(","c, Type, IndexOnly, IsZeroBased)
            If Not String.IsNullOrWhiteSpace(sString) Then
                items = New List(Of String)(sString.Split(","c))
            Else
                items = New List(Of String)
            End If
        Catch
            items = New List(Of String)
        End Try
        Return items
    End Function
    ' <Summary>
    ' Adds a comma +delimited list of choices and values to the collection
    ' </Summary>
    Public Overloads Function Add(ByVal Choices() As String, ByVal NumericValues() As String) As Boolean
        Try
            ' A Nothing array for either argument throws before anything is added, and the Catch
            ' turns that into False.
            Dim oValues As List(Of String) = NumericValues.ToList
            Dim sValue As String
            Dim nIndex As Integer = 0
            For Each sChoice As String In Choices
                If (nIndex < oValues.Count) Then
                    sValue = oValues(nIndex)
                Else
                    ' Missing values default to the one-based position. Choices A,B,C with the
                    ' single value "5" give the values "5","2","3". Surplus values are ignored.
                    sValue = (nIndex + 1).ToString
                End If
                Me.Add(New Answer(sChoice, sValue))
                nIndex += 1
            Next
            Return True
        Catch
            Return False
        End Try
    End Function
    ' <Summary>
    ' Adds a comma +delimited list of choices and values to the collection
    ' </Summary>
    Public Overloads Function Add(ByVal Choices As String, ByVal NumericValues As String, ByVal Delimiter As Char) As Boolean
        If Not String.IsNullOrEmpty(Choices) Then
            ' An empty NumericValues string splits into one empty element, so the first answer
            ' gets "" and the rest get their positions. NumericValues must not be Nothing, since
            ' this Split runs outside any Try.
            Return Me.Add(Choices.Split(Delimiter), NumericValues.Split(Delimiter))
        End If
        ' Nothing or empty Choices adds nothing and returns False.
        Return False
    End Function
    ' <Summary>
    ' Returns the first found Answer based on the Choice
    ' </Summary>
    Public Function FindByChoice(ByVal Choice As String, ByRef AnswerIndex As Integer) As Answer
        Try
            Dim oAnswer As Answer = Nothing
            Dim nIndex As Integer

            ' Stays -1 and the result stays Nothing when no choice matches. Matching always
            ' ignores case, and only the first hit is returned.
            AnswerIndex = -1
            For Each oItem As Answer In Me
                If (String.Compare(oItem.Choice, Choice, True) = 0) Then
                    oAnswer = oItem
                    AnswerIndex = nIndex
                    Exit For
                End If
                nIndex += 1
            Next

            Return oAnswer
        Catch ex As Exception
            Throw
        End Try
    End Function
    ' <Summary>
    ' Overload method
    ' </Summary>
    Public Function FindByChoice(ByVal Choice As String) As Answer
        ' The literal is passed as a temporary ByRef argument, so the found index is discarded.
        Return FindByChoice(Choice, 0)
    End Function
#End Region

#Region " Public Properties "
    ' <Summary>
    ' The question that these Answers belong to
    ' </Summary>
    Private Property _Question() As Question
        Get
            Return __Question
        End Get
        Set(ByVal Value As Question)
            __Question = Value
        End Set
    End Property
    ' <Summary>
    ' The question that these Answers belong to
    ' </Summary>
    Public ReadOnly Property [Question]() As Question
        Get
            Return _Question
        End Get
    End Property
    ' <Summary>
    ' Type of answers
    ' </Summary>
    Public Enum AnswerType
        ''' <summary>
        ''' Choices is 0, so NumericValues is 1 and NumericValueOfAllPossibleAnswers is 2.
        ''' </summary>
        Choices = Byte.MinValue
        NumericValues
        ''' <summary>
        ''' The numeric values of every possible answer, as the Excel102 report reads them.
        ''' </summary>
        NumericValueOfAllPossibleAnswers
    End Enum
#End Region

End Class

#Region " End Code "
#End Region
