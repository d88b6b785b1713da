''' <summary>
''' Inserts an image file into a RichTextBox at its current selection. InsertImage checks the file
''' size against a limit and loads the file, taking icons through their handle. It then builds an
''' RTF fragment from GetFontTable, GetImagePrefix and GetRTFImage and assigns it to SelectedRtf.
''' The last two helpers read oRichTextBox, so InsertImage must set that field before calling them.
''' The picture is drawn into an enhanced metafile, converted by GDI+ to Windows metafile bytes and
''' written as hex. If any of that throws, the image goes in through the clipboard instead.
''' </summary>
Public Class clsInsertImage

    Private Enum EMFToWMFBitsFlags
        [Default] = 0
        Embed = 1
        IncludePlaceable = 2
        NoXORClip = 4
    End Enum

    Private oRichTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' Defaults to 1048576 bytes (1024 × 1024) and is compared with the file's length on disk, not
    ''' with the decoded image.
    ''' </summary>
    Private lImageSizeLimit As Long = 1048576
    ''' <summary>
    ''' Raised before the final size decision, so a handler may shrink the file or raise
    ''' MaxImageFileSize, and both are read again afterwards.
    ''' </summary>
    Public Event ImageSizeLimit()

    ''' <summary>
    ''' GetRTFImage calls this twice. The first call passes size 0 and no buffer to learn the byte
    ''' count, and the second fills a buffer of exactly that size.
    ''' </summary>
    Private Declare Function GdipEmfToWmfBits Lib "gdiplus.dll" (ByVal _
        hEmf As IntPtr, ByVal bufferSize As UInteger, ByVal _
        buffer() As Byte, ByVal mappingMode As Integer, ByVal flags As _
        EMFToWMFBitsFlags) As UInteger

    Private Declare Function DeleteEnhMetaFile Lib "gdi32.dll" (ByVal hemf As IntPtr) As Boolean

    Public Property MaxImageFileSize() As Long
        Get
            Return lImageSizeLimit
        End Get
        Set(ByVal Value As Long)
            lImageSizeLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when the box is Nothing or the file name is empty or missing. Any exception
    ''' from loading or inserting ends in an error message box instead of propagating.
    ''' </summary>
    Public Sub InsertImage(ByVal oRTB As System.Windows.Forms.RichTextBox, ByVal sFileName As String)
        Try
            If oRTB IsNot Nothing Then
                Dim bInsertImage As Boolean = True
                If Not String.IsNullOrEmpty(sFileName) AndAlso IO.File.Exists(sFileName) Then
                    Dim oFileInfo As New System.IO.FileInfo(sFileName)
                    If oFileInfo.Length > lImageSizeLimit Then
                        RaiseEvent ImageSizeLimit()
                        ' FileInfo caches the length, so without Refresh a file shrunk by a
                        ' handler would still be rejected.
                        oFileInfo.Refresh()
                        bInsertImage = (oFileInfo.Length <= lImageSizeLimit)
                    End If
                    If bInsertImage Then
                        Dim oImage As System.Drawing.Image = Nothing
                        oRichTextBox = oRTB
                        ' The comparison ignores case, so ".ICO" also takes the icon path.
                        If String.Compare(IO.Path.GetExtension(sFileName), ".ico", True) = 0 Then
                            Using oIcon As System.Drawing.Icon = New Drawing.Icon(sFileName)
                                oImage = System.Drawing.Bitmap.FromHicon(oIcon.Handle)
                            End Using
                        Else
                            oImage = System.Drawing.Image.FromFile(sFileName)
                        End If
                        If oImage IsNot Nothing Then
                            Dim sbInsert As New System.Text.StringBuilder
                            ' Wraps the picture in a complete RTF document that SelectedRtf
                            ' accepts; the closing brace is appended after the picture.
                            sbInsert.Append("{\rtf1\ansi\ansicpg1252\deff0\deflang1033")
                            sbInsert.Append(Me.GetFontTable(oRichTextBox.Font))
                            Try
                                sbInsert.Append(Me.GetImagePrefix(oImage))
                                sbInsert.Append(Me.GetRTFImage(oImage))
                                sbInsert.Append("}")
                                oRichTextBox.SelectedRtf = sbInsert.ToString
                            Catch
                                ' Only the clipboard's text is saved and restored; other clipboard
                                ' formats are left replaced by the image.
                                Dim sClipboard As String = System.Windows.Forms.Clipboard.GetText
                                System.Windows.Forms.Clipboard.SetImage(oImage)
                                oRichTextBox.Paste()
                                If Not String.IsNullOrEmpty(sClipboard) Then
                                    System.Windows.Forms.Clipboard.SetText(sClipboard)
                                End If
                            End Try
                            oImage.Dispose()
                        End If
                    Else
                        ' Reached only when the file is still over the limit after the event
                        ' handlers have run.
                        System.Windows.Forms.MessageBox.Show("The specified image is too large and cannot be inserted. The size limit is " & lImageSizeLimit.ToString & " bytes.", My.Application.Info.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    End If
                End If
            End If
        Catch
            System.Windows.Forms.MessageBox.Show("Unable to insert the specified image.", My.Application.Info.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-entry font table that defines \f0, the default font named by \deff0, as the
    ''' box's font. For example, Arial gives {\fonttbl{\f0\fswiss\fcharset0 Arial;}}, and an
    ''' unlisted family gets \fnil. A null font yields an empty string.
    ''' </summary>
    Private Function GetFontTable(ByVal oFont As System.Drawing.Font) As String
        Dim sFontTable As String = String.Empty
        If oFont IsNot Nothing Then
            Dim sbFontTable As New System.Text.StringBuilder
            Dim hdFonts As New System.Collections.Specialized.HybridDictionary
            hdFonts.Add("Arial", "fswiss")
            hdFonts.Add("Microsoft Sans Serif", "fswiss")
            hdFonts.Add("Times New Roman", "froman")
            hdFonts.Add("Courier New", "fmodern")
            hdFonts.Add("UNKNOWN", "fnil")
            sbFontTable.Append("{\fonttbl{\f0\")
            If hdFonts.Contains(oFont.FontFamily.Name) Then
                sbFontTable.Append(hdFonts(oFont.FontFamily.Name))
            Else
                sbFontTable.Append(hdFonts("UNKNOWN"))
            End If
            sbFontTable.Append("\fcharset0 ")
            sbFontTable.Append(oFont.Name)
            sbFontTable.Append(";}}")
            sFontTable = sbFontTable.ToString
        End If
        Return sFontTable
    End Function

    ''' <summary>
    ''' Converts pixels to inches using the box's screen DPI. \picw and \pich are in hundredths of a
    ''' millimetre (2540 per inch), and the goal sizes are in twips (1440 per inch). For example,
    ''' 192 px at 96 DPI is 2 inches, giving \picw5080 and \picwgoal2880.
    ''' </summary>
    Private Function GetImagePrefix(ByVal oImage As System.Drawing.Image) As String
        Dim sImagePrefix As String = String.Empty
        If oRichTextBox IsNot Nothing AndAlso oImage IsNot Nothing Then
            Dim sbImagePrefix As New System.Text.StringBuilder
            Dim iWidth As Integer
            Dim iHeight As Integer
            Dim iWidthTwips As Integer
            Dim iHeightTwips As Integer
            Using oGraphics As System.Drawing.Graphics = oRichTextBox.CreateGraphics
                iWidth = CInt(oImage.Width / oGraphics.DpiX * 2540)
                iHeight = CInt(oImage.Height / oGraphics.DpiY * 2540)
                iWidthTwips = CInt(oImage.Width / oGraphics.DpiX * 1440)
                iHeightTwips = CInt(oImage.Height / oGraphics.DpiY * 1440)
            End Using
            ' Declares mapping mode 8 for the data, the same mode passed to GdipEmfToWmfBits.
            sbImagePrefix.Append("{\pict\wmetafile8")
            sbImagePrefix.Append("\picw" & iWidth)
            sbImagePrefix.Append("\pich" & iHeight)
            sbImagePrefix.Append("\picwgoal" & iWidthTwips)
            sbImagePrefix.Append("\pichgoal" & iHeightTwips)
            ' The space ends the last control word, so the hex data is not read as part of its
            ' number.
            sbImagePrefix.Append(" ")
            sImagePrefix = sbImagePrefix.ToString
        End If
        Return sImagePrefix
    End Function

    Private Function GetRTFImage(ByVal oImage As System.Drawing.Image) As String
        Dim sRTFImage As String = String.Empty
        Dim oStream As System.IO.MemoryStream = Nothing
        Dim oMetaFile As System.Drawing.Imaging.Metafile = Nothing
        Try
            If oRichTextBox IsNot Nothing AndAlso oImage IsNot Nothing Then
                Dim sbRTFImage As New System.Text.StringBuilder
                oStream = New System.IO.MemoryStream
                Dim iHDC As IntPtr
                Using oGraphics As System.Drawing.Graphics = oRichTextBox.CreateGraphics
                    iHDC = oGraphics.GetHdc
                    ' The metafile takes the box's device context as its reference; the handle is
                    ' released as soon as the metafile has been created.
                    oMetaFile = New System.Drawing.Imaging.Metafile(oStream, iHDC)
                    oGraphics.ReleaseHdc(iHDC)
                End Using
                Using oMetaGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oMetaFile)
                    oMetaGraphics.DrawImage(oImage, New System.Drawing.Rectangle(0, 0, oImage.Width, oImage.Height))
                End Using
                ' iHDC now holds the enhanced metafile handle, not a device context.
                iHDC = oMetaFile.GetHenhmetafile()
                Dim iBufferSize As UInteger = GdipEmfToWmfBits(iHDC, 0, Nothing, 8, EMFToWMFBitsFlags.Default)
                ' The upper bound is size minus one, so the array holds exactly iBufferSize bytes.
                Dim bBuffer(CInt(iBufferSize - 1)) As Byte
                GdipEmfToWmfBits(iHDC, iBufferSize, bBuffer, 8, EMFToWMFBitsFlags.Default)
                DeleteEnhMetaFile(iHDC)
                ' Each byte becomes two uppercase hex digits (10 becomes "0A"), so the text is
                ' twice the buffer's length.
                For i As Integer = 0 To bBuffer.Length - 1
                    sbRTFImage.Append(String.Format("{0:X2}", bBuffer(i)))
                Next
                sRTFImage = sbRTFImage.ToString
            End If
        Finally
            ' Runs on success and on exception alike. An exception still reaches InsertImage's
            ' inner Catch, which falls back to the clipboard.
            If oMetaFile IsNot Nothing Then
                oMetaFile.Dispose()
            End If
            If oStream IsNot Nothing Then
                oStream.Close()
            End If
        End Try
        Return sRTFImage
    End Function

End Class
