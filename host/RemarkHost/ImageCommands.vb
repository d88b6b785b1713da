Imports Zalbevio.Remark.Image

''' <summary>015/037: the image engine (ImageCollection): convert, clean one page, page facts. Each job passes the licence check first.</summary>
Module ImageCommands

    ''' <summary>A new engine authenticated with --serial/--code, or Nothing (the refusal is printed).</summary>
    Private Function Engine() As ImageCollection
        Dim images As New ImageCollection()
        Try
            If images.Authenticate(Serial, Code) Then Return images
        Catch ex As ArgumentException
            ' A serial or code of the wrong length: AuthenticatedStatus says so.
        End Try
        Console.WriteLine("Not authenticated: " & images.AuthenticatedStatus)
        images.Dispose()
        Return Nothing
    End Function

    Sub Register()
        ' image-convert in out type: every page of in saved as out (TIFG4, PDFLZW, PNG ... as one file)
        Add("image-convert", Function(a)
                                 Using images = Engine()
                                     If images Is Nothing Then Return 1
                                     images.Load(a(0))
                                     images.Save(a(1), CType([Enum].Parse(GetType(ImageFileType), a(2), True), ImageFileType))
                                     Console.WriteLine(images.PageCount & " page(s) written to " & a(1))
                                 End Using
                                 Return 0
                             End Function)
        ' image-clean in page out binarize|deskew|crop [top left height width]: one page cleaned and saved as PNG
        Add("image-clean", Function(a)
                               Using images = Engine()
                                   If images Is Nothing Then Return 1
                                   images.Load(a(0), CInt(a(1)))
                                   Select Case a(3).ToLowerInvariant()
                                       Case "binarize" : images.ConvertToBlackAndWhite()
                                       Case "deskew" : images.Deskew()
                                       Case "crop" : images.Crop(CInt(a(4)), CInt(a(5)), CInt(a(6)), CInt(a(7)))
                                   End Select
                                   images.SavePage(a(2), ImageFileType.PNG)
                                   Console.WriteLine(a(3) & ": " & images.Width & "x" & images.Height & ", " & images.BitDepth & " bit, saved to " & a(2))
                               End Using
                               Return 0
                           End Function)
        ' image-info file: page count, then each page's size, and its dark pixels once in black and white
        Add("image-info", Function(a)
                              Using images = Engine()
                                  If images Is Nothing Then Return 1
                                  images.Load(a(0))
                                  Console.WriteLine(a(0) & ": " & images.PageCount & " page(s), " & images.FileType.ToString())
                                  Do
                                      If images.BitDepth > 1 Then images.BitDepth = 1
                                      Console.WriteLine("page " & (images.PageIndex + 1) & ": " & images.Width & "x" & images.Height & " at " & images.XDPI & " dpi, " & images.GetFilledPixelCount() & " dark pixels")
                                  Loop While images.MoveNext()
                              End Using
                              Return 0
                          End Function)
    End Sub

End Module
