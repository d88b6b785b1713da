''' <summary>
''' Keeps a SQLite database of base strings, the products they belong to, and per-locale
''' translations from prioritized sources, and answers lookups from in-memory caches built from it.
''' Callers load base strings first, optionally filtered by product. They then load one dictionary
''' per locale through Initialize, after which GetLocalizedString, the counts and the translated or
''' untranslated lists read only those caches, while locale ids 0, -1, -2 and 9 are answered without
''' them. Import, Export and Transform choose a handler by file extension, and the Save methods
''' write each batch in one transaction on a fresh connection. Writes do not rebuild loaded locale
''' dictionaries, so callers reload with refresh to see new rows; a missing database file is created
''' with its schema and seed rows during construction.
''' </summary>
Public Class Engine

  ''' <summary>
  ''' Base string text mapped to its row id in the base table; Nothing until the first load, and
  ''' replaced by a new dictionary on every reload, so a reference handed out earlier goes stale.
  ''' </summary>
  Private baseStrings As Dictionary(Of String, Integer) = Nothing
  ''' <summary>
  ''' Product ids the cached base strings were filtered by; an empty set means the cache holds
  ''' strings of all products.
  ''' </summary>
  Private baseStringsProductIds As New HashSet(Of Integer)
  ''' <summary>
  ''' Locale id mapped to that locale's translations keyed by base id; one inner dictionary per
  ''' initialized locale.
  ''' </summary>
  Private localizedStrings As New Dictionary(Of Integer, Dictionary(Of Integer, String))
  ''' <summary>
  ''' Locales whose dictionaries were pre-filled with base text, so GetLocalizedString can tell
  ''' filler from a real translation.
  ''' </summary>
  Private filledLocaleIds As New HashSet(Of Integer)
  Private ReadOnly databaseFile As String
  Private _Sources As Sources = Nothing
  Private _Products As Products = Nothing
  Private _Locales As Locales = Nothing

  ''' <summary>
  ''' Throws for Nothing; otherwise creates and seeds the database when the file does not exist.
  ''' FileInfo.Exists reflects the state cached when the FileInfo was created or last refreshed.
  ''' </summary>
  Public Sub New(dbFileInfo As IO.FileInfo)
    If (dbFileInfo Is Nothing) Then Throw (New ArgumentNullException("dbFileInfo"))
    databaseFile = dbFileInfo.FullName
    If (dbFileInfo.Exists = False) Then
      CreateDatabase()
    End If
  End Sub

  ''' <summary>
  ''' Same as the FileInfo constructor, but keeps the path exactly as given instead of expanding it
  ''' to a full path.
  ''' </summary>
  Public Sub New(dbFile As String)
    databaseFile = dbFile
    If (Not IO.File.Exists(databaseFile)) Then
      CreateDatabase()
    End If
  End Sub

  ''' <summary>
  ''' Created once on first use and bound to this engine; LoadLocalizedStrings reaches it to skip
  ''' rows from disabled sources.
  ''' </summary>
  Public ReadOnly Property Sources As Sources
    Get
      If (_Sources Is Nothing) Then
        _Sources = New Sources(Me)
      End If
      Return (_Sources)
    End Get
  End Property

  Public ReadOnly Property Products As Products
    Get
      If (_Products Is Nothing) Then
        _Products = New Products(Me)
      End If
      Return (_Products)
    End Get
  End Property

  ''' <summary>
  ''' Unlike Sources and Products, this one is built without a reference to the engine.
  ''' </summary>
  Public ReadOnly Property Locales As Locales
    Get
      If (_Locales Is Nothing) Then
        _Locales = New Locales
      End If
      Return _Locales
    End Get
  End Property

  ''' <summary>
  ''' Counts base strings of all products: an empty array is read by LoadBaseStrings as no product
  ''' filter.
  ''' </summary>
  Public ReadOnly Property StringCount(Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.StringCount(Array.Empty(Of Integer)(), refresh))
    End Get
  End Property

  Public ReadOnly Property StringCount(productId As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.StringCount(New Integer() {productId}, refresh))
    End Get
  End Property

  ''' <summary>
  ''' Loads base strings as needed and returns the cached count. Because a cached superset is
  ''' reused, after loading {1,4} a request for {1} returns the count for both products unless
  ''' refresh is set.
  ''' </summary>
  Public ReadOnly Property StringCount(productIds() As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (CountStrings(0, productIds, refresh, StringType.All))
    End Get
  End Property

  ''' <summary>
  ''' Translated base strings for one locale over all products.
  ''' </summary>
  Public ReadOnly Property TranslatedCount(localeId As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.TranslatedCount(localeId, Array.Empty(Of Integer)(), refresh))
    End Get
  End Property

  Public ReadOnly Property TranslatedCount(localeId As Integer, productId As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.TranslatedCount(localeId, New Integer() {productId}, refresh))
    End Get
  End Property

  ''' <summary>
  ''' Counts base strings that GetLocalizedString reports as localized for localeId.
  ''' </summary>
  Public ReadOnly Property TranslatedCount(localeId As Integer, productIds() As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (CountStrings(localeId, productIds, refresh, StringType.Translated))
    End Get
  End Property

  Public ReadOnly Property UntranslatedCount(localeId As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.UntranslatedCount(localeId, Array.Empty(Of Integer)(), refresh))
    End Get
  End Property

  Public ReadOnly Property UntranslatedCount(localeId As Integer, productId As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (Me.UntranslatedCount(localeId, New Integer() {productId}, refresh))
    End Get
  End Property

  ''' <summary>
  ''' Counts base strings GetLocalizedString reports as not localized; a blank base string lands
  ''' here because GetLocalizedString returns early without setting the flag.
  ''' </summary>
  Public ReadOnly Property UntranslatedCount(localeId As Integer, productIds() As Integer, Optional refresh As Boolean = False) As Integer
    Get
      Return (CountStrings(localeId, productIds, refresh, StringType.Untransated))
    End Get
  End Property

  ''' <summary>
  ''' Shared counting path. For All only the base cache matters; otherwise each cached base string
  ''' is looked up through GetLocalizedString and its flag compared with the wanted value. Locale
  ''' ids 0, -1 and 9 count every non-blank string as translated, and -2 counts every string as
  ''' untranslated.
  ''' </summary>
  Private Function CountStrings(localeId As Integer, productIds() As Integer, refresh As Boolean, countType As StringType) As Integer
    Try
      Select Case countType
        Case StringType.All
          LoadBaseStrings(productIds, refresh)
          ' LoadBaseStrings decides whether the cached set can serve productIds.
          Return (baseStrings.Count)
        Case Else
          Dim matchTranslated As Boolean = (countType = StringType.Translated)
          ' productIds is used only when a load happens: if the base cache exists and the locale
          ' is already initialized, counting runs over whatever product set is cached.
          ' IsInitialized is True for ids at or below zero, so those load only when the base cache
          ' is Nothing.
          If (refresh = True OrElse IsInitialized(localeId) = False OrElse baseStrings Is Nothing) Then
            ' Passing False leaves untranslated entries empty, so isLocalized reports real
            ' translations. A locale already loaded with filler is reused as is unless refresh is
            ' set; there an entry still holding its base string counts as untranslated.
            Initialize(localeId, productIds, refresh, False)
          End If
          Dim matchCount As Integer = 0
          For Each kvp As KeyValuePair(Of String, Integer) In Me.baseStrings
            Dim isLocalized As Boolean = False
            Me.GetLocalizedString(kvp.Key, localeId, isLocalized)
            If (isLocalized = matchTranslated) Then
              matchCount += 1
            End If
          Next
          Return (matchCount)
      End Select
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Wraps the path in a FileInfo; existence is not checked here.
  ''' </summary>
  Public Shared Function Transform(transformFile As String) As Integer
    Return (Transform(New IO.FileInfo(transformFile)))
  End Function

  ''' <summary>
  ''' Chooses a transform by the lower-cased extension, so .VBP and .vbp take the same path. The
  ''' handler's integer result is returned unchanged, and any other extension raises
  ''' NotSupportedException.
  ''' </summary>
  Public Shared Function Transform(transformFileInfo As IO.FileInfo) As Integer
    Try
      If (transformFileInfo Is Nothing) Then
        Throw (New ArgumentNullException("transformFileInfo"))
      End If
      Select Case transformFileInfo.Extension.ToLowerInvariant()
        Case ".vbg"
          Return (Zalbevio.Remark.Localization.Transform.TransformVB6Solution(transformFileInfo))
        Case ".vbp"
          Return (Zalbevio.Remark.Localization.Transform.TransformVB6Project(transformFileInfo))
        Case ".bas", ".cls", ".frm"
          Return (Zalbevio.Remark.Localization.Transform.TransformVB6File(transformFileInfo))
        Case ".rpx"
          Return (Zalbevio.Remark.Localization.Transform.TransformReport(transformFileInfo))
        Case Else
          Throw (New NotSupportedException("The specified transform file type is not supported: " & transformFileInfo.Extension.ToLowerInvariant()))
      End Select
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' True only when the locale has a dictionary with at least one entry, so a locale loaded while
  ''' no base strings were cached reads as uninitialized and callers that check this load it again.
  ''' </summary>
  Public Function IsInitialized(culture As Globalization.CultureInfo) As Boolean
    Return (Me.localizedStrings.ContainsKey(culture.LCID) AndAlso Me.localizedStrings(culture.LCID).Any())
  End Function

  ''' <summary>
  ''' Resolves the name through CultureInfo, which throws CultureNotFoundException for names it does
  ''' not know, then checks that LCID.
  ''' </summary>
  Public Function IsInitialized(cultureName As String) As Boolean
    Dim culture As New Globalization.CultureInfo(cultureName)
    Return (Me.localizedStrings.ContainsKey(culture.LCID) AndAlso Me.localizedStrings(culture.LCID).Any())
  End Function

  ''' <summary>
  ''' Ids at or below zero report True without any dictionary; GetLocalizedString answers 0, -1 and
  ''' -2 before it looks for one.
  ''' </summary>
  Public Function IsInitialized(localeId As Integer) As Boolean
    If (localeId <= 0) Then
      Return (True)
    Else
      Return (Me.localizedStrings.ContainsKey(localeId) AndAlso Me.localizedStrings(localeId).Any())
    End If
  End Function

  ''' <summary>
  ''' Initializes each culture in list order with the same options; a failure stops the loop and
  ''' leaves earlier cultures loaded.
  ''' </summary>
  Public Sub Initialize(cultures As List(Of Globalization.CultureInfo), Optional productIds() As Integer = Nothing, Optional refresh As Boolean = False, Optional initializeToBaseString As Boolean = True)
    For Each culture As Globalization.CultureInfo In cultures
      Me.Initialize(culture.LCID, productIds, refresh, initializeToBaseString)
    Next
  End Sub

  Public Sub Initialize(culture As Globalization.CultureInfo, Optional productIds() As Integer = Nothing, Optional refresh As Boolean = False, Optional initializeToBaseString As Boolean = True)
    Me.Initialize(culture.LCID, productIds, refresh, initializeToBaseString)
  End Sub

  ''' <summary>
  ''' Base strings must load first, since LoadLocalizedStrings builds the locale's dictionary from
  ''' the cached base ids and throws when the cache is Nothing. refresh reloads both. Without
  ''' refresh an already loaded locale is kept as is, so a different initializeToBaseString has no
  ''' effect.
  ''' </summary>
  Public Sub Initialize(localeId As Integer, Optional productIds() As Integer = Nothing, Optional refresh As Boolean = False, Optional initializeToBaseString As Boolean = True)
    LoadBaseStrings(productIds, refresh)
    LoadLocalizedStrings(localeId, refresh, initializeToBaseString)
  End Sub

  ''' <summary>
  ''' Drops the cached dictionary for the culture's LCID; lookups for that locale throw until
  ''' Initialize runs again.
  ''' </summary>
  Public Sub Clear(culture As Globalization.CultureInfo, Optional productId As Integer = 0)
    Me.Clear(culture.LCID)
  End Sub

  Public Sub Clear(cultureName As String)
    Dim culture As New Globalization.CultureInfo(cultureName)
    Me.Clear(culture.LCID)
  End Sub

  ''' <summary>
  ''' Removing an absent locale does nothing. filledLocaleIds is left alone; the next
  ''' LoadLocalizedStrings sets or clears it for this locale.
  ''' </summary>
  Public Sub Clear(localeId As Integer)
    If (Me.localizedStrings.ContainsKey(localeId)) Then
      Me.localizedStrings.Remove(localeId)
    End If
  End Sub

  ''' <summary>
  ''' Base strings of all products, in the cache's enumeration order.
  ''' </summary>
  Public Function GetBaseStrings() As List(Of String)
    Return (Me.GetBaseStrings(Array.Empty(Of Integer)()))
  End Function

  Public Function GetBaseStrings(productId As Integer) As List(Of String)
    Return (Me.GetBaseStrings(New Integer() {productId}))
  End Function

  ''' <summary>
  ''' Loads without refresh, so a cached superset of the requested products is returned as is.
  ''' </summary>
  Public Function GetBaseStrings(productIds() As Integer) As List(Of String)
    LoadBaseStrings(productIds)
    Return (Me.baseStrings.Select(Function(_KeyValuePair) _KeyValuePair.Key).ToList())
  End Function

  ''' <summary>
  ''' Returns the cache dictionary itself, not a copy: changes by the caller alter later lookups,
  ''' and the next reload replaces it.
  ''' </summary>
  Public Function GetBaseDictionary(productIds() As Integer) As Dictionary(Of String, Integer)
    LoadBaseStrings(productIds)
    Return (Me.baseStrings)
  End Function

  Public Function GetUntranslatedStrings(localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Return (Me.GetUntranslatedStrings(Array.Empty(Of Integer)(), localeId, refresh))
  End Function

  Public Function GetUntranslatedStrings(productId As Integer, localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Return (Me.GetUntranslatedStrings(New Integer() {productId}, localeId, refresh))
  End Function

  ''' <summary>
  ''' Lists base strings that GetLocalizedString reports as not localized. The load rule matches
  ''' CountStrings: productIds matter only when a load happens.
  ''' </summary>
  Public Function GetUntranslatedStrings(productIds() As Integer, localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Try
      Dim untranslatedStrings As New List(Of String)
      If (refresh = True OrElse IsInitialized(localeId) = False OrElse baseStrings Is Nothing) Then
        ' False keeps untranslated entries empty so they are found. In a locale already loaded
        ' with base-string filler, the entries still holding their base string are found.
        Initialize(localeId, productIds, refresh, False)
      End If
      For Each kvp As KeyValuePair(Of String, Integer) In Me.baseStrings
        Dim isLocalized As Boolean = False
        Me.GetLocalizedString(kvp.Key, localeId, isLocalized)
        If (isLocalized = False) Then
          untranslatedStrings.Add(kvp.Key)
        End If
      Next
      Return (untranslatedStrings)
    Catch ex As Exception
      Throw
    End Try
  End Function

  Public Function GetTranslatedStrings(localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Return (GetTranslatedStrings(Array.Empty(Of Integer)(), localeId, refresh))
  End Function

  Public Function GetTranslatedStrings(productId As Integer, localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Return (GetTranslatedStrings(New Integer() {productId}, localeId, refresh))
  End Function

  ''' <summary>
  ''' Lists base strings reported as localized. This includes those found only after stripping
  ''' ampersands, such as an untranslated '&amp;Open' when the cache holds 'Open' with a
  ''' translation.
  ''' </summary>
  Public Function GetTranslatedStrings(productIds() As Integer, localeId As Integer, Optional refresh As Boolean = False) As List(Of String)
    Try
      Dim translatedStrings As New List(Of String)
      If (refresh = True OrElse IsInitialized(localeId) = False OrElse baseStrings Is Nothing) Then
        Initialize(localeId, productIds, refresh, False)
      End If
      For Each kvp As KeyValuePair(Of String, Integer) In Me.baseStrings
        Dim isLocalized As Boolean = False
        Me.GetLocalizedString(kvp.Key, localeId, isLocalized)
        If (isLocalized = True) Then
          translatedStrings.Add(kvp.Key)
        End If
      Next
      Return (translatedStrings)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Does not expose isLocalized; use the other overloads to learn whether a translation was found.
  ''' </summary>
  Public Function GetLocalizedString(baseString As String, culture As Globalization.CultureInfo) As String
    Return (GetLocalizedString(baseString, culture.LCID))
  End Function

  ''' <summary>
  ''' Converts the name to its LCID through CultureInfo, which throws for unknown names.
  ''' </summary>
  Public Function GetLocalizedString(baseString As String, cultureName As String, Optional ByRef isLocalized As Boolean = False) As String
    Dim culture As New Globalization.CultureInfo(cultureName)
    Return (GetLocalizedString(baseString, culture.LCID, isLocalized))
  End Function

  ''' <summary>
  ''' Resolves one base string for a locale. Blank input comes back unchanged, with isLocalized
  ''' untouched. Ids 0, -1, -2 and 9 are answered before any dictionary check; other positive ids
  ''' need their dictionary from Initialize, or InvalidOperationException is raised. The result is
  ''' the stored translation, else the base string.
  ''' </summary>
  Public Function GetLocalizedString(baseString As String, localeId As Integer, Optional ByRef isLocalized As Boolean = False) As String
    Try
      If (String.IsNullOrWhiteSpace(baseString) = True) Then
        Return (baseString)
      End If
      Dim localizedString As String = String.Empty
      Select Case localeId
        Case 0
          isLocalized = True
          ' Numeric text passes through and other text is wrapped, so 'Save' becomes '## Save ##'
          ' while '42' stays '42'.
          Return (If(IsNumeric(baseString), baseString, String.Format("## {0} ##", baseString)))
        Case -1
          isLocalized = True
          ' Numeric text passes through; other text goes through Common.ConvertToPigLatin.
          Return (If(IsNumeric(baseString), baseString, Common.ConvertToPigLatin(baseString)))
        ' Appends the base id: 'Save' with id 17 gives 'Save [17]', and a string not in the cache
        ' gets '[0]'. isLocalized is not set, so it keeps the caller's value, False by default. An
        ' empty base cache is first filled for all products.
        Case -2
          If (baseStrings Is Nothing OrElse baseStrings.Any() = False) Then
            Me.LoadBaseStrings()
          End If
          Dim baseId As Integer = 0
          If (baseStrings.ContainsKey(baseString) = True) Then
            baseId = baseStrings(baseString)
          End If
          Return (String.Format("{0} [{1}]", baseString, baseId))
        ' Returns the base string itself and reports it as localized.
        Case 9
          isLocalized = True
          Return (baseString)
      End Select
      If (Me.IsInitialized(localeId) = False) Then
        Throw (New InvalidOperationException("The specified locale has not been initialized: " & localeId))
      End If
      Dim localizedStrings As Dictionary(Of Integer, String) = Me.localizedStrings(localeId)
      Dim baseStringId As String = String.Empty
      ' A base string not in the cache, such as one from another product or an excluded one,
      ' leaves localizedString empty and falls through to the ampersand retry.
      If (Me.baseStrings.ContainsKey(baseString) = True) Then
        baseStringId = Me.baseStrings(baseString)
        If (localizedStrings.ContainsKey(baseStringId) = True) Then
          localizedString = localizedStrings(baseStringId)
        End If
      End If
      If (String.IsNullOrWhiteSpace(localizedString) = True) Then
        If (baseString.Contains("&") = True) Then
          'We failed to translate because the base string has ampersand(s) which render only to indicate the key letter.
          'Removing them may find an "equivalent" string.
          baseString = Replace(baseString, "&", String.Empty)
          If (Me.baseStrings.ContainsKey(baseString) = True) Then
            baseStringId = Me.baseStrings(baseString)
            If (localizedStrings.ContainsKey(baseStringId) = True) Then
              localizedString = localizedStrings(baseStringId)
            End If
          End If
        End If
      End If
      ' If the locale was loaded with base-string filler, an entry still holding its base string
      ' reads as not localized.
      isLocalized = (localizedString <> String.Empty AndAlso Not (filledLocaleIds.Contains(localeId) AndAlso localizedString = baseString))
      Return (If(String.IsNullOrWhiteSpace(localizedString) = True, baseString, localizedString))
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' The convenience overloads below wrap a path in a FileInfo or a culture in its LCID and hand
  ''' everything to the FileInfo overload.
  ''' </summary>
  Public Sub Import(importFile As String, Optional localeId As Integer = 0, Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(New IO.FileInfo(importFile), localeId, sourceId, productIds, overwrite, force)
  End Sub

  Public Sub Import(importFile As String, Optional localeId As Integer = 0, Optional sourceId As Integer = 0, Optional productId As Integer = 0, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(New IO.FileInfo(importFile), localeId, sourceId, New Integer() {productId}, overwrite, force)
  End Sub

  Public Sub Import(importFile As String, culture As Globalization.CultureInfo, Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(New IO.FileInfo(importFile), culture.LCID, sourceId, productIds, overwrite, force)
  End Sub

  Public Sub Import(importFile As String, culture As Globalization.CultureInfo, Optional sourceId As Integer = 0, Optional productId As Integer = 0, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(New IO.FileInfo(importFile), culture.LCID, sourceId, New Integer() {productId}, overwrite, force)
  End Sub

  Public Sub Import(importFileInfo As IO.FileInfo, culture As Globalization.CultureInfo, Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(importFileInfo, culture.LCID, sourceId, productIds, overwrite, force)
  End Sub

  Public Sub Import(importFileInfo As IO.FileInfo, culture As Globalization.CultureInfo, Optional sourceId As Integer = 0, Optional productId As Integer = 0, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Me.Import(importFileInfo, culture.LCID, sourceId, New Integer() {productId}, overwrite, force)
  End Sub

  ''' <summary>
  ''' Dispatches on the lower-cased extension. Only .lmx receives localeId; sourceId and overwrite
  ''' go to the .lmx, .slp, .xlsx and .json importers, force only to .xlsx, and .res receives
  ''' neither products nor source.
  ''' </summary>
  Public Sub Import(importFileInfo As IO.FileInfo, Optional localeId As Integer = 0, Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Try
      If (importFileInfo Is Nothing) Then
        Throw (New ArgumentNullException("importFileInfo"))
      End If
      ' A missing product list becomes {0}, which LoadBaseStrings treats as all products.
      If (productIds Is Nothing) Then
        ReDim productIds(0)
      End If
      Select Case importFileInfo.Extension.ToLowerInvariant()
        Case ".lmx"
          Zalbevio.Remark.Localization.Import.ImportLMX(Me, importFileInfo, localeId, sourceId, productIds, overwrite)
        Case ".slp"
          Zalbevio.Remark.Localization.Import.ImportSLP(Me, importFileInfo, sourceId, productIds, overwrite)
        Case ".xlsx"
          Zalbevio.Remark.Localization.Import.ImportExcel(Me, importFileInfo, sourceId, productIds, overwrite, force)
        Case ".rpx"
          Zalbevio.Remark.Localization.Import.ImportReport(Me, importFileInfo, productIds)
        Case ".vbp"
          Zalbevio.Remark.Localization.Import.ImportVBP(Me, importFileInfo, productIds)
        Case ".vbg"
          Zalbevio.Remark.Localization.Import.ImportVBG(Me, importFileInfo, productIds)
        Case ".vbproj", ".csproj"
          Zalbevio.Remark.Localization.Import.ImportNETProject(Me, importFileInfo, productIds)
        Case ".sln"
          Zalbevio.Remark.Localization.Import.ImportNETSolution(Me, importFileInfo, productIds)
        Case ".json"
          Zalbevio.Remark.Localization.Import.ImportJson(Me, importFileInfo, sourceId, productIds, overwrite)
        Case ".res"
          Zalbevio.Remark.Localization.Import.ImportResource(Me, importFileInfo, overwrite)
        Case Else
          Throw (New NotSupportedException("The specified import file type is not supported: " & importFileInfo.Extension.ToLowerInvariant()))
      End Select
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Imports each file directly inside the folder; subfolders are not searched. The first
  ''' unsupported extension raises NotSupportedException and ends the loop, leaving earlier files
  ''' imported.
  ''' </summary>
  Public Sub Import(importDirectoryInfo As IO.DirectoryInfo, Optional localeId As Integer = 0, Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False, Optional force As Boolean = False)
    Try
      If (importDirectoryInfo Is Nothing) Then
        Throw (New ArgumentNullException("importDirectoryInfo"))
      End If
      ' Normalized once here so every file gets the same {0} array.
      If (productIds Is Nothing) Then
        ReDim productIds(0)
      End If
      For Each importFileInfo As IO.FileInfo In importDirectoryInfo.GetFiles()
        Me.Import(importFileInfo, localeId, sourceId, productIds, overwrite, force)
      Next
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Wraps the single ids in arrays; the count returned by the function overload is discarded.
  ''' </summary>
  Public Sub Export(locales As List(Of Globalization.CultureInfo), exportFileInfo As IO.FileInfo, productId As Integer, sourceId As Integer, Optional untranslatedOnly As Boolean = False)
    Me.Export(locales, exportFileInfo, New Integer() {productId}, New Integer() {sourceId}, untranslatedOnly)
  End Sub

  ''' <summary>
  ''' Picks an exporter by lower-cased extension and returns its result. An empty locale list is
  ''' rejected with ArgumentNullException just like Nothing. .db needs both product and source ids
  ''' and .xlsx only product ids, while the other formats take neither; untranslatedOnly is passed
  ''' only to .xlsx.
  ''' </summary>
  Public Function Export(locales As List(Of Globalization.CultureInfo), exportFileInfo As IO.FileInfo, Optional productIds() As Integer = Nothing, Optional sourceIds() As Integer = Nothing, Optional untranslatedOnly As Boolean = False) As Integer
    If (locales Is Nothing OrElse locales.Any() = False) Then Throw (New ArgumentNullException("locales"))
    Select Case exportFileInfo.Extension.ToLowerInvariant()
      Case ".db"
        If (productIds Is Nothing) Then Throw (New ArgumentNullException("productIds"))
        If (sourceIds Is Nothing) Then Throw (New ArgumentNullException("sourceIds"))
        Return (Zalbevio.Remark.Localization.Export.ExportDB(Me, locales, productIds, sourceIds, exportFileInfo.FullName))
      Case ".xlsx"
        If (productIds Is Nothing) Then Throw (New ArgumentNullException("productIds"))
        Return (Zalbevio.Remark.Localization.Export.ExportExcel(Me, locales, productIds, exportFileInfo.FullName, untranslatedOnly))
      Case ".sln"
        Return (Zalbevio.Remark.Localization.Export.ExportNETSolution(Me, exportFileInfo, locales))
      Case ".vbproj", ".csproj"
        Return (Zalbevio.Remark.Localization.Export.ExportNETProject(Me, exportFileInfo, locales))
      Case ".json"
        Return (Zalbevio.Remark.Localization.Export.ExportJson(Me, exportFileInfo, locales))
      Case Else
        Throw (New NotSupportedException("The specified export file type is not supported: " & exportFileInfo.Extension.ToLowerInvariant()))
    End Select
  End Function

  ''' <summary>
  ''' Selects what CountStrings counts: every base string, or those whose translation flag is True
  ''' or False.
  ''' </summary>
  Private Enum StringType
    All
    Translated
    Untransated
  End Enum

  ''' <summary>
  ''' Inserts resource names not yet stored and, when overwrite is set, updates stored names whose
  ''' value differs; equal values are never rewritten. Existing values are read on a separate
  ''' connection before this transaction opens, and any failure rolls back every row.
  ''' </summary>
  Public Sub SaveResourceStrings(resources As Dictionary(Of String, String), overwrite As Boolean)
    Try
      If (resources Is Nothing) Then Throw (New ArgumentNullException("resources"))
      If (resources.Any() = False) Then Return
      Dim existingResources As Dictionary(Of String, String) = GetResourceStrings()
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          Using transaction As Data.SQLite.SQLiteTransaction = connection.BeginTransaction
            Try
              For Each resource As KeyValuePair(Of String, String) In resources
                If (existingResources.ContainsKey(resource.Key) = False) Then
                  command.CommandText = "INSERT INTO resource (name, value) VALUES (@name,@value);"
                  command.Parameters.AddWithValue("@name", resource.Key)
                  command.Parameters.AddWithValue("@value", resource.Value)
                  command.ExecuteNonQuery()
                  ' Parameters are cleared after each statement because the same command object is
                  ' reused for the next resource.
                  command.Parameters.Clear()
                ElseIf (overwrite = True AndAlso resource.Value <> existingResources(resource.Key)) Then
                  command.CommandText = "UPDATE resource SET value=@value WHERE name=@name;"
                  command.Parameters.AddWithValue("@value", resource.Value)
                  command.Parameters.AddWithValue("@name", resource.Key)
                  command.ExecuteNonQuery()
                  command.Parameters.Clear()
                End If
              Next
              transaction.Commit()
            Catch ex As Exception
              Try : transaction.Rollback() : Catch : End Try
              Throw
            End Try
          End Using
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Adds each new base text and maps every given product to it, whether the text is new or
  ''' existing. productIds must be an array, possibly empty; an empty array stores the text without
  ''' any product mapping.
  ''' </summary>
  Public Sub SaveBaseStrings(newBaseStrings As HashSet(Of String), productIds() As Integer)
    Try
      If (newBaseStrings Is Nothing) Then Throw (New ArgumentNullException("newBaseStrings"))
      If (newBaseStrings.Any() = False) Then Return
      ' Reloads every base string, excluded ones too, so text that exists only as an excluded row
      ' counts as present and is not inserted again, which the unique index on base.string would
      ' reject.
      LoadBaseStrings(Nothing, True, includeExcluded:=True)
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          Using transaction As Data.SQLite.SQLiteTransaction = connection.BeginTransaction
            Try
              For Each baseString As String In newBaseStrings
                If (Me.baseStrings.ContainsKey(baseString) = False) Then
                  command.CommandText = "INSERT INTO base (string) VALUES (@string);"
                  command.Parameters.AddWithValue("@string", baseString)
                  command.ExecuteNonQuery()
                  command.Parameters.Clear()
                  ' last_insert_rowid returns the id of the row just inserted on this connection,
                  ' which the product map needs.
                  command.CommandText = String.Format("SELECT last_insert_rowid()",
                                                      Common.CQuote(baseString))
                  Dim baseId As Integer = command.ExecuteScalar()
                  For Each productId As Integer In productIds
                    ' INSERT OR IGNORE skips a base and product pair that already exists under the
                    ' composite primary key.
                    command.CommandText = String.Format("INSERT OR IGNORE INTO baseproductmap (baseid,productid) VALUES ({0},{1});",
                                                        baseId, productId)
                    command.ExecuteNonQuery()
                  Next
                Else
                  Dim baseId As Integer = Me.baseStrings(baseString)
                  For Each productId As Integer In productIds
                    command.CommandText = String.Format("INSERT OR IGNORE INTO baseproductmap (baseid,productid) VALUES ({0},{1});",
                                                        baseId, productId)
                    command.ExecuteNonQuery()
                  Next
                End If
              Next
              transaction.Commit()
            Catch ex As Exception
              Try : transaction.Rollback() : Catch : End Try
              Throw
            End Try
          End Using
        End Using
      End Using
      ' Reloads the cache with no product filter and without excluded strings. Locale dictionaries
      ' already loaded are not rebuilt, so they lack entries for new base ids until Initialize
      ' runs with refresh.
      LoadBaseStrings(Nothing, True)
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Stores translations under sourceId. New base texts are added first and mapped to productIds.
  ''' Each pair with a non-blank key and value is then inserted, or updated when a row for the same
  ''' base, locale and source exists and overwrite is set.
  ''' </summary>
  Public Sub SaveLocalizedStrings(localizations As List(Of TranslatedString), Optional sourceId As Integer = 0, Optional productIds() As Integer = Nothing, Optional overwrite As Boolean = False)
    Try
      If (localizations Is Nothing) Then Throw (New ArgumentNullException("localizations"))
      If (localizations.Any() = False) Then Return
      ' Distinct non-blank keys, so each base text is saved once however many locales carry it.
      Dim stringSet As New HashSet(Of String)
      For Each localization As TranslatedString In localizations
        If (String.IsNullOrWhiteSpace(localization.Key) = False AndAlso stringSet.Contains(localization.Key) = False) Then
          stringSet.Add(localization.Key)
        End If
      Next
      If (stringSet.Any() = True) Then
        'Insert new base strings if any...
        If (productIds Is Nothing) Then
          ' An empty array lets SaveBaseStrings add the texts with no product mapping.
          ReDim productIds(-1)
        End If
        SaveBaseStrings(stringSet, productIds)
      Else
        ' With only blank keys nothing is saved below, but the cache is still reloaded.
        LoadBaseStrings(productIds, True)
      End If
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          Using transaction As Data.SQLite.SQLiteTransaction = connection.BeginTransaction
            Try
              For Each localizedString As TranslatedString In localizations
                If (String.IsNullOrWhiteSpace(localizedString.Key) = False AndAlso String.IsNullOrWhiteSpace(localizedString.Value) = False) Then
                  ' A key can be missing when its base row is marked excluded: SaveBaseStrings
                  ' does not insert it again, and its reload leaves excluded rows out. Such pairs
                  ' are logged and skipped.
                  If (Me.baseStrings.ContainsKey(localizedString.Key) = False) Then
                    EventLog.WriteEntry(Reflection.Assembly.GetCallingAssembly().GetName().Name, "The base string '" & localizedString.Key & "' was not found when it should have been.", EventLogEntryType.Warning)
                    Continue For
                  End If
                  Dim baseId As Integer = Me.baseStrings(localizedString.Key)
                  ' Base, locale and source form the localized table's primary key, so at most one
                  ' row matches.
                  command.CommandText = String.Format("SELECT 1 FROM localized WHERE localized.baseid={0} AND localized.localeid={1} AND localized.sourceid={2};",
                                                      baseId, localizedString.LocaleID, sourceId)
                  Dim reader As Data.SQLite.SQLiteDataReader = command.ExecuteReader()
                  Dim hasRows As Boolean = reader.HasRows
                  reader.Close()
                  ' When localizations holds duplicates for the same key, locale and source, the
                  ' first one inserts and later ones only update, and only with overwrite set.
                  If (hasRows = True) Then
                    If (overwrite = True) Then
                      command.CommandText = String.Format("UPDATE localized SET string=@value WHERE baseid={0} AND localeid={1} AND sourceid={2};",
                                                       baseId, localizedString.LocaleID, sourceId)
                      command.Parameters.AddWithValue("@value", localizedString.Value)
                      command.ExecuteNonQuery()
                      command.Parameters.Clear()
                    End If
                  Else
                    'No translation exists...
                    command.CommandText = String.Format("INSERT INTO {0} ({1}) VALUES ({2});",
                                                      "localized", "baseid,string,localeid,sourceid",
                                                      Join({baseId, "@value", localizedString.LocaleID, sourceId}, ","))
                    command.Parameters.AddWithValue("@value", localizedString.Value)
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()
                  End If
                End If
              Next
              transaction.Commit()
            Catch ex As Exception
              Try : transaction.Rollback() : Catch : End Try
              Throw
            End Try
          End Using
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' True when every value is in base. An empty array is contained vacuously, which is why
  ''' LoadBaseStrings checks the all-products case separately.
  ''' </summary>
  Private Function ContainsAll(base As HashSet(Of Integer), values() As Integer) As Boolean
    For Each value As Integer In values
      If (base.Contains(value) = False) Then
        Return (False)
      End If
    Next
    Return (True)
  End Function

  ''' <summary>
  ''' Reads every resource row into a name-to-value dictionary; the unique index on resource.name
  ''' keeps Add from meeting a duplicate name.
  ''' </summary>
  Public Function GetResourceStrings() As Dictionary(Of String, String)
    Try
      Dim resourceStrings As New Dictionary(Of String, String)
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          command.CommandText = "SELECT name,value FROM resource;"
          Dim reader As Data.SQLite.SQLiteDataReader = command.ExecuteReader()
          If (reader.HasRows = True) Then
            Do While (reader.Read())
              Dim values As Specialized.NameValueCollection = reader.GetValues()
              resourceStrings.Add(values("name"), values("value"))
            Loop
          End If
          reader.Close()
        End Using
      End Using
      Return (resourceStrings)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>The number of localized strings stored in the database, over all locales and sources.</summary>
  Public Function GetLocalizedStringCount() As Integer
    ' Counts table rows directly, so excluded base strings and disabled sources are included,
    ' unlike the cached lookups.
    Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
      Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
        connection.Open()
        command.CommandText = "SELECT COUNT(*) FROM localized;"
        Return CInt(command.ExecuteScalar())
      End Using
    End Using
  End Function

  ''' <summary>
  ''' Replaces each key with its value in turn, in the dictionary's enumeration order. A value that
  ''' contains a later key is replaced again: with 'A' to 'B' followed by 'B' to 'C', an 'A' ends as
  ''' 'C'.
  ''' </summary>
  Public Shared Function ReplaceEmbeddedResources(value As String, resources As Dictionary(Of String, String)) As String
    Try
      For Each resourceString As KeyValuePair(Of String, String) In resources
        value = value.Replace(resourceString.Key, resourceString.Value)
      Next
      Return (value)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Gathers every stored translation for one base text across all locales and sources, ordered by
  ''' locale then source, plus the products it is mapped to. An excluded or unknown base text gives
  ''' empty lists.
  ''' </summary>
  Public Function GetStringInfo(baseString As String) As StringInfo
    Try
      Dim si As New Zalbevio.Remark.Localization.StringInfo With {.Base = baseString}
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          Dim commandString As String = "SELECT l.string, l.localeid, l.sourceid " &
                                        "FROM base b INNER JOIN localized l ON b.id = l.baseid " &
                                        "WHERE NOT b.exclude AND b.string = @baseString ORDER BY l.localeid, l.sourceid;"
          command.CommandText = commandString
          ' The parameter stays on the command and serves the second query as well, so it must not
          ' be cleared between the two.
          command.Parameters.AddWithValue("@baseString", baseString)
          Dim reader As Data.SQLite.SQLiteDataReader = command.ExecuteReader()
          If (reader.HasRows = True) Then
            Do While (reader.Read())
              Dim values As Specialized.NameValueCollection = reader.GetValues()
              ' Values arrive as strings from the reader and are converted to Integer on
              ' assignment.
              Dim localeId As Integer = values("localeid")
              Dim sourceId As Integer = values("sourceid")
              Dim translation As String = values("string")
              si.Detail.Add(New Zalbevio.Remark.Localization.LocalizationInfo With {.LocaleID = localeId, .SourceID = sourceId, .Translation = translation})
            Loop
          End If
          reader.Close()
          commandString = "SELECT m.productid " &
                          "FROM base b INNER JOIN baseproductmap m ON b.id = m.baseid " &
                          "WHERE NOT b.exclude AND b.string = @baseString ORDER BY m.productid;"
          command.CommandText = commandString
          reader = command.ExecuteReader()
          If (reader.HasRows = True) Then
            Do While (reader.Read())
              Dim values As Specialized.NameValueCollection = reader.GetValues()
              Dim productId As Integer = values("productid")
              si.Products.Add(productId)
            Loop
          End If
          reader.Close()
        End Using
      End Using
      Return (si)
    Catch ex As Exception
      Throw
    End Try
  End Function

  ''' <summary>
  ''' Fills the base-string cache. Nothing and {0} both mean all products and become an empty array.
  ''' Excluded strings are left out unless includeExcluded is set; that flag is not remembered, so a
  ''' later call without refresh may keep serving a cache that holds excluded strings.
  ''' </summary>
  Private Sub LoadBaseStrings(Optional productIds() As Integer = Nothing, Optional refresh As Boolean = False, Optional includeExcluded As Boolean = False)
    If (productIds Is Nothing OrElse (productIds.Length = 1 AndAlso productIds.First() = 0)) Then
      ReDim productIds(-1)
    End If
    ' Reload when the cache is empty, refresh is set, some requested product is not in the
    ' cached set, or all products are requested while the cache is filtered. A request for {1}
    ' after loading {1,4} reuses the larger set.
    If (baseStrings Is Nothing OrElse baseStrings.Any() = False OrElse refresh = True OrElse ContainsAll(baseStringsProductIds, productIds) = False OrElse (productIds.Any() = False AndAlso baseStringsProductIds.Any() = True)) Then
      Dim baseSQL As String = "SELECT id,string FROM base" & If(includeExcluded = False, " WHERE NOT exclude;", ";")
      ' Products are joined with Or: {1,4} gives the condition 'baseproductmap.productid = 1 Or
      ' baseproductmap.productid = 4'.
      Dim inSQL As String = "SELECT id,string FROM base INNER JOIN baseproductmap ON base.id = baseproductmap.baseid WHERE" & If(includeExcluded = False, " NOT base.exclude AND", String.Empty) & " ({0});"
      Dim sql As String
      If (productIds.Any() = True) Then
        Dim whereSQL As String = String.Empty
        For Each productId As Integer In productIds
          If (whereSQL.Length > 0) Then whereSQL &= " Or "
          whereSQL &= String.Format("baseproductmap.productid = {0}", productId)
        Next
        sql = String.Format(inSQL, whereSQL)
      Else
        sql = baseSQL
      End If
      ' The cache and its product set are replaced before the query runs; if the query fails, the
      ' empty cache makes the next call reload.
      Me.baseStrings = New Dictionary(Of String, Integer)
      Me.baseStringsProductIds.Clear()
      For Each productId As Integer In productIds
        baseStringsProductIds.Add(productId)
      Next
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          command.CommandText = sql
          Dim reader As Data.SQLite.SQLiteDataReader = command.ExecuteReader()
          If (reader.HasRows = True) Then
            Do While (reader.Read())
              Dim values As Specialized.NameValueCollection = reader.GetValues()
              Dim id As Integer = values("id")
              Dim baseString As String = values("String")
              ' When the same text comes back in more than one row, the first id read is kept and
              ' a warning goes to the event log.
              If (Me.baseStrings.ContainsKey(baseString) = False) Then
                Me.baseStrings.Add(baseString, id)
              Else
                EventLog.WriteEntry(Reflection.Assembly.GetCallingAssembly().GetName().Name, "The localization database contains more than one base entry For: " & baseString, EventLogEntryType.Warning)
              End If
            Loop
          End If
          reader.Close()
        End Using
      End Using
    End If
  End Sub

  ''' <summary>
  ''' Builds one locale's dictionary over every cached base id, starting each entry from the base
  ''' text or from empty, then overlays stored translations from enabled sources. An existing
  ''' dictionary is kept unless refresh is set.
  ''' </summary>
  Private Sub LoadLocalizedStrings(localeId As Integer, Optional refresh As Boolean = False, Optional initializeToBaseString As Boolean = True)
    Try
      If (Me.baseStrings Is Nothing) Then
        Throw (New InvalidOperationException("The base strings have not been initialized."))
      End If
      If (Me.localizedStrings.ContainsKey(localeId) = True) Then
        If (refresh = True) Then
          Me.localizedStrings.Remove(localeId)
        Else
          Return
        End If
      End If
      ' This local shadows the field, which is written only at the end, so a failed query leaves
      ' the locale unloaded.
      Dim localizedStrings As New Dictionary(Of Integer, String)
      For Each baseStringKvp As KeyValuePair(Of String, Integer) In Me.baseStrings
        If (localizedStrings.ContainsKey(baseStringKvp.Value) = False) Then
          localizedStrings.Add(baseStringKvp.Value, If(initializeToBaseString = True, baseStringKvp.Key, String.Empty))
        End If
      Next
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
          connection.Open()
          ' Rows arrive by source priority, highest first, and each one overwrites its entry, so
          ' for a base id with several enabled sources the row read last is kept.
          command.CommandText = String.Format("SELECT baseid,string,sourceid FROM localized LEFT JOIN source ON localized.sourceid = source.id " &
                                              "WHERE localized.localeid={0} " &
                                              "ORDER BY source.priority DESC;",
                                              localeId)
          Dim reader As Data.SQLite.SQLiteDataReader = command.ExecuteReader()
          If (reader.HasRows = True) Then
            Do While (reader.Read())
              Dim values As Specialized.NameValueCollection = reader.GetValues()
              Dim sourceId As Integer = values("sourceid")
              ' Reading Sources creates it on first use.
              If (Not Sources.IsEnabled(sourceId)) Then
                Continue Do
              End If
              Dim baseStringId As Integer = values("baseid")
              ' Rows for base ids outside the cache, such as other products or excluded strings,
              ' are dropped.
              If (localizedStrings.ContainsKey(baseStringId) = True) Then
                localizedStrings(baseStringId) = values("string")
              End If
            Loop
          End If
          reader.Close()
        End Using
      End Using
      Me.localizedStrings.Add(localeId, localizedStrings)
      ' Records whether the entries started as filler, for the isLocalized test in
      ' GetLocalizedString.
      If (initializeToBaseString = True) Then filledLocaleIds.Add(localeId) Else filledLocaleIds.Remove(localeId)
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Creates the schema and seed rows in one transaction, rolled back on any failure; it refuses to
  ''' run over an existing file.
  ''' </summary>
  Private Sub CreateDatabase()
    Try
      If (IO.File.Exists(databaseFile) = True) Then
        Throw (New ArgumentException("The specified database file already exists: " & databaseFile))
      End If
      Using connection As New Data.SQLite.SQLiteConnection(Me.GetConnectionString())
        connection.Open()
        Using transaction As Data.SQLite.SQLiteTransaction = connection.BeginTransaction
          Try
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE product(
                                         id INTEGER PRIMARY KEY ASC,
                                         name TEXT NOT NULL,
                                         abbreviation TEXT NOT NULL
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE base(
                                         id INTEGER PRIMARY KEY ASC,
                                         string TEXT NOT NULL,
                                         exclude BOOLEAN NOT NULL DEFAULT 0
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              ' Base text is unique, so SaveBaseStrings must find existing rows, excluded ones
              ' included, before inserting.
              command.CommandText = "CREATE UNIQUE INDEX basestringindex ON base(string);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE baseproductmap(
                                         baseid INTEGER NOT NULL,
                                         productid integer NOT NULL,
                                         PRIMARY KEY(baseid ASC, productid ASC)
                                         FOREIGN KEY(baseid) REFERENCES base(id),
                                         FOREIGN KEY(productid) REFERENCES product(id)
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE source(
                                         id INTEGER PRIMARY KEY ASC,
                                         name TEXT NOT NULL,
                                         abbreviation TEXT NOT NULL,
                                         restricted BOOLEAN NOT NULL DEFAULT 0,
                                         priority INTEGER NOT NULL DEFAULT 0
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE UNIQUE INDEX sourcenameindex ON source(name);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE localized(
                                         baseid INTEGER NOT NULL,
                                         string TEXT NOT NULL,
                                         localeid INTEGER NOT NULL,
                                         sourceid INTEGER NOT NULL,
                                         PRIMARY KEY(baseid ASC, localeid ASC, sourceid ASC),
                                         FOREIGN KEY(baseid) REFERENCES base(id),
                                         FOREIGN KEY(sourceid) REFERENCES source(id)
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE TABLE resource(
                                         id INTEGER PRIMARY KEY ASC,
                                         name TEXT NOT NULL,
                                         value TEXT NOT NULL
                                       );"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "CREATE UNIQUE INDEX resourcenameindex ON resource(name);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              ' Product 0 is seeded as the catch-all row, matching the {0} convention that
              ' LoadBaseStrings reads as all products.
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (0,'All','ALL');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (1,'Remark Office OMR','ROO');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (2,'Remark Classic OMR','RCO');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (3,'Remark Classic OMR - Renvivik','RCO-S');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (4,'Remark Test Grading Edition','RTGE');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (5,'Remark Web API','RWAPI');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO product(id,name,abbreviation) VALUES (6,'Cloud UI','CLDUI');"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              ' The priority column orders rows in LoadLocalizedStrings. The seed gives id 0
              ' priority 0 and unrestricted, ids 1 to 11 priority 1, and id 12 priority 100.
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (0,'Zalbevio','GVC',0,0);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (1,'GB','GBN',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (2,'Brivotix','LMK',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (3,'Seltenor','CPK',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (4,'Obrefen','XRX',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (5,'PKI','PKI',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (6,'Birchfield','HMK',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (7,'Ralvirix Hong Kong','RHK',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (8,'Ralvirix','RCO',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (9,'cyraVan','ETT',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (10,'Eltelix','ALL',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (11,'Melmevik Teknoloji','ATK',1,1);"
              command.ExecuteNonQuery()
            End Using
            Using command As Data.SQLite.SQLiteCommand = connection.CreateCommand()
              command.CommandText = "INSERT INTO source(id,name,abbreviation,restricted,priority) VALUES (12,'Google','GGL',1,100);"
              command.ExecuteNonQuery()
            End Using
            transaction.Commit()
          Catch ex As Exception
            Try : transaction.Rollback() : Catch : End Try
            Throw
          End Try
        End Using
      End Using
    Catch ex As Exception
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Builds the connection string from the stored path. A path starting with two backslashes gets
  ''' two more, so \\host\share\strings.db is given as \\\\host\share\strings.db.
  ''' </summary>
  Friend Function GetConnectionString() As String
    Dim dataSource As String = databaseFile
    If (databaseFile.StartsWith("\\") = True) Then
      dataSource = "\\" & dataSource
    End If
    Return ($"Data Source={dataSource}")
  End Function

End Class
