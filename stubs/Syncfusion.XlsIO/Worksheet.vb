' Stand-in for Syncfusion XlsIO worksheets, ranges, styles and pictures, over EPPlus worksheets.
' The library is not served; see ExcelEngine.vb. Rows and columns are 1-based.
Imports System.Drawing
Imports System.Globalization
Imports OfficeOpenXml
Imports Syncfusion.Calculate

Namespace Syncfusion.XlsIO

    Partial Public Class ITabSheet
        Friend ReadOnly Sheet As ExcelWorksheet
        Friend ReadOnly Book As IWorkbook

        Friend Sub New(sheet As ExcelWorksheet, book As IWorkbook)
            Me.Sheet = sheet
            Me.Book = book
            Charts = New ICharts(Me)
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property
    End Class

    Partial Public Class IWorksheet
        Inherits ITabSheet
        Implements ICalcData

        Friend Sub New(sheet As ExcelWorksheet, book As IWorkbook)
            MyBase.New(sheet, book)
            Pictures = New IPictures(Me)
            Names = New INames(Me)
        End Sub

        Public ReadOnly Property Pictures As IPictures

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As IRange
            Get
                Return New IRange(Me, row, column, row, column)
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer) As IRange
            Get
                Return New IRange(Me, row, column, lastRow, lastColumn)
            End Get
        End Property

        Public Function Range(row As Integer, column As Integer) As IRange
            Return Item(row, column)
        End Function

        ''' <summary>The cells between the two corners; as in Excel, an inverted range is the same cells in order.</summary>
        Public Function Range(row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer) As IRange
            Return Item(Math.Min(row, lastRow), Math.Min(column, lastColumn), Math.Max(row, lastRow), Math.Max(column, lastColumn))
        End Function

        ''' <summary>The cells that hold values; an empty sheet gives row 1 to 0 and column 1 to 0.</summary>
        Public ReadOnly Property UsedRange As IRange
            Get
                Dim cells = Sheet.Cells.Where(Function(c) c.Value IsNot Nothing OrElse Not String.IsNullOrEmpty(c.Formula)).ToList()
                If cells.Count = 0 Then Return New IRange(Me, 1, 1, 0, 0)
                Return New IRange(Me, cells.Min(Function(c) c.Start.Row), cells.Min(Function(c) c.Start.Column),
                                  cells.Max(Function(c) c.Start.Row), cells.Max(Function(c) c.Start.Column))
            End Get
        End Property

        Public Sub SetText(row As Integer, column As Integer, text As String)
            Sheet.Cells(row, column).Value = text
        End Sub

        Public Sub SetNumber(row As Integer, column As Integer, number As Double)
            Sheet.Cells(row, column).Value = number
        End Sub

        Public Sub SetBoolean(row As Integer, column As Integer, value As Boolean)
            Sheet.Cells(row, column).Value = value
        End Sub

        Public Sub SetBlank(row As Integer, column As Integer)
            Sheet.Cells(row, column).Value = Nothing
        End Sub

        ''' <summary>Stores text as a number, a truth value or a date when it reads as one, else as text.</summary>
        Public Sub SetValue(row As Integer, column As Integer, value As String)
            Dim number As Double, truth As Boolean, day As DateTime
            Dim cell = Sheet.Cells(row, column)
            If Double.TryParse(value, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then
                cell.Value = number
            ElseIf Boolean.TryParse(value, truth) Then
                cell.Value = truth
            ElseIf DateTime.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.None, day) Then
                cell.Value = day
                cell.Style.Numberformat.Format = If(day.TimeOfDay = TimeSpan.Zero, "m/d/yyyy", "m/d/yyyy h:mm")
            Else
                cell.Value = value
            End If
        End Sub

        ''' <summary>True when the cell holds a value or a formula.</summary>
        Public Function Contains(row As Integer, column As Integer) As Boolean
            Dim cell = Sheet.Cells(row, column)
            Return cell.Value IsNot Nothing OrElse Not String.IsNullOrEmpty(cell.Formula)
        End Function

        Public Function GetValueRowCol(row As Integer, col As Integer) As Object Implements ICalcData.GetValueRowCol
            Dim cell = Sheet.Cells(row, col)
            If cell.Value Is Nothing AndAlso Not String.IsNullOrEmpty(cell.Formula) Then cell.Calculate()
            Dim value = cell.Value
            If TypeOf value Is Double AndAlso cell.Style.Numberformat.Format.IndexOf("y"c) >= 0 Then value = DateTime.FromOADate(CDbl(value))
            Select Case True
                Case value Is Nothing : Return String.Empty
                Case TypeOf value Is Boolean : Return If(CBool(value), "TRUE", "FALSE")
                Case TypeOf value Is DateTime : Return CDate(value).ToString(CultureInfo.CurrentCulture)
                Case TypeOf value Is ExcelErrorValue : Return value.ToString()
                Case Else : Return Convert.ToString(value, CultureInfo.CurrentCulture)
            End Select
        End Function

        Public Sub InsertRow(row As Integer)
            Sheet.InsertRow(row, 1)
        End Sub

        Public Sub DeleteColumn(column As Integer)
            Sheet.DeleteColumn(column)
        End Sub

        Public Function GetColumnWidthInPixels(column As Integer) As Integer
            Return CInt(Math.Truncate(Sheet.Column(column).Width * 7 + 5))
        End Function

        Public Function GetRowHeightInPixels(row As Integer) As Integer
            Return CInt(Sheet.Row(row).Height * 96 / 72)
        End Function

        Public Sub SetRowHeightInPixels(row As Integer, height As Double)
            Sheet.Row(row).Height = height * 72 / 96
            Sheet.Row(row).CustomHeight = True
        End Sub

        Public Sub Protect(password As String)
            Sheet.Protection.IsProtected = True
            Sheet.Protection.SetPassword(password)
        End Sub

        ''' <summary>Writes the used rows and columns, from row and column 1, as delimited text.</summary>
        Public Sub SaveAs(fileName As String, separator As String, encoding As System.Text.Encoding)
            Dim used = UsedRange
            Using writer As New StreamWriter(fileName, False, encoding)
                For row = 1 To used.LastRow
                    Dim fields As New List(Of String)
                    For col = 1 To used.LastColumn
                        fields.Add(If(Contains(row, col), CStr(GetValueRowCol(row, col)), String.Empty))
                    Next
                    writer.Write(DelimitedText.Line(fields, separator) & vbCrLf)
                Next
            End Using
        End Sub
    End Class

    Partial Public Class IRange
        Friend ReadOnly Owner As IWorksheet

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property LastRow As Integer
        Public ReadOnly Property LastColumn As Integer

        Friend Sub New(owner As IWorksheet, row As Integer, column As Integer, lastRow As Integer, lastColumn As Integer)
            Me.Owner = owner
            Me.Row = row
            Me.Column = column
            Me.LastRow = lastRow
            Me.LastColumn = lastColumn
        End Sub

        Friend ReadOnly Property Cells As ExcelRange
            Get
                Return Owner.Sheet.Cells(Row, Column, LastRow, LastColumn)
            End Get
        End Property

        ''' <summary>The first cell's value as shown; setting it stores text in every cell.</summary>
        Public Property Text As String
            Get
                Return Owner.Sheet.Cells(Row, Column).Text
            End Get
            Set(value As String)
                Cells.Value = value
            End Set
        End Property

        ''' <summary>The first cell's value as text.</summary>
        Public ReadOnly Property Value As String
            Get
                ' Only a getter exists in this stub; Syncfusion's IRange.Value can also be set.
                Return CStr(Owner.GetValueRowCol(Row, Column))
            End Get
        End Property

        Public ReadOnly Property CellStyle As IStyle
            Get
                Return New IStyle(Cells.Style, Owner.Book)
            End Get
        End Property

        Public WriteOnly Property ColumnWidth As Double
            Set(value As Double)
                For col = Column To LastColumn
                    Owner.Sheet.Column(col).Width = value
                Next
            End Set
        End Property

        ''' <summary>Freezes the rows above and the columns left of this cell.</summary>
        Public Sub FreezePanes()
            Owner.Sheet.View.FreezePanes(Row, Column)
        End Sub

        ''' <summary>Empties the range; MoveLeft shifts the cells to its right into its place.</summary>
        Public Sub Clear(direction As ExcelMoveDirection)
            ' Here MoveLeft moves only cell values into place, and MoveUp just empties the range
            ' without shifting anything; in Syncfusion, Clear with either direction shifts the
            ' neighbouring cells themselves, left or up.
            Dim width = LastColumn - Column + 1
            Dim last = Math.Max(LastColumn, Owner.UsedRange.LastColumn)
            For r = Row To LastRow
                For c = Column To last
                    Dim target = Owner.Sheet.Cells(r, c)
                    If direction = ExcelMoveDirection.MoveLeft AndAlso c + width <= last Then
                        target.Value = Owner.Sheet.Cells(r, c + width).Value
                    ElseIf c <= LastColumn OrElse direction = ExcelMoveDirection.MoveLeft Then
                        target.Value = Nothing
                    End If
                Next
            Next
        End Sub
    End Class

    Partial Public Class IStyle
        Private ReadOnly Style As Style.ExcelStyle
        Private ReadOnly Book As IWorkbook

        Friend Sub New(style As Style.ExcelStyle, book As IWorkbook)
            Me.Style = style
            Me.Book = book
        End Sub

        Public ReadOnly Property Font As New IFont(Me)

        ''' <summary>The solid fill colour.</summary>
        Public WriteOnly Property Color As Color
            Set(value As Color)
                ' Write-only in this stub, as are Locked, IFont.Bold, IRange.ColumnWidth and
                ' IPictureShape.IsSizeWithCell; in Syncfusion each of these can also be read.
                Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid
                Style.Fill.BackgroundColor.SetColor(value)
            End Set
        End Property

        Public WriteOnly Property Locked As Boolean
            Set(value As Boolean)
                Style.Locked = value
            End Set
        End Property

        Partial Public Class IFont
            Private ReadOnly Owner As IStyle

            Friend Sub New(owner As IStyle)
                Me.Owner = owner
            End Sub

            Public WriteOnly Property Bold As Boolean
                Set(value As Boolean)
                    Owner.Style.Font.Bold = value
                End Set
            End Property
        End Class
    End Class

    Public Class IPictures
        Private ReadOnly Owner As IWorksheet

        Friend Sub New(owner As IWorksheet)
            Me.Owner = owner
        End Sub

        ''' <summary>Places the image file with its top left corner at the cell's.</summary>
        Public Function AddPicture(row As Integer, column As Integer, fileName As String) As IPictureShape
            Dim picture As Drawing.ExcelPicture
            Using image = System.Drawing.Image.FromFile(fileName)
                picture = Owner.Sheet.Drawings.AddPicture("Picture" & (Owner.Sheet.Drawings.Count + 1), New Bitmap(image))
            End Using
            picture.SetPosition(row - 1, 0, column - 1, 0)
            Return New IPictureShape(picture)
        End Function
    End Class

    Public Class IPictureShape
        Private ReadOnly Picture As Drawing.ExcelPicture
        Private W, H As Integer

        Friend Sub New(picture As Drawing.ExcelPicture)
            Me.Picture = picture
            W = picture.Image.Width
            H = picture.Image.Height
        End Sub

        Public Property Width As Integer
            Get
                Return W
            End Get
            Set(value As Integer)
                W = value
                Picture.SetSize(W, H)
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return H
            End Get
            Set(value As Integer)
                H = value
                Picture.SetSize(W, H)
            End Set
        End Property

        ''' <summary>True makes the picture move and size with its cells.</summary>
        Public WriteOnly Property IsSizeWithCell As Boolean
            Set(value As Boolean)
                Picture.EditAs = If(value, Drawing.eEditAs.TwoCell, Drawing.eEditAs.OneCell)
            End Set
        End Property
    End Class

End Namespace
