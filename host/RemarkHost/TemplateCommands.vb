Imports Zalbevio.Remark

''' <summary>
''' 053: print a template's pages, fields and questions; create a small template and save it;
''' read a scanned page image against a template and print the answers found; save a batch
''' template and show it; search a field's bubbles. Each job but the batch save starts with
''' Template.Authenticate on --serial/--code, the suite's licence check.
''' </summary>
Module TemplateCommands

    Sub Register()
        ' template-show <template.omr>
        Add("template-show", Function(a)
                                 Dim t = OpenTemplate()
                                 If t Is Nothing Then Return 1
                                 t.Read(a(0))
                                 Return Show(t)
                             End Function)
        ' template-batch-save <batch file> <template.omr> <header.omr>...: a batch template, the
        ' form's template under one or more header templates, named by full path (no licence check:
        ' a shared method). Every template of a batch needs a page ID field to be read back.
        Add("template-batch-save", Function(a)
                                       Dim files = a.Skip(1).Select(Function(f) Path.GetFullPath(f)).ToArray()
                                       If Not Template.SaveBatch(a(0), files(0), files.Skip(1).ToArray()) Then Return 1
                                       Console.WriteLine("Saved " & a(0))
                                       Return 0
                                   End Function)
        ' template-batch-show <batch file>: the headers' pages and the form's, merged into one template.
        Add("template-batch-show", Function(a)
                                       Dim t = OpenTemplate()
                                       If t Is Nothing Then Return 1
                                       If Not t.ReadBatch(a(0)) Then Return 1
                                       Return Show(t)
                                   End Function)
        ' template-create <template.omr> <page image> <dpi>: one page with a field of 10 questions
        ' of choices A to E in rows of bubbles 0.5 x 0.3 inch apart, from 1 inch in and down.
        Add("template-create", Function(a)
                                   Dim t = OpenTemplate()
                                   If t Is Nothing Then Return 1
                                   Dim p As New Page()
                                   t.Pages.Add(p)
                                   p.ImportImage(a(1), CInt(a(2)))
                                   Dim f As New OMRField() With {.FieldName = "Answers", .Type = Template.OMRFieldType.Mult,
                                       .Orientation = Template.FieldOrientation.Horizontal, .DataType = Template.DataType.Text,
                                       .NumRows = 10, .NumCols = 5, .Left = 100, .Top = 100, .Right = 350, .Bottom = 400}
                                   p.Fields.Add(f)
                                   For i = 1 To 10
                                       Dim q As New Question() With {.QuestionName = "Q" & i}
                                       q.Answers.AddDelimitedStrings("A,B,C,D,E", ","c)
                                       f.Questions.Add(q)
                                   Next
                                   Dim invalid As Boolean, warning As String = Nothing
                                   t.Save(a(0), invalid, warning)
                                   Console.WriteLine("Saved {0}{1}", a(0), If(invalid, ": " & warning, ""))
                                   Return If(invalid, 1, 0)
                               End Function)
        ' template-bubble-search <page image> <dpi> <left> <top> <right> <bottom>: on a new template
        ' of that page, the columns and rows of bubbles found in a field drawn over that box
        ' (hundredths of an inch), as the template editor sizes a new field.
        Add("template-bubble-search", Function(a)
                                          Dim t = OpenTemplate()
                                          If t Is Nothing Then Return 1
                                          Dim p As New Page()
                                          t.Pages.Add(p)
                                          p.ImportImage(a(0), CInt(a(1)))
                                          Dim f As New OMRField() With {.FieldName = "Search", .Left = CShort(a(2)), .Top = CShort(a(3)), .Right = CShort(a(4)), .Bottom = CShort(a(5))}
                                          p.Fields.Add(f)
                                          Dim cols, rows, result As Short
                                          Dim found = f.BubbleSearch(cols, rows, result)
                                          Console.WriteLine("{0} column(s), {1} row(s) of bubbles{2}", cols, rows, If(found, "", " (search result " & result & ")"))
                                          Return If(found, 0, 1)
                                      End Function)
        ' template-read <template.omr> <scanned page image> <dpi> [page number]: aligns the page's
        ' fields on the image, registers them and prints the choices whose bubbles are filled.
        Add("template-read", Function(a)
                                 Dim t = OpenTemplate()
                                 If t Is Nothing Then Return 1
                                 t.Read(a(0), True)
                                 Dim p = t.Pages(If(a.Length > 3, CInt(a(3)) - 1, 0))
                                 p.ImportImage(a(1), CInt(a(2)))
                                 p.Align()
                                 p.Register()
                                 For Each f In p.Fields.Values.OfType(Of OMRField)()
                                     Dim fills = CStr(f.Attributes("SchemaFillValues")).Split(ControlChars.Tab).Select(Function(s) CInt(s)).ToArray()
                                     For Each q In f.Questions.Values
                                         Dim i = q.ReturnIndex()
                                         Dim marked = Enumerable.Range(0, f.Questions(i).Answers.Count).Where(Function(c) fills(If(f.Orientation = Template.FieldOrientation.Horizontal, i * f.NumCols + c, c * f.NumCols + i)) >= 50)
                                         Console.WriteLine("{0}={1}", q.QuestionName, String.Join("", marked.Select(Function(c) q.Answers(c).Value)))
                                     Next
                                 Next
                                 Return 0
                             End Function)
    End Sub

    ''' <summary>Prints the template's pages, fields and questions.</summary>
    Private Function Show(t As Template) As Integer
        For Each p In t.Pages.Values
            Console.WriteLine("Page {0}: {1} field(s), {2} x {3} px at {4} dpi", p.ReturnIndex() + 1, p.Fields.Count, p.ImageWidth, p.ImageHeight, p.XDPI)
            For Each f In p.Fields.Values
                Console.WriteLine("  Field {0} ({1}) at {2},{3}-{4},{5}", f.FieldName, f.RecognitionType, f.Left, f.Top, f.Right, f.Bottom)
                For Each q In f.Questions.Values
                    Console.WriteLine("    {0}: {1}", q.QuestionName, q.Answers.ValuesAsString(" "))
                Next
            Next
        Next
        Return 0
    End Function

    ''' <summary>A template authenticated with the command line's serial and code, or Nothing.</summary>
    Private Function OpenTemplate() As Template
        Dim t As New Template(Program.Serial, Program.Code)
        If t.Authenticated Then Return t
        Console.WriteLine("Template not authenticated: " & If(t.AuthenticationStatus = "", "a serial number of 8 and a code of 32 characters are needed.", t.AuthenticationStatus))
        Return Nothing
    End Function

    ''' <summary>Uses a copy of the image as the page image, at the given resolution.</summary>
    <Runtime.CompilerServices.Extension()>
    Private Sub ImportImage(p As Page, imageFile As String, dpi As Integer)
        Dim copy = Path.GetTempFileName()
        File.Copy(imageFile, copy, True)
        ' A size of 0 is read from the image when it is loaded.
        p.ImageWidth = 0
        p.ImageHeight = 0
        p.ImageFile = copy
        p.XDPI = dpi
        p.YDPI = dpi
    End Sub

End Module
