Imports System.Globalization

''' <summary>
''' 031: a translation database. Each command opens (or creates) the SQLite file given first and
''' works on product 0 (all products) and source 0.
''' </summary>
Module LocalizationCommands

    Sub Register()
        ' loc-import <db> <file>: .vbproj/.csproj (its .resx strings), .json, .xlsx and the other kinds Engine.Import reads.
        Add("loc-import", Function(a)
                              Dim engine As New Zalbevio.Remark.Localization.Engine(a(0))
                              engine.Import(New FileInfo(a(1)), 0, 0, {0}, True, False)
                              Console.WriteLine("Base strings: " & engine.StringCount(True))
                              Console.WriteLine("Localized strings: " & engine.GetLocalizedStringCount())
                              Return 0
                          End Function)
        ' loc-lookup <db> <culture> <text>
        Add("loc-lookup", Function(a)
                              Dim engine As New Zalbevio.Remark.Localization.Engine(a(0))
                              engine.Initialize(New CultureInfo(a(1)))
                              Dim isLocalized As Boolean
                              Dim text = engine.GetLocalizedString(a(2), New CultureInfo(a(1)).LCID, isLocalized)
                              Console.WriteLine(text & If(isLocalized, "", " (not translated)"))
                              Return 0
                          End Function)
        ' loc-export <db> <file> <culture>...: .db, .xlsx, .json (from the English file named), .vbproj/.csproj (.resx beside each).
        Add("loc-export", Function(a)
                              Dim engine As New Zalbevio.Remark.Localization.Engine(a(0))
                              Dim cultures = a.Skip(2).Select(Function(c) New CultureInfo(c)).ToList()
                              engine.Initialize(cultures)
                              Console.WriteLine("Exported: " & engine.Export(cultures, New FileInfo(a(1)), {0}, {0}))
                              Return 0
                          End Function)
    End Sub

End Module
