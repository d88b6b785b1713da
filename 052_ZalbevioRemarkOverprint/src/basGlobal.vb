' Provides shared helpers for a program that loads a native PDF library from the application
' folder, unlocks it and keeps one lazily created instance in a module field, along with string,
' file and image utilities. CreatePdfLibrary does the loading and unlocking, and
' InitializeUtilityPDFLibrary calls it only while the shared instance is still unset. AsImageFile
' writes image bytes to temporary PNG files and remembers each path per content in a module-wide
' dictionary. TextToImage renders a TextElement into a bitmap sized from its point dimensions.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text

Module basGlobal

    Friend utilityPdfLibrary As DebenuPDFLibraryDLL1212.PDFLibrary
    Friend pdfLibraryLocation As String = Path.Combine(My.Application.Info.DirectoryPath, "DebenuPDFLibraryDLL1212.dll")
    Friend Const LicenseKey As String = "YOUR-PDF-LIBRARY-LICENSE-KEY"
    Friend Const PointsPerInch As Int32 = 72
    ''' <summary>
    ''' The two scale factors are reciprocals (1.3333334 × 0.75 ≈ 1); TextToImage multiplies point
    ''' sizes by the first one to get bitmap pixels.
    ''' </summary>
    Friend Const PointsPerPixel As Single = 1.3333334F
    Friend Const PixelsPerPoint As Single = 0.75F

    ''' <summary>
    ''' Maps the Base64 form of image bytes to the temporary PNG path written by AsImageFile;
    ''' nothing in this module removes entries or deletes those files.
    ''' </summary>
    Friend imageFiles As Dictionary(Of String, String) = New System.Collections.Generic.Dictionary(Of String, String)()

    ''' <summary>
    ''' Returns True only when the shared instance exists and reports itself unlocked; a failed
    ''' creation leaves the field Nothing, so the next call tries again.
    ''' </summary>
    Friend Function InitializeUtilityPDFLibrary() As Boolean
        Try
            If utilityPdfLibrary Is Nothing Then
                utilityPdfLibrary = CreatePdfLibrary()
            End If
            Return utilityPdfLibrary IsNot Nothing AndAlso utilityPdfLibrary.Unlocked() <> 0
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The parameter is ByRef so the caller's own variable is cleared after the selected document
    ''' is removed from the library.
    ''' </summary>
    Friend Sub CleanupLibrary(ByRef library As DebenuPDFLibraryDLL1212.PDFLibrary)
        If library Is Nothing Then Exit Sub
        Dim nDocId As Integer = library.SelectedDocument()
        library.RemoveDocument(nDocId)
        library = Nothing
        GC.Collect()
    End Sub

    Friend Function CreatePdfLibrary() As DebenuPDFLibraryDLL1212.PDFLibrary
        Try
            ' Every failure below, including the two thrown exceptions caught at the end, ends in
            ' Nothing, so callers only learn whether a usable, unlocked library came back.
            If Not File.Exists(pdfLibraryLocation) Then
                Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionLoadPDFEngine, pdfLibraryLocation))
            End If
            Dim library As New DebenuPDFLibraryDLL1212.PDFLibrary(pdfLibraryLocation)
            If Not library.LibraryLoaded() Then
                library = Nothing
                Return Nothing
            End If
            library.UnlockKey(LicenseKey)
            If library.Unlocked() = 0 Then
                Throw New Exception(My.Resources.ExceptionUnlockPDFEngine)
            End If
            Return library
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns bare LF into CRLF without doubling existing pairs: "a\nb" becomes "a\r\nb", while
    ''' "a\r\nb" first becomes "a\r\r\nb" and the second Replace restores "a\r\nb". A lone CR is
    ''' untouched, and whitespace-only input such as a single LF is returned unchanged.
    ''' </summary>
    Friend Function FormatNewLineCharacters(value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Return value
        End If
        If (Not value.Contains(vbLf)) Then
            Return value
        End If
        value = value.Replace(vbLf, vbCrLf)
        value = value.Replace(vbCr & vbCrLf, vbCrLf)
        Return value
    End Function

    Friend Function IsStringFound(sourceString As String, searchText As String) As Boolean
        ' An empty searchText gives index 0 and therefore True; a Nothing sourceString throws.
        Return sourceString.IndexOf(searchText, StringComparison.InvariantCultureIgnoreCase) <> -1
    End Function

    Friend Function GetDistinctCharacters(value As String) As String
        ' Keeps each character once, so "banana" yields "ban".
        Return New String(value.Distinct().ToArray())
    End Function

    Friend Function AsImageFile(bytes As Byte()) As String
        Try
            If bytes Is Nothing OrElse (bytes.Length <= 0) Then
                Return String.Empty
            End If

            ' The raw bytes, encoded as Base64, form the cache key, so identical image content
            ' returns the same temporary PNG.
            Dim key = Convert.ToBase64String(bytes)
            If imageFiles.ContainsKey(key) Then
                Return imageFiles(key)
            End If

            Dim filePath As String = String.Empty
            Using ms As MemoryStream = New MemoryStream(bytes)
                Using img As Image = Image.FromStream(ms)
                    ' Draws random temporary names until one is unused, so no existing file is
                    ' overwritten.
                    Do
                        filePath = System.IO.Path.Combine(Path.GetTempPath(),
                                System.IO.Path.GetRandomFileName() & ".png")
                    Loop While File.Exists(filePath)

                    ' Re-encodes whatever format the bytes hold as PNG; bytes that cannot be
                    ' decoded throw, which returns an empty string and caches nothing.
                    img.Save(filePath, ImageFormat.Png)
                End Using
            End Using

            imageFiles(key) = filePath
            Return filePath
        Catch e As Exception
            Return String.Empty
        End Try
    End Function


    Friend Function DeleteFileEx(filename As String) As Boolean
        ' Allows up to 10 attempts with no pause between them; a file that does not exist counts
        ' as success.
        Dim iTries As Int32 = 10
        Do
            Try
                If File.Exists(filename) Then File.Delete(filename)
                Return True
            Catch e As Exception
                iTries -= 1
            End Try
        Loop While iTries > 0
        Return False
    End Function

    Public Function TextToImage(ByRef oTextElement As TextElement) As Image
        With oTextElement
            ' Adds one pixel beyond each scaled size; for example, 72 points wide gives 96 + 1 =
            ' 97 pixels. The drawing rectangle below uses the unrounded scaled size.
            Dim newImage As Bitmap = New Bitmap(CInt(.Size.Width * PointsPerPixel) + 1, CInt(.Size.Height * PointsPerPixel) + 1)

            Using theGraphics As Graphics = Graphics.FromImage(newImage)
                ' An empty BackColor falls back to white rather than leaving the bitmap's initial
                ' transparent pixels.
                If Not .BackColor.IsEmpty Then
                    theGraphics.Clear(.BackColor)
                Else
                    theGraphics.Clear(Color.White)
                End If

                Using blackTextBrush As Brush = New SolidBrush(.Color)
                    Using drawFormat As StringFormat = New StringFormat()
                        ' Under a right-to-left UI culture the Far edge is on the left, so Left
                        ' maps to Far and Right falls through to Near.
                        If My.Application.UICulture.TextInfo.IsRightToLeft Then
                            drawFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
                            Select Case .HAlign
                                Case TextElement.HorizontalAlign.Left
                                    drawFormat.Alignment = StringAlignment.Far
                                Case TextElement.HorizontalAlign.Center
                                    drawFormat.Alignment = StringAlignment.Center
                                Case Else
                                    drawFormat.Alignment = StringAlignment.Near
                            End Select
                        Else
                            Select Case .HAlign
                                Case TextElement.HorizontalAlign.Right
                                    drawFormat.Alignment = StringAlignment.Far
                                Case TextElement.HorizontalAlign.Center
                                    drawFormat.Alignment = StringAlignment.Center
                                Case Else
                                    drawFormat.Alignment = StringAlignment.Near
                            End Select
                        End If

                        Select Case .VAlign
                            Case TextElement.VerticalAlign.Center
                                drawFormat.LineAlignment = StringAlignment.Center
                            Case TextElement.VerticalAlign.Bottom
                                drawFormat.LineAlignment = StringAlignment.Far
                            Case Else
                                drawFormat.LineAlignment = StringAlignment.Near
                        End Select

                        theGraphics.DrawString(.Data, .Font, blackTextBrush,
                                               New RectangleF(0, 0, .Size.Width * PointsPerPixel, .Size.Height * PointsPerPixel), drawFormat)

                        theGraphics.Save()
                    End Using
                End Using
            End Using

            ' The caller owns the returned bitmap and is responsible for disposing it.
            Return newImage
        End With
    End Function


    Friend Function GetPropertyStateCache(ParamArray values As Object()) As String
        ' Joins each value's ToString with Chr(11) between them; for example, (1, "a") gives "1" &
        ' Chr(11) & "a". A Nothing item throws, and numbers format with the current culture.
        Return String.Join(Chr(11), values.Select(Function(item) item.ToString()))
    End Function

    Friend Function Reverse(sText As String) As String
        ' Reverses UTF-16 code units, so "abc" becomes "cba" but surrogate pairs are split apart;
        ' Nothing input throws.
        Dim charArray = sText.ToCharArray()
        Array.Reverse(charArray)
        Return New String(charArray)
    End Function

End Module
