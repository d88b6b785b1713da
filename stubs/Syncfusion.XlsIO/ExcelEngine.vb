' Stand-in for Syncfusion XlsIO (engine, application, workbook collection, enums).
' The library is not served. This keeps the type and member names the project calls and does
' the work over EPPlus (.xlsx), NPOI (Excel 97-2003 .xls) and plain .NET (delimited text).
' The library's interfaces are plain classes here.
Imports OfficeOpenXml

Namespace Syncfusion.XlsIO

    Public Enum ExcelVersion
        Excel97to2003 = 0
        Excel2007 = 1
        Excel2010 = 2
        Excel2013 = 3
        Excel2016 = 4
    End Enum

    ''' <summary>How a file is read. Every value detects the format from the file's content.</summary>
    Public Enum ExcelOpenType
        Automatic = 0
    End Enum

    Public Enum ExcelMoveDirection
        MoveLeft = 0
        MoveUp = 1
        None = 2
    End Enum

    Public Class ExcelEngine
        Implements IDisposable

        Public ReadOnly Property Excel As New IApplication()

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class IApplication
        ''' <summary>The version a created or opened .xlsx workbook takes.</summary>
        Public Property DefaultVersion As ExcelVersion = ExcelVersion.Excel2016
        Public ReadOnly Property Workbooks As IWorkbooks

        Friend Sub New()
            Workbooks = New IWorkbooks(Me)
        End Sub
    End Class

    Public Class IWorkbooks
        Private ReadOnly App As IApplication

        Friend Sub New(app As IApplication)
            Me.App = app
        End Sub

        ''' <summary>A workbook with one sheet for each name, in that order.</summary>
        Public Function Create(names As String()) As IWorkbook
            Dim book As New IWorkbook(New ExcelPackage(), App.DefaultVersion)
            For Each name In names
                book.Worksheets.Create(name)
            Next
            Return book
        End Function

        ''' <summary>A workbook with sheets Sheet1 to SheetN.</summary>
        Public Function Create(count As Integer) As IWorkbook
            Dim book As New IWorkbook(New ExcelPackage(), App.DefaultVersion)
            For i = 1 To count
                book.Worksheets.Create()
            Next
            Return book
        End Function

        ''' <summary>Opens .xlsx or .xls, found by the file's signature; anything else as comma-separated text.</summary>
        Public Function Open(fileName As String) As IWorkbook
            Dim bytes = File.ReadAllBytes(fileName)
            If bytes.Length >= 4 AndAlso bytes(0) = &H50 AndAlso bytes(1) = &H4B Then
                Return New IWorkbook(New ExcelPackage(New MemoryStream(bytes)), App.DefaultVersion)
            ElseIf bytes.Length >= 8 AndAlso BitConverter.ToUInt64(bytes, 0) = &HE11AB1A1E011CFD0UL Then
                Return New IWorkbook(XlsFormat.Read(bytes), ExcelVersion.Excel97to2003)
            End If
            Return Open(fileName, ",")
        End Function

        Public Function Open(fileName As String, openType As ExcelOpenType) As IWorkbook
            Return Open(fileName)
        End Function

        ''' <summary>Opens delimited text into one sheet named after the file.</summary>
        Public Function Open(fileName As String, separator As String) As IWorkbook
            Return Open(fileName, separator, Text.Encoding.Default)
        End Function

        Public Function Open(fileName As String, separator As String, encoding As Text.Encoding) As IWorkbook
            Dim book As New IWorkbook(New ExcelPackage(), App.DefaultVersion)
            Dim name = Text.RegularExpressions.Regex.Replace(Path.GetFileNameWithoutExtension(fileName), "[:\\/?*\[\]]", "_")
            Dim sheet = book.Worksheets.Create(If(name.Length > 31, name.Substring(0, 31), name))
            Dim row = 0
            For Each fields In DelimitedText.Read(fileName, separator, encoding)
                row += 1
                For col = 0 To fields.Count - 1
                    If fields(col).Length > 0 Then sheet.SetText(row, col + 1, fields(col))
                Next
            Next
            Return book
        End Function
    End Class

End Namespace
