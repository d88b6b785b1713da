' Models a set of answer options, each pairing a displayed choice with a numeric value, and a list
' type that builds, searches and flattens them. The delimited-string Add overloads split their
' input, value each choice by the supplied numbers or by position, and end in the array overload,
' which creates each Answer. AsString joins choices or values with a delimiter, and AsList builds
' on it by joining with tabs and splitting again. Lookups by choice ignore case and stop at the
' first match.
Option Strict On : Option Explicit On 
Imports System.ComponentModel
#Region "Answers"

<Serializable()> _
Public Class Answer
    ''' ------------------
    ''' default constructor so that object can be serialized
    Sub New()
    End Sub
    ''' ----------------------------------------------------------------
    '''  constructor that will cause derived classes to call it
    Sub New(ByVal sChoice As String, ByVal dNumericValue As Double)
        Me._Choice = sChoice
        Me._NumericValue = dNumericValue
    End Sub
    ''' ------------------------------
    ''' Numeric value for the answer 
    Private _NumericValue As Double
    Public Property NumericValue As Double
        Get
            Return _NumericValue
        End Get
        Set(value As Double)
            _NumericValue = value
        End Set
    End Property
    ''' -------------------------
    ''' Choice as displayed 
    Private _Choice As String = String.Empty
    Public Property Choice As String
        Get
            Return _Choice
        End Get
        Set(value As String)
            _Choice = value
        End Set
    End Property
    ' -------------------------
End Class

#End Region

