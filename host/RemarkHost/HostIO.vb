''' <summary>
''' The main program's IO settings object that it hands, late-bound, to the import/export
''' plug-ins: the file to write or read, the template's columns and the rows to take.
''' </summary>
Public Class HostIO
    Public Property FileName As String = ""
    Public ReadOnly Property Columns As New HostColumns
    Public Property FirstRow As Integer = 1
    Public Property LastRow As Integer
    ''' <summary>The sheet to write or read; an empty name means the file's own name.</summary>
    Public Property TableName As String = ""
    ''' <summary>GVCIOFileType: 3 comma text, 4 tab text, 23 Excel 97-2003, 48 to 63 Excel 2007 to 2016.</summary>
    Public Property FileType As Integer
    Public Property Append As Boolean
    Public Property SaveHeaders As Boolean = True
    ''' <summary>1 asks before saving when fields are missing from the file appended to.</summary>
    Public Property Resize As Integer
    ''' <summary>0 system default, 1 ASCII, 2 UTF-16 BE, 3 UTF-16, 4 UTF-32, 5 UTF-7, 6 UTF-8.</summary>
    Public Property Encoding As Integer
    Public Property Delimiter As String = ""
    ''' <summary>SPSS: the missing value of every variable, and the decimals of numeric ones.</summary>
    Public Property SPSSMissingValue As Integer
    Public Property SPSSDecimalPlaces As Integer
    ''' <summary>The template file the grid was read with, and the font the plug-in's dialogs take.</summary>
    Public Property TemplateName As String = ""
    Public Property FontName As String = ""
    Public Property FontSize As Single
End Class

''' <summary>
''' The template's columns. Index 0 is the grid's row header column, so data columns run from
''' 1 to Count - 1. Like the grid's own columns, a column asked for past the end is there, blank.
''' </summary>
Public Class HostColumns
    Private ReadOnly _columns As New List(Of HostColumn)

    Default Public ReadOnly Property Item(index As Integer) As HostColumn
        Get
            While _columns.Count <= index
                _columns.Add(New HostColumn With {.GridColumn = _columns.Count})
            End While
            Return _columns(index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _columns.Count
        End Get
    End Property

    ''' <summary>The data columns a save or open takes: named ones that hold no images.</summary>
    Public ReadOnly Property IncludeCount As Integer
        Get
            Return _columns.Skip(1).Count(Function(c) c.FieldName <> "" AndAlso Not c.IsImage)
        End Get
    End Property
End Class

''' <summary>One template column. DataType is 1 for text and 0 for numeric.</summary>
Public Class HostColumn
    Public Property FieldName As String = ""
    Public Property QuestionText As String = ""
    Public ReadOnly Property AnswerList As New HostAnswerList
    ''' <summary>The code of each answer, in the same order.</summary>
    Public ReadOnly Property CodeList As New HostAnswerList
    ''' <summary>The width of a text column.</summary>
    Public Property FieldSize As Integer
    Public Property DataType As Integer
    Public Property FieldType As Integer
    ''' <summary>0 for a single answer; above 0, a multi whose cells hold "(a,b)".</summary>
    Public Property MultsAllowed As Short
    Public Property IsImage As Boolean
    ''' <summary>Whether a save or open takes the column, and the grid column it holds.</summary>
    Public Property FieldInclude As Boolean
    Public Property GridColumn As Integer
    Public Property IsRespondentID As Boolean
    Public Property IsTestVersionID As Boolean
    Public Property GradeInclude As Boolean
    Public Property TallyInclude As Boolean
End Class

''' <summary>A column's allowed answers.</summary>
Public Class HostAnswerList
    Private ReadOnly _answers As New List(Of String)

    Public Sub Add(answer As String)
        _answers.Add(answer)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _answers.Count
        End Get
    End Property

    ''' <summary>The answer at a 1-based position.</summary>
    Default Public ReadOnly Property Item(index As Integer) As String
        Get
            Return _answers(index - 1)
        End Get
    End Property

    Public ReadOnly Property StrArray As String()
        Get
            Return _answers.ToArray()
        End Get
    End Property
End Class
