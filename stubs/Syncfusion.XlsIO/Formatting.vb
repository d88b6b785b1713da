' Part of the Syncfusion XlsIO stand-in: cell values and formulas, alignment, borders, merges,
' number formats, fonts, the colour palette, sheet protection and visibility, defined names,
' over EPPlus. The library is not served; see ExcelEngine.vb.
Imports System.Drawing
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace Syncfusion.XlsIO

    Public Enum ExcelHAlign
        HAlignGeneral = 0
        HAlignLeft = 1
        HAlignCenter = 2
        HAlignRight = 3
    End Enum

    Public Enum ExcelVAlign
        VAlignTop = 0
        VAlignCenter = 1
        VAlignBottom = 2
    End Enum

    Public Enum ExcelLineStyle
        None = 0
        Thin = 1
        Medium = 2
        Thick = 5
    End Enum

    Public Enum ExcelUnderline
        None = 0
        [Single] = 1
    End Enum

    ''' <summary>Colours by their index in the workbook's palette (SetPaletteColor changes them).</summary>
    Public Enum ExcelKnownColors
        Black = 8
        White = 9
        Red = 10
        Green = 17
        Dark_blue = 18
        Dark_yellow = 19
        Violet = 20
        Grey_50_percent = 23
        Grey_40_percent = 55
    End Enum

    Public Enum ExcelSaveType
        SaveAsXLS = 0
    End Enum

    Public Enum ExcelCalculationMode
        Manual = 0
        Automatic = 1
    End Enum

    Public Enum WorksheetVisibility
        Visible = 0
        Hidden = 1
    End Enum

    <Flags()>
    Public Enum ExcelSheetProtection
        None = 0
        FormattingColumns = 8
        FormattingRows = 16
        LockedCells = 16384
        UnLockedCells = 32768
    End Enum

    Public Enum ExcelFindType
        Text = 1
        Number = 2
    End Enum

    Partial Public Class IWorkbook
        ' The default palette's colours for the indexes the project names.
        Private ReadOnly Palette As New Dictionary(Of Integer, Color) From {
            {8, Color.Black}, {9, Color.White}, {10, Color.Red}, {17, Color.FromArgb(0, 128, 0)}, {18, Color.FromArgb(0, 0, 128)},
            {19, Color.FromArgb(128, 128, 0)}, {20, Color.FromArgb(128, 0, 128)}, {23, Color.FromArgb(128, 128, 128)}, {55, Color.FromArgb(150, 150, 150)}}

        Public ReadOnly Property CalculationOptions As New ICalculationOptions()

        Public Sub SetPaletteColor(index As Integer, color As Color)
            Palette(index) = color
        End Sub

        ''' <summary>A palette entry is opaque, whatever colour was set.</summary>
        Friend Function PaletteColor(color As ExcelKnownColors) As Color
            Dim value As Color
            ' An index that is not among the nine listed above and was never given to
            ' SetPaletteColor comes out black here. Excel's default palette holds a colour at each
            ' of its 56 indexes.
            Return System.Drawing.Color.FromArgb(255, If(Palette.TryGetValue(color, value), value, System.Drawing.Color.Black))
        End Function

        ''' <summary>Writes the file in the workbook's version.</summary>
        Public Sub SaveAs(fileName As String, saveType As ExcelSaveType)
            SaveAs(fileName)
        End Sub
    End Class

    Public Class ICalculationOptions
        ''' <summary>Excel recalculates the formulas on opening in either mode.</summary>
        Public Property CalculationMode As ExcelCalculationMode = ExcelCalculationMode.Automatic
    End Class

    Partial Public Class IWorksheet
        Public ReadOnly Property Names As INames

        Public Sub SetColumnWidth(column As Integer, width As Double)
            Sheet.Column(column).Width = width
        End Sub

        Public Function GetColumnWidth(column As Integer) As Double
            Return Sheet.Column(column).Width
        End Function

        Public Sub AutofitColumn(column As Integer)
            Dim used = UsedRange
            If used.LastRow >= used.Row Then Sheet.Cells(used.Row, column, used.LastRow, column).AutoFitColumns()
        End Sub

        Public WriteOnly Property Visibility As WorksheetVisibility
            Set(value As WorksheetVisibility)
                Sheet.Hidden = If(value = WorksheetVisibility.Hidden, eWorkSheetHidden.Hidden, eWorkSheetHidden.Visible)
            End Set
        End Property

        ''' <summary>Protects the sheet; the flags name what users may still do.</summary>
        Public Sub Protect(password As String, options As ExcelSheetProtection)
            Protect(password)
            Sheet.Protection.AllowFormatColumns = options.HasFlag(ExcelSheetProtection.FormattingColumns)
            Sheet.Protection.AllowFormatRows = options.HasFlag(ExcelSheetProtection.FormattingRows)
            Sheet.Protection.AllowSelectLockedCells = options.HasFlag(ExcelSheetProtection.LockedCells)
            Sheet.Protection.AllowSelectUnlockedCells = options.HasFlag(ExcelSheetProtection.UnLockedCells)
        End Sub
    End Class

    ''' <summary>Names local to one sheet, which formulas call as Sheet!Name.</summary>
    Public Class INames
        Private ReadOnly Owner As IWorksheet

        Friend Sub New(owner As IWorksheet)
            Me.Owner = owner
        End Sub

        Public Sub Add(name As String, range As IRange)
            If Owner.Sheet.Names.ContainsKey(name) Then Owner.Sheet.Names.Remove(name)
            Owner.Sheet.Names.Add(name, range.Cells)
        End Sub
    End Class

    Partial Public Class IRange

        ''' <summary>The first cell's value as a number (0 when it holds none); setting it fills every cell.</summary>
        Public Property Number As Double
            Get
                Dim value = Owner.Sheet.Cells(Row, Column).Value
                Return If(TypeOf value Is Double OrElse TypeOf value Is Integer OrElse TypeOf value Is Decimal, Convert.ToDouble(value), 0)
            End Get
            Set(value As Double)
                Cells.Value = value
            End Set
        End Property

        ''' <summary>A formula, with or without its leading =.</summary>
        Public WriteOnly Property Formula As String
            Set(value As String)
                Cells.Formula = value.TrimStart("="c)
            End Set
        End Property

        Public WriteOnly Property FormulaArray As String
            Set(value As String)
                Cells.CreateArrayFormula(value.TrimStart("="c))
            End Set
        End Property

        Public WriteOnly Property FormulaHidden As Boolean
            Set(value As Boolean)
                Cells.Style.Hidden = value
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Cells.Style.Numberformat.Format = value
            End Set
        End Property

        Public WriteOnly Property HorizontalAlignment As ExcelHAlign
            Set(value As ExcelHAlign)
                Cells.Style.HorizontalAlignment = {ExcelHorizontalAlignment.General, ExcelHorizontalAlignment.Left, ExcelHorizontalAlignment.Center, ExcelHorizontalAlignment.Right}(value)
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As ExcelVAlign
            Set(value As ExcelVAlign)
                Cells.Style.VerticalAlignment = CType(value, ExcelVerticalAlignment)
            End Set
        End Property

        Public WriteOnly Property IndentLevel As Integer
            Set(value As Integer)
                Cells.Style.Indent = value
            End Set
        End Property

        ''' <summary>Merges the range, first undoing merges it overlaps.</summary>
        Public Sub Merge()
            For Each merged In Owner.Sheet.MergedCells.Where(Function(a) a IsNot Nothing).ToList()
                Dim other As New ExcelAddress(merged)
                If other.Start.Row <= LastRow AndAlso other.End.Row >= Row AndAlso other.Start.Column <= LastColumn AndAlso other.End.Column >= Column Then
                    Owner.Sheet.Cells(merged).Merge = False
                End If
            Next
            Cells.Merge = True
        End Sub

        Public Sub BorderAround()
            BorderAround(ExcelLineStyle.Thin)
        End Sub

        Public Sub BorderAround(style As ExcelLineStyle)
            Cells.Style.Border.BorderAround(LineStyle(style))
        End Sub

        ''' <summary>Draws the lines between the range's cells.</summary>
        Public Sub BorderInside(style As ExcelLineStyle)
            For r = Row To LastRow
                For c = Column To LastColumn
                    Dim border = Owner.Sheet.Cells(r, c).Style.Border
                    If r > Row Then border.Top.Style = LineStyle(style)
                    If c > Column Then border.Left.Style = LineStyle(style)
                Next
            Next
        End Sub

        Private Shared Function LineStyle(style As ExcelLineStyle) As ExcelBorderStyle
            Select Case style
                Case ExcelLineStyle.Thin : Return ExcelBorderStyle.Thin
                Case ExcelLineStyle.Medium : Return ExcelBorderStyle.Medium
                Case ExcelLineStyle.Thick : Return ExcelBorderStyle.Thick
                Case Else : Return ExcelBorderStyle.None
            End Select
        End Function

        Public Sub AutofitColumns()
            Cells.AutoFitColumns()
        End Sub

        ''' <summary>Lets Excel size the rows to their content when the file opens.</summary>
        Public Sub AutofitRows()
            ' No height is computed here. Syncfusion measures the content and sets each row's
            ' height at once.
            For r = Row To LastRow
                Owner.Sheet.Row(r).CustomHeight = False
            Next
        End Sub

        ''' <summary>Empties the cells, values and formats.</summary>
        Public Sub Clear()
            Cells.Clear()
        End Sub

        ''' <summary>The cells holding that number, or Nothing when none does.</summary>
        Public Function FindAll(value As Double, findType As ExcelFindType) As IRange()
            ' findType is not read, so only cells holding a Double or Integer are compared with
            ' value. Syncfusion chooses what to search by the find type passed.
            Dim found As New List(Of IRange)
            For r = Row To LastRow
                For c = Column To LastColumn
                    Dim cell = Owner.Sheet.Cells(r, c).Value
                    If (TypeOf cell Is Double OrElse TypeOf cell Is Integer) AndAlso Convert.ToDouble(cell) = value Then found.Add(New IRange(Owner, r, c, r, c))
                Next
            Next
            Return If(found.Count = 0, Nothing, found.ToArray())
        End Function
    End Class

    Partial Public Class IStyle
        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Style.Numberformat.Format = value
            End Set
        End Property

        ''' <summary>0 to 90 turns the text up, 91 to 180 down.</summary>
        Public WriteOnly Property Rotation As Integer
            Set(value As Integer)
                Style.TextRotation = value
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(value As Boolean)
                Style.WrapText = value
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As ExcelVAlign
            Set(value As ExcelVAlign)
                Style.VerticalAlignment = CType(value, ExcelVerticalAlignment)
            End Set
        End Property

        Partial Public Class IFont
            Public WriteOnly Property Size As Double
                Set(value As Double)
                    Owner.Style.Font.Size = CSng(value)
                End Set
            End Property

            Public WriteOnly Property Color As ExcelKnownColors
                Set(value As ExcelKnownColors)
                    Owner.Style.Font.Color.SetColor(Owner.Book.PaletteColor(value))
                End Set
            End Property

            Public WriteOnly Property Underline As ExcelUnderline
                Set(value As ExcelUnderline)
                    Owner.Style.Font.UnderLine = value <> ExcelUnderline.None
                End Set
            End Property
        End Class
    End Class

End Namespace
