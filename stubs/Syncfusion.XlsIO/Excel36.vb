' Part of the Syncfusion XlsIO stand-in: the extended format a cell style is also seen as, and
' row heights in points, which the Excel36 report (044) calls. The library is not served; see
' ExcelEngine.vb.
Imports System.Drawing

Namespace Syncfusion.XlsIO

    Public Interface IExtendedFormat
        WriteOnly Property Color As Color
        ReadOnly Property Font As IStyle.IFont
    End Interface

    Partial Public Class IStyle
        Implements IExtendedFormat

        Private WriteOnly Property ExtendedColor As Color Implements IExtendedFormat.Color
            Set(value As Color)
                Color = value
            End Set
        End Property

        Private ReadOnly Property ExtendedFont As IFont Implements IExtendedFormat.Font
            Get
                Return Font
            End Get
        End Property
    End Class

    Partial Public Class IWorksheet
        Public Function GetRowHeight(row As Integer) As Double
            Return Sheet.Row(row).Height
        End Function

        Public Sub SetRowHeight(row As Integer, height As Double)
            Sheet.Row(row).Height = height
            Sheet.Row(row).CustomHeight = True
        End Sub
    End Class

End Namespace
