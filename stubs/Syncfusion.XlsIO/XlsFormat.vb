' Part of the Syncfusion XlsIO stand-in: reads and writes Excel 97-2003 (.xls) workbooks with
' NPOI, moving cell values, formulas, row heights, column widths and pictures to and from the
' EPPlus package the stand-in works on.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports OfficeOpenXml

Namespace Syncfusion.XlsIO

    Friend Module XlsFormat

        Function Read(bytes As Byte()) As ExcelPackage
            Dim package As New ExcelPackage()
            Dim book As New HSSFWorkbook(New MemoryStream(bytes))
            For i = 0 To book.NumberOfSheets - 1
                Dim source = book.GetSheetAt(i)
                Dim target = package.Workbook.Worksheets.Add(source.SheetName)
                For Each row As IRow In source
                    For Each cell In row.Cells
                        ' A formula cell comes in as its cached result only, and no styles, row
                        ' heights, column widths or pictures are read, whereas Syncfusion keeps
                        ' formulas, formats and pictures when it opens an .xls file.
                        Dim kind = If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                        Dim dest = target.Cells(cell.RowIndex + 1, cell.ColumnIndex + 1)
                        Select Case kind
                            Case CellType.Numeric
                                dest.Value = If(DateUtil.IsCellDateFormatted(cell), CObj(cell.DateCellValue), cell.NumericCellValue)
                                If TypeOf dest.Value Is DateTime Then dest.Style.Numberformat.Format = "m/d/yyyy"
                            Case CellType.String : dest.Value = cell.StringCellValue
                            Case CellType.Boolean : dest.Value = cell.BooleanCellValue
                        End Select
                    Next
                Next
            Next
            Return package
        End Function

        Sub Write(package As ExcelPackage, fileName As String)
            Dim book As New HSSFWorkbook()
            Dim dateStyle = book.CreateCellStyle()
            dateStyle.DataFormat = book.CreateDataFormat().GetFormat("m/d/yyyy")
            For Each source In package.Workbook.Worksheets
                Dim target = book.CreateSheet(source.Name)
                If source.Dimension IsNot Nothing Then
                    For r = 1 To source.Dimension.End.Row
                        Dim row = target.CreateRow(r - 1)
                        If source.Row(r).CustomHeight Then row.HeightInPoints = CSng(source.Row(r).Height)
                        For c = 1 To source.Dimension.End.Column
                            Dim cell = source.Cells(r, c)
                            If Not String.IsNullOrEmpty(cell.Formula) Then
                                row.CreateCell(c - 1).SetCellFormula(cell.Formula)
                            ElseIf cell.Value IsNot Nothing Then
                                Dim dest = row.CreateCell(c - 1)
                                Select Case True
                                    Case TypeOf cell.Value Is Boolean : dest.SetCellValue(CBool(cell.Value))
                                    Case TypeOf cell.Value Is DateTime : dest.SetCellValue(CDate(cell.Value)) : dest.CellStyle = dateStyle
                                    Case TypeOf cell.Value Is String : dest.SetCellValue(CStr(cell.Value))
                                    Case Else : dest.SetCellValue(Convert.ToDouble(cell.Value))
                                End Select
                            End If
                        Next
                    Next
                    For c = 1 To source.Dimension.End.Column
                        target.SetColumnWidth(c - 1, CInt(source.Column(c).Width * 256))
                    Next
                End If
                Dim patriarch = target.CreateDrawingPatriarch()
                For Each picture In source.Drawings.OfType(Of Drawing.ExcelPicture)()
                    Using png As New MemoryStream()
                        picture.Image.Save(png, System.Drawing.Imaging.ImageFormat.Png)
                        Dim index = book.AddPicture(png.ToArray(), PictureType.PNG)
                        ' Each picture is stretched over the one cell at its top left corner, so
                        ' the size set through IPictureShape is not written, unlike Syncfusion,
                        ' which saves pictures at their set size.
                        Dim anchor As New HSSFClientAnchor(0, 0, 0, 0, picture.From.Column, picture.From.Row, picture.From.Column + 1, picture.From.Row + 1)
                        patriarch.CreatePicture(anchor, index)
                    End Using
                Next
            Next
            Using output = File.Create(fileName)
                book.Write(output)
            End Using
        End Sub

    End Module

End Namespace
