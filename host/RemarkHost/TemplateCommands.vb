Imports Zalbevio.Remark

''' <summary>
''' 053: print a template's pages, fields and questions; create a small template and save it;
''' read a scanned page image against a template and print the answers found. Each job starts
''' with Template.Authenticate on --serial/--code, the suite's licence check.
''' </summary>
Module TemplateCommands

    Sub Register()
        ' template-show <template.omr>
        Add("template-show", Function(a)
                                 Dim t = OpenTemplate()
                                 If t Is Nothing Then Return 1
                                 t.Read(a(0))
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