#Region "Answers"
<Serializable()> _
Public Class Answers
    Inherits List(Of Answer)
    ' -------------------------
    Enum AnswerType As Integer
        Choices = 0
        NumericValues = 1
    End Enum
    ''' ---------------------------------------------------
    '''  Default Constructor so that object can be serialized
    Sub New()
    End Sub
    ''' --------------------------
    ''' determine if at index
    ''' 
    Default ReadOnly Property Exists(ByVal iIndex As Integer) As Boolean
        Get
            ' Reports whether iIndex falls within 0 to Count-1, so an out-of-range index yields
            ' False instead of an exception.
            If iIndex < 0 OrElse iIndex >= Count Then Return False
            Return True
        End Get
    End Property
    ''' --------------------------
    ''' determine if a matching answer exists
    Default ReadOnly Property Exists(ByVal oMatch As Predicate(Of Answer)) As Boolean
        Get
            ' Hands the predicate to the base List.Exists, which is True when any answer satisfies
            ' it.
            Return MyBase.Exists(oMatch)
        End Get
    End Property
    ''' --------------------------
    ''' Copy this object
    Public Function Copy() As Answers
        Try
            ' Delegates to Utilities.Copy and rethrows any failure unchanged.
            Return Utilities.Copy(Of Answers)(Me)
        Catch exception As System.Exception
            Throw
        End Try
    End Function
    ''' --------------------------------------------------------
    ''' Convert all answer values to a List of string values
    Public Function AsString() As String
        ' The default form joins choices with tabs; the other overloads narrow down to the
        ' String-delimiter version.
        Return AsString(ControlChars.Tab, AnswerType.Choices)
    End Function
    Public Function AsString(eType As AnswerType) As String
        Return AsString(ControlChars.Tab, eType)
    End Function
    Public Function AsString(cDelimiter As Char, eType As AnswerType) As String
        Return Me.AsString(cDelimiter.ToString(), eType)
    End Function
    Public Function AsString(sDelimiter As String, eType As AnswerType) As String
        Try
            Dim oSB As New System.Text.StringBuilder
            Dim sAnswer As String
            For Each oAnswer As Answer In Me
                Select Case eType
                    Case AnswerType.Choices
                        oSB.Append(oAnswer.Choice + sDelimiter)
                    Case AnswerType.NumericValues
                        oSB.Append(CStr(oAnswer.NumericValue) & sDelimiter)
                End Select
            Next
            sAnswer = oSB.ToString
            ' Each item was appended with a trailing delimiter, so the last one is trimmed:
            ' choices Yes and No with a comma give "Yes,No". An empty list gives an empty string,
            ' and so does any exception.
            If sAnswer.Length > 0 Then sAnswer = sAnswer.Substring(0, sAnswer.Length - sDelimiter.Length)
            Return sAnswer
        Catch
            Return String.Empty
        End Try
    End Function
    ''' -----------------------------------------------------------------
    ''' Convert all answer Choices or NumericValues to a List of Strings
    Public Function AsList(eType As AnswerType) As List(Of String)
        Try
            ' Joins with tabs and splits again, so a choice that itself contains a tab becomes
            ' several items, and a result that is empty or whitespace-only gives an empty list.
            Dim sAnswers As String = Me.AsString(ControlChars.Tab, eType)
            If Not String.IsNullOrWhiteSpace(sAnswers) Then
                Return New List(Of String)(sAnswers.Split(ControlChars.Tab))
            End If
            Return New List(Of String)
        Catch
            Return New List(Of String)
        End Try
    End Function
    ''' ------------------------------------------------------------------
    '''  Add multiple answers
    Public Overloads Function Add(ByVal sChoicesArr() As String, ByVal dNumericValuesArr() As Double) As Boolean
        Try
            ' Both arrays need the same length and lower bound, otherwise nothing is added and
            ' False is returned; if an exception occurs mid-loop, answers already added stay in
            ' the list and the result is False.
            If sChoicesArr.Count = dNumericValuesArr.Count AndAlso sChoicesArr.GetLowerBound(0) = dNumericValuesArr.GetLowerBound(0) Then
                For i As Integer = sChoicesArr.GetLowerBound(0) To sChoicesArr.GetUpperBound(0)
                    MyBase.Add(New Answer(sChoicesArr(i), Val(dNumericValuesArr(i))))
                Next
                Return True
            End If
        Catch
        End Try
        Return False
    End Function
    ''' -----------------------------------------------------------------------------------
    ''' Add a valued answer to the list of answers
    Public Overloads Function Add(ByVal sChoice As String, ByVal dNumericValue As Double) As Boolean
        Try
            ' add the answer 
            Me.Add(New Answer(sChoice, dNumericValue))
            Return True
        Catch exception As System.Exception
            Return False
        End Try
    End Function
    ''' -----------------------------------------------------------------------------------
    ''' Add delimited choices to the list of answers
    ''' each choice is valued by its position in the delimited list
    Public Overloads Function Add(ByVal sChoices As String, ByVal Delimiter As Char) As Boolean
        Try
            ' Splitting an empty string yields one empty choice, so "" adds a single answer with
            ' value 0.
            Dim sChoicesArr() As String = sChoices.Split(Delimiter)
            Dim dCurrentValue As Double
            ' set the value for the answer
            Dim dNumericValues(sChoicesArr.GetUpperBound(0)) As Double
            If Me.Count > 0 Then dCurrentValue = Me.Item(Count - 1).NumericValue
            For i As Integer = 0 To dNumericValues.Count - 1
                dCurrentValue += 1
                ' Each value is the zero-based position in sChoices, e.g. "Yes,No,Maybe" gives 0,
                ' 1 and 2.
                dNumericValues(i) = CDbl(i)
            Next
            Return Add(sChoicesArr, dNumericValues)
        Catch exception As System.Exception
            Throw
        End Try
    End Function
    ''' -----------------------------------------------------------------------------------
    ''' Add delimited choices with their delimited values to the list of answers
    ''' if the values are not numeric then the choices are valued by position
    Public Overloads Function Add(ByVal sChoices As String, ByVal sNumericValues As String, ByVal Delimiter As Char) As Boolean
        Try
            ' if we have values, then use them 
            If Array.TrueForAll(sNumericValues.Split(Delimiter), Function(s As String) IsNumeric(s)) Then
                Return Me.Add(sChoices.Split(Delimiter), Array.ConvertAll(sNumericValues.Split(Delimiter), Function(s As String) Val(s)))
            Else
                Return Me.Add(sChoices, Delimiter)
            End If
        Catch exception As System.Exception
            Throw
        End Try
    End Function
    ' ------------------------------------------------------------------
    Public Function FindByChoice(ByVal sChoice As String, ByRef iAnswerIndex As Integer) As Answer
        Try
            Dim oAnswer As Answer = Nothing
            Dim iIndex As Integer
            ' assume
            iAnswerIndex = -1
            For Each oAnswerTbl As Answer In Me
                ' Comparison ignores case and the loop stops at the first match, so with
                ' duplicates the earliest wins; with no match the result is Nothing and the index
                ' stays -1.
                If String.Compare(oAnswerTbl.Choice, sChoice, True) = 0 Then
                    oAnswer = oAnswerTbl
                    iAnswerIndex = iIndex
                    Exit For
                End If
                iIndex += 1
            Next
            Return oAnswer
        Catch exception As System.Exception
            Throw
        End Try
    End Function
    ''' ------------------------------------------------------------------
    Public Function FindByChoice(ByVal sChoice As String) As Answer
        ' The literal 0 only fills the ByRef slot, so the found index is discarded.
        Return FindByChoice(sChoice, 0)
    End Function
End Class
#End Region
