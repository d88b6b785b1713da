Imports Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212

''' <summary>
''' The overprint document. Holds the utility PDF library that measures its text, created on first
''' use, with the fonts added to it and the measured text sizes.
''' </summary>
Public Class Document

    Private _utilityPdfLibrary As PDFLibrary
    Private ReadOnly _documentFonts As New DocumentFonts()
    Private ReadOnly _textSizeCache As New Dictionary(Of String, Size)
    Private ReadOnly _textMeasuring As TextMeasuring

    Public Sub New()
        _textMeasuring = New TextMeasuring(Me)
    End Sub

    ''' <summary>
    ''' The library the document measures with; CreatePdfLibrary throws when it cannot be loaded or unlocked.
    ''' </summary>
    Friend ReadOnly Property UtilityPdfLibrary As PDFLibrary
        Get
            If (_utilityPdfLibrary Is Nothing) Then
                _utilityPdfLibrary = CreatePdfLibrary()
            End If
            Return _utilityPdfLibrary
        End Get
    End Property

    ''' <summary>
    ''' True when the library is there and unlocked.
    ''' </summary>
    Friend Shared Function ValidateLibrary(library As PDFLibrary) As Boolean
        Return (library IsNot Nothing) AndAlso (library.Unlocked() <> 0)
    End Function

    ''' <summary>
    ''' The size of the element's text, wrapped to its MaxWidth when that is set.
    ''' </summary>
    Public Function GetTextSize(textElement As TextElement) As Size
        Return _textMeasuring.GetTextSize(_documentFonts, _textSizeCache, textElement, textElement.MaxWidth)
    End Function

End Class
