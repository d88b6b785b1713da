' Stand-in for Syncfusion XlsIO workbooks and their sheet collections, over an EPPlus package.
' The library is not served; see ExcelEngine.vb.
Imports OfficeOpenXml

Namespace Syncfusion.XlsIO

    Partial Public Class IWorkbook
        Friend ReadOnly Package As ExcelPackage
        Private ReadOnly Sheets As New List(Of IWorksheet)

        ''' <summary>The format SaveAs writes: Excel97to2003 writes .xls, the others .xlsx.</summary>
        Public Property Version As ExcelVersion
        Public ReadOnly Property Worksheets As IWorksheets
        Public ReadOnly Property TabSheets As ITabSheets
        Public Property ActiveSheetIndex As Integer

        Friend Sub New(package As ExcelPackage, version As ExcelVersion)
            Me.Package = package
            Me.Version = version
            Worksheets = New IWorksheets(Me, Sheets)
            TabSheets = New ITabSheets(Sheets)
            For Each ws In package.Workbook.Worksheets
                Sheets.Add(New IWorksheet(ws, Me))
            Next
        End Sub

        Public ReadOnly Property ActiveSheet As IWorksheet
            Get
                Return Sheets(ActiveSheetIndex)
            End Get
        End Property

        Public Sub SaveAs(fileName As String)
            For Each sheet In Sheets
                sheet.Flush()
            Next
            If Version = ExcelVersion.Excel97to2003 Then
                XlsFormat.Write(Package, fileName)
            Else
                File.WriteAllBytes(fileName, Package.GetAsByteArray())
            End If
        End Sub

        Public Sub Close()
            Package.Dispose()
        End Sub
    End Class

    Public Class ITabSheets
        Private ReadOnly Sheets As List(Of IWorksheet)

        Friend Sub New(sheets As List(Of IWorksheet))
            Me.Sheets = sheets
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Sheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ITabSheet
            Get
                Return Sheets(index)
            End Get
        End Property
    End Class

    Public Class IWorksheets
        Implements IEnumerable(Of IWorksheet)

        Private ReadOnly Book As IWorkbook
        Private ReadOnly Sheets As List(Of IWorksheet)

        Friend Sub New(book As IWorkbook, sheets As List(Of IWorksheet))
            Me.Book = book
            Me.Sheets = sheets
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Sheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IWorksheet
            Get
                Return Sheets(index)
            End Get
        End Property

        ''' <summary>The sheet of that name, ignoring case, or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As IWorksheet
            Get
                Return Sheets.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>Adds a sheet at the end. Excel's naming rules apply: 1 to 31 characters, none of : \ / ? * [ ], unique.</summary>
        Public Function Create(name As String) As IWorksheet
            If String.IsNullOrEmpty(name) OrElse name.Length > 31 OrElse name.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 OrElse
                name.StartsWith("'") OrElse name.EndsWith("'") OrElse Item(name) IsNot Nothing Then
                Throw New ArgumentException("Invalid or repeated sheet name: " & name)
            End If
            Dim sheet As New IWorksheet(Book.Package.Workbook.Worksheets.Add(name), Book)
            Sheets.Add(sheet)
            Return sheet
        End Function

        ''' <summary>Adds a sheet named SheetN, N the lowest free number.</summary>
        Public Function Create() As IWorksheet
            Dim n = Sheets.Count + 1
            While Item("Sheet" & n) IsNot Nothing
                n += 1
            End While
            Return Create("Sheet" & n)
        End Function

        Public Sub Remove(name As String)
            Dim sheet = Item(name)
            Book.Package.Workbook.Worksheets.Delete(sheet.Sheet)
            Sheets.Remove(sheet)
        End Sub

        Public Sub Remove(index As Integer)
            Remove(Sheets(index).Name)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of IWorksheet) Implements IEnumerable(Of IWorksheet).GetEnumerator
            Return Sheets.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace
