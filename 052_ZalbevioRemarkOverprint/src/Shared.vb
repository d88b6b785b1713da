' Collects helpers shared across the overprint code. They create, unlock and release the PDF
' library object, normalize line breaks for element data, turn image bytes into cached temporary
' PNG files, delete files with retries, render a text element to a bitmap, and select fonts in the
' library. A library obtained from CreatePdfLibrary is released by passing it to CleanupLibrary.
' The imageFiles dictionary is module-wide state, and nothing in this module removes its entries.
Imports System.Drawing.Imaging
Imports System.IO
Imports Zalbevio.Remark.Overprint.DebenuPDFLibraryDLL1212
Imports System.Drawing
Imports System.Globalization

Friend Module [Shared]
    Friend Const LicenseKey As String = "YOUR-PDF-LIBRARY-LICENSE-KEY"
    Friend Const PointsPerInch As Integer = 72
    Friend Const PointsPerPixel As Single = 4 / 3 ' Avoids jaggies in REMARK.NET overprint output
    Friend Const PixelsPerPoint As Single = 1 / PointsPerPixel

    ''' <summary>
    ''' The library DLL is expected in the application's own directory, and CreatePdfLibrary refuses
    ''' to start without it.
    ''' </summary>
    Friend pdfLibraryLocation As String = Path.Combine(My.Application.Info.DirectoryPath, "DebenuPDFLibraryDLL1212.dll")

    ''' <summary>
    ''' Maps image bytes, encoded as Base64 text, to the temp PNG written for them, so the same
    ''' bytes reuse one file.
    ''' </summary>
    Friend imageFiles As New Dictionary(Of String, String)

    ''' <summary>
    ''' Takes the library ByRef so the caller's variable is set to Nothing. A selected document ID
    ''' of 0 means there is nothing to remove. A full garbage collection follows.
    ''' </summary>
    Friend Sub CleanupLibrary(ByRef library As PDFLibrary)
        If (library IsNot Nothing) Then
            Dim documentID As Integer = library.SelectedDocument()
            If (documentID <> 0) Then
                library.RemoveDocument(documentID)
            End If
            library = Nothing
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Throws at each of three stages: the DLL file is missing, it fails to load, or unlocking with
    ''' LicenseKey leaves Unlocked() at 0. On success the returned library is unlocked.
    ''' </summary>
    Friend Function CreatePdfLibrary() As PDFLibrary
        If (Not File.Exists(pdfLibraryLocation)) Then
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionLoadPDFEngine, pdfLibraryLocation))
        End If

        Dim library As New PDFLibrary(pdfLibraryLocation)
        If ((library Is Nothing) OrElse (Not library.LibraryLoaded())) Then
            library = Nothing
            Throw New Exception(String.Format(CultureInfo.InvariantCulture, My.Resources.ExceptionLoadPDFEngine, pdfLibraryLocation))
        End If

        library.UnlockKey(LicenseKey)
        If (library.Unlocked() = 0) Then
            Throw New Exception(My.Resources.ExceptionUnlockPDFEngine)
        End If

        Return library
    End Function

    ''' <summary>
    ''' Converts lone LF breaks to CRLF. Every LF first becomes CRLF, which turns an existing CRLF
    ''' into CR CR LF, and the second replace folds that back, so "a\nb" and "a\r\nb" both end as
    ''' "a\r\nb". Null, whitespace-only input and text without LF are returned unchanged.
    ''' </summary>
    Friend Function FormatNewLineCharacters(value As String) As String
        If (String.IsNullOrWhiteSpace(value)) Then
            Return value
        End If

        If Not (value.Contains(vbLf)) Then
            Return value
        End If

        ' Replace all unix newline (\n) characters with windows (\r\n)
        value = value.Replace(vbLf, vbCrLf)

        ' Replace all double carriage returns with just one carriage return
        value = value.Replace(vbCr + vbCrLf, vbCrLf)

        Return value
    End Function

    Friend Function IsStringFound(sourceString As String, searchText As String) As Boolean
        Return (sourceString.IndexOf(searchText, StringComparison.InvariantCultureIgnoreCase) <> -1)
    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each character in order of appearance, so "banana" gives
    ''' "ban".
    ''' </summary>
    Friend Function GetDistinctCharacters(value As String) As String
        Dim result As Char() = value.Distinct().ToArray()
        Return New String(result)
    End Function

    ''' <summary>
    ''' Returns the path of a temp PNG holding the decoded image, or an empty string for null, empty
    ''' or undecodable bytes. The Base64 text of the whole array is the cache key, so identical
    ''' bytes reuse the first file. A failure is not cached.
    ''' </summary>
    Friend Function AsImageFile(bytes() As Byte) As String
        Try
            If ((bytes Is Nothing) OrElse (bytes.Length <= 0)) Then
                Return String.Empty
            End If

            Dim cacheKey As String = Convert.ToBase64String(bytes)
            If (imageFiles.ContainsKey(cacheKey)) Then
                Return imageFiles(cacheKey)
            End If

            Dim filename As String = String.Empty
            Using ms As New MemoryStream(bytes)
                Using image As Drawing.Image = Drawing.Image.FromStream(ms)
                    ' Random names are drawn until one is not already present in the temp folder.
                    Do
                        filename = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName + ".png")
                    Loop Until ((Not File.Exists(filename)))
                    image.Save(filename, ImageFormat.Png)
                End Using
            End Using

            imageFiles(cacheKey) = filename

            Return filename
        Catch ex As Exception
            Debug.Write(ex)
            Return String.Empty
        End Try
    End Function

    Friend Function DeleteFileEx(filename As String) As Boolean
        ' Makes up to 10 attempts back to back with no wait between them. A missing file counts as
        ' deleted, and False returns only after all 10 attempts throw.
        Dim tries As Integer = 10
        Do
            Try
                If (File.Exists(filename)) Then
                    File.Delete(filename)
                End If
                Return True
            Catch ex As Exception
                Debug.Write(ex)
                tries = tries - 1
            End Try
        Loop While ((tries > 0))
        Return False
    End Function

#Disable Warning IDE1006 ' Naming Styles
    Public Function TextToImage(ByRef oTextElement As TextElement) As Drawing.Image
#Enable Warning IDE1006 ' Naming Styles
        ' The bitmap size is the element's point size times 4/3, rounded by CInt, plus one pixel,
        ' so a 100 by 30 element gives 134 by 41. The caller owns the returned image.
        Dim img As New Drawing.Bitmap(CInt((oTextElement.Size.Width * PointsPerPixel)) + 1, CInt((oTextElement.Size.Height * PointsPerPixel)) + 1)

        Using g = Graphics.FromImage(img)
            If (Not oTextElement.BackColor.IsEmpty) Then
                g.Clear(oTextElement.BackColor)
            Else
                g.Clear(Color.White)
            End If
            Using drawBrush = New SolidBrush(oTextElement.Color)
                Using sf = New StringFormat()
                    ' If our culture is RTL, we need to change some settings:
                    If (My.Application.UICulture.TextInfo.IsRightToLeft = True) Then
                        sf.FormatFlags = StringFormatFlags.DirectionRightToLeft
                        Select Case oTextElement.HAlign
                            Case TextElement.HorizontalAlign.Left
                                sf.Alignment = StringAlignment.Far ' No synonym for Left?
                            Case TextElement.HorizontalAlign.Center
                                sf.Alignment = StringAlignment.Center
                            Case Else
                                sf.Alignment = StringAlignment.Near ' near == right in this case
                        End Select
                    Else
                        Select Case oTextElement.HAlign
                            Case TextElement.HorizontalAlign.Center
                                sf.Alignment = StringAlignment.Center
                            Case TextElement.HorizontalAlign.Right
                                sf.Alignment = StringAlignment.Far
                            Case Else
                                sf.Alignment = StringAlignment.Near ' near == left
                        End Select
                    End If

                    Select Case oTextElement.VAlign
                        Case TextElement.VerticalAlign.Center
                            sf.LineAlignment = StringAlignment.Center
                        Case TextElement.VerticalAlign.Bottom
                            sf.LineAlignment = StringAlignment.Far
                        Case Else
                            sf.LineAlignment = StringAlignment.Near
                    End Select

                    g.DrawString(oTextElement.Data, oTextElement.Font, drawBrush, New RectangleF(0, 0, (oTextElement.Size.Width * PointsPerPixel), (oTextElement.Size.Height * PointsPerPixel)), sf)

                    g.Save()
                End Using
            End Using
        End Using

        Return img
    End Function

    ''' <summary>
    ''' Joins each value's ToString with a vertical tab to form one comparison key, so 12 and
    ''' "Arial" give "12" &amp; vbVerticalTab &amp; "Arial".
    ''' </summary>
    Friend Function GetPropertyStateCache(ParamArray values As Object()) As String
        Const KeyDelimiter As String = vbVerticalTab

        Return String.Join(KeyDelimiter, values.Select(Function(item) item.ToString()))
    End Function

    Friend Function Reverse(sText As String) As String
        Dim cText As Char() = sText.ToCharArray()
        Array.Reverse(cText)
        Return New String(cText)
    End Function

    ''' <summary>
    ''' Returns False at the first step that fails: library validation, font registration (ID 0), or
    ''' any library setter returning 0. The font is registered under a key built from the text and
    ''' the font. Underline and strikeout both go through SetTextUnderline, so with both set the
    ''' strikeout call comes last.
    ''' </summary>
    Friend Function SetFont(ByRef library As PDFLibrary, documentFonts As DocumentFonts, textElement As TextElement, Optional embed As Boolean = True) As Boolean
        If (Not Document.ValidateLibrary(library)) Then
            Return False
        End If

        Dim fontID As Integer = documentFonts.AddFont(library, DocumentFonts.GetFontKey(textElement.Data, textElement.Font), textElement.Data, embed)
        If (fontID = 0) Then
            Return False
        End If

        If (library.SelectFont(fontID) = 0) Then
            Return False
        End If

        If (textElement.Font.Underline = True) AndAlso (library.SetTextUnderline(DocumentFonts.TextUnderlineStyle.SingleLine) = 0) Then
            Return False
        End If

        If (textElement.Font.Strikeout = True) AndAlso (library.SetTextUnderline(DocumentFonts.TextUnderlineStyle.Strikeout) = 0) Then
            Return False
        End If

        If (library.SetTextSize(textElement.Font.SizeInPoints) = 0) Then
            Return False
        End If

        If (library.SetTextAlign(textElement.HAlign) = 0) Then
            Return False
        End If

        Return True
    End Function

End Module
