''' <summary>031's translation database: imports, look-ups, exports and the VB6 transform.</summary>
Public Class LocalizationTests

    ''' <summary>
    ''' Each test instance gets a folder of its own under the temp path, named by a new GUID. The
    ''' database, project, resx and JSON files of one test therefore never meet those of another.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    ''' <summary>
    ''' French is the only target locale in these tests. It is passed both as a CultureInfo and
    ''' through its LCID, so both overloads of the look-ups get exercised.
    ''' </summary>
    Private Shared ReadOnly French As New CultureInfo("fr-FR")

    ''' <summary>A database holding the strings of a project's .resx, with one French translation from JSON.</summary>
    Private Function Database() As Engine
        ' The project file needs nothing but an EmbeddedResource item naming Strings.resx.
        ' Importing the .vbproj reaches the resx through that item.
        File.WriteAllText(Path.Combine(Folder, "App.vbproj"), "<Project>" & vbCrLf & "  <EmbeddedResource Include=""Strings.resx"" />" & vbCrLf & "</Project>")
        Using writer As New Resources.ResXResourceWriter(Path.Combine(Folder, "Strings.resx"))
            writer.AddResource("OpenText", "Open file")
            writer.AddResource("SaveText", "Save file")
            ' CountText holds only a number. The first test expects it to stay out of the base
            ' strings, so two of the three resources count.
            writer.AddResource("CountText", "25")
        End Using
        ' This English file is what the JSON export below starts from. Its keys decide which
        ' entries the exported French file gets.
        File.WriteAllText(Path.Combine(Folder, "en-app.json"), "{""open"":""Open file"",""save"":""Save file""}")
        ' Only "open" is translated. "Save file" therefore stays untranslated for French, and
        ' several tests rely on that one-of-two split.
        File.WriteAllText(Path.Combine(Folder, "fr-FR-app.json"), "{""open"":""Ouvrir le fichier""}")
        Dim engine As New Engine(Path.Combine(Folder, "strings.db"))
        ' The project is imported first, so the base strings exist before the French JSON adds its
        ' one translation. Both imports use the same trailing arguments.
        engine.Import(New FileInfo(Path.Combine(Folder, "App.vbproj")), 0, 0, {0}, True, False)
        engine.Import(New FileInfo(Path.Combine(Folder, "fr-FR-app.json")), 0, 0, {0}, True, False)
        ' Every look-up below runs against the locale loaded here. Untranslated entries come back
        ' as their base text.
        engine.Initialize(French)
        Return engine
    End Function

    <Fact>
    Public Sub ImportedStringsAreLookedUpAndExportedToResxAndJson()
        Dim engine = Database()
        ' The number is not translatable, so two base strings.
        Assert.Equal(2, engine.StringCount(True))
        ' Only "open" has a French value, so the count is 1 while the base count is 2.
        Assert.Equal(1, engine.GetLocalizedStringCount())
        Dim isLocalized As Boolean
        ' The LCID overload also reports, through its ByRef flag, whether a real translation was
        ' found.
        Assert.Equal("Ouvrir le fichier", engine.GetLocalizedString("Open file", French.LCID, isLocalized))
        Assert.True(isLocalized)
        ' The CultureInfo overload falls back to the base text when no translation exists.
        Assert.Equal("Save file", engine.GetLocalizedString("Save file", French))

        ' Exporting through the project writes Strings.fr-FR.resx next to Strings.resx. The
        ' expected dictionary holds only the translated entry, so SaveText and CountText must be
        ' absent.
        engine.Export(New List(Of CultureInfo) From {French}, New FileInfo(Path.Combine(Folder, "App.vbproj")))
        Using reader As New Resources.ResXResourceReader(Path.Combine(Folder, "Strings.fr-FR.resx"))
            ' All entries are read into one dictionary so the whole file can be compared at once.
            ' That comparison also proves nothing extra was written.
            Dim entries = reader.Cast(Of DictionaryEntry)().ToDictionary(Function(e) CStr(e.Key), Function(e) CStr(e.Value))
            Assert.Equal(New Dictionary(Of String, String) From {{"OpenText", "Ouvrir le fichier"}}, entries)
        End Using
        ' Export driven by the English file writes fr-FR-app.json next to it. Each English key
        ' appears, with the translation where one exists and the English text otherwise.
        engine.Export(New List(Of CultureInfo) From {French}, New FileInfo(Path.Combine(Folder, "en-app.json")))
        ' Comparing exact text also pins the key order and the compact layout without spaces.
        Assert.Equal("{""open"":""Ouvrir le fichier"",""save"":""Save file""}", File.ReadAllText(Path.Combine(Folder, "fr-FR-app.json")))
    End Sub

    <Fact>
    Public Sub TranslatedStringsOfANewlyLoadedLocaleAreOnlyTheTranslatedOnes()
        Database()
        ' A new Engine on the same database file, without Initialize, still lists French
        ' translations by LCID. "Save file" is missing from the list because it has none.
        Assert.Equal({"Open file"}, New Engine(Path.Combine(Folder, "strings.db")).GetTranslatedStrings(French.LCID))
    End Sub

    <Fact>
    Public Sub UntranslatedStringsOfALocaleLoadedWithBaseStringFillerAreFound()
        Dim engine = Database()
        ' After Initialize, the one string lacking a French value is reported as untranslated.
        Assert.Equal({"Save file"}, engine.GetUntranslatedStrings(French.LCID))
        Dim isLocalized As Boolean
        Assert.Equal("Save file", engine.GetLocalizedString("Save file", French.LCID, isLocalized))
        ' The base text comes back, but the flag shows it is no translation.
        Assert.False(isLocalized)
    End Sub

    <Fact>
    Public Sub JsonTranslationsFindAnEnglishFileOfAnotherName()
        ' The English file is named en-base.json, not en-app.json like the French one. The French
        ' "open" value must still reach the base text "Open file".
        File.WriteAllText(Path.Combine(Folder, "en-base.json"), "{""open"":""Open file""}")
        File.WriteAllText(Path.Combine(Folder, "fr-FR-app.json"), "{""open"":""Ouvrir le fichier""}")
        Dim engine As New Engine(Path.Combine(Folder, "strings.db"))
        engine.Import(New FileInfo(Path.Combine(Folder, "en-base.json")), 0, 0, {0}, True, False)
        engine.Import(New FileInfo(Path.Combine(Folder, "fr-FR-app.json")), 0, 0, {0}, True, False)
        engine.Initialize(French)
        Assert.Equal("Ouvrir le fichier", engine.GetLocalizedString("Open file", French))
    End Sub

    <Fact>
    Public Sub ExcelExportTranslatedByHandImportsBackAndDatabaseExportCopiesIt()
        Dim engine = Database()
        Dim workbookFile = Path.Combine(Folder, "todo.xlsx")
        ' Only the untranslated string goes out, on a sheet named after the culture.
        Assert.Equal(1, engine.Export(New List(Of CultureInfo) From {French}, New FileInfo(workbookFile), {0}, {0}, True))
        Using excel As New Syncfusion.XlsIO.ExcelEngine()
            Dim book = excel.Excel.Workbooks.Open(workbookFile)
            ' Row 2, column 2 of the fr-FR sheet holds the base text. The translation is typed
            ' into column 3 of the same row, which is the cell the import reads back.
            Assert.Equal("Save file", book.Worksheets("fr-FR")(2, 2).Text)
            book.Worksheets("fr-FR").SetText(2, 3, "Enregistrer le fichier")
            book.SaveAs(workbookFile)
        End Using
        ' Importing the edited workbook stores "Enregistrer le fichier" for the French entry of
        ' "Save file".
        engine.Import(New FileInfo(workbookFile), 0, 0, {0}, True, False)
        ' Initialize is run again so the newly imported translation is visible to the look-up
        ' below.
        engine.Initialize(French, Nothing, True)
        Assert.Equal("Enregistrer le fichier", engine.GetLocalizedString("Save file", French))

        Dim copy = Path.Combine(Folder, "copy.db")
        ' Without the trailing True, both French strings are counted: 2, against 1 for the
        ' untranslated-only workbook export above. Here they go to a new database file.
        Assert.Equal(2, engine.Export(New List(Of CultureInfo) From {French}, New FileInfo(copy), {0}, {0}))
        Dim exported As New Engine(copy)
        exported.Initialize(French)
        ' The copied database opens on its own and still holds the translation from the first JSON
        ' import.
        Assert.Equal("Ouvrir le fichier", exported.GetLocalizedString("Open file", French))
    End Sub

    <Fact>
    Public Sub ExcelImportWithoutTranslationsFails()
        Dim engine = Database()
        Dim workbookFile = Path.Combine(Folder, "todo.xlsx")
        engine.Export(New List(Of CultureInfo) From {French}, New FileInfo(workbookFile), {0}, {0}, True)
        ' The exported workbook's translation column is still empty, so importing it back throws
        ' rather than storing nothing.
        Assert.Throws(Of InvalidOperationException)(Sub() engine.Import(New FileInfo(workbookFile), 0, 0, {0}, True, False))
    End Sub

    <Fact>
    Public Sub TestLocalesBracketAndPigLatinText()
        Dim engine = Database()
        ' LCID 0 wraps the base text as "## text ##".
        Assert.Equal("## Open file ##", engine.GetLocalizedString("Open file", 0))
        ' LCID -1 gives pig latin word by word. "Open" starts with a vowel and gains "way"; "file"
        ' moves its leading "f" to the end and adds "ay", giving "ilefay".
        Assert.Equal("Openway ilefay", engine.GetLocalizedString("Open file", -1))
        ' Numeric text is returned unchanged by the pig latin locale.
        Assert.Equal("25", engine.GetLocalizedString("25", -1))
    End Sub

    <Fact>
    Public Sub Vb6TransformWrapsLiteralsHonouringSkipAndComments()
        Dim code = Path.Combine(Folder, "modA.bas")
        File.WriteAllLines(code, {
            "Attribute VB_Name = ""modA""",
            "MsgBox ""Hello"", , ""Title"" 'VBLM SKIP=2",
            "x = ""42""",
            "y = ""Name"" ' ""not code""",
            "z = ""One"" & ""Two"" & ""Three"" 'VBLM GET=1,3",
            "s = ""Say """"hi"""""""})
        ' Transform rewrites the module in place and returns the number of literals wrapped: 1
        ' (Hello, since 'VBLM SKIP=2 leaves "Title") + 1 (Name) + 3 (One, Two, Three) + 1 (the
        ' doubled-quote literal) = 6. "42" and the string inside the comment are left alone.
        Assert.Equal(6, Engine.Transform(code))
        ' Doubled quotes stay doubled inside the wrapped literal. The trailing comments survive
        ' unchanged.
        Assert.Equal({
            "Attribute VB_Name = ""modA""",
            "MsgBox oError.LoadString(""Hello""), , ""Title"" 'VBLM SKIP=2",
            "x = ""42""",
            "y = oError.LoadString(""Name"") ' ""not code""",
            "z = oError.LoadString(""One"") & oError.LoadString(""Two"") & oError.LoadString(""Three"") 'VBLM GET=1,3",
            "s = oError.LoadString(""Say """"hi"""""")"}, File.ReadAllLines(code))
    End Sub

    <Fact>
    Public Sub Vb6TransformWrapsLiteralsWithNoSpaceBetween()
        Dim code = Path.Combine(Folder, "modB.bas")
        File.WriteAllLines(code, {"Attribute VB_Name = ""modB""", "a = Array(""One"",""Two"")"})
        Assert.Equal(2, Engine.Transform(code))
        ' Literals separated by a comma with no space are still found one by one: 2 wrapped.
        Assert.Equal("a = Array(oError.LoadString(""One""),oError.LoadString(""Two""))", File.ReadAllLines(code)(1))
    End Sub

End Class
