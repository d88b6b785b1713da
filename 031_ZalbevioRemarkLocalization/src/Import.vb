Imports System.ComponentModel.Design
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Resources
Imports Newtonsoft.Json.Linq
Imports Syncfusion.Licensing
Imports Syncfusion.XlsIO

''' <summary>
''' Each import either saves base strings for products or saves translations tied to a source and
''' products. The overloads that take one product id wrap it in a one-element array.
''' </summary>
Module Import

#Region "Import Excel"

    ''' <summary>
    ''' Imports a set of strings from the specified Excel Notes file, one per sheet.
    ''' </summary>
    Public Sub ImportExcel(localizationEngine As Engine, importFileInfo As FileInfo, sourceId As Integer, productId As Integer, overwrite As Boolean, forceImportWithNoID As Boolean)

        Call ImportExcel(localizationEngine, importFileInfo, sourceId, {productId}, overwrite, forceImportWithNoID)

    End Sub

    ''' <summary>
    ''' Imports a set of strings from the specified Excel Notes file, one per sheet, using the specificed productIds.
    ''' </summary>
    Public Sub ImportExcel(localizationEngine As Engine, importFileInfo As FileInfo, sourceId As Integer, productIds As Integer(), overwrite As Boolean, forceImportWithNoID As Boolean)

        ' The Catch blocks in this module only rethrow, so exceptions reach the caller with their
        ' original stack trace.
        Try
            ' REF: https://help.syncfusion.com/file-formats/xlsio/working-with-workbook
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

            ' Load all existing strings keyed to their ids so we can determine if strings should be saved as is or with the base string as the key
            Dim localizedStrings As New List(Of TranslatedString)

            ' Disposing the engine closes the workbook. The collected strings live outside this
            ' block so they can be saved afterwards.
            Using excelEngine As New ExcelEngine

                ' The header of column B has to equal this culture's DisplayName followed by
                ' "[en]". The text must therefore match what CultureInfo produces on this machine.
                Dim englishCulture As New CultureInfo("en")

                ' Set the default version before creating the application
                excelEngine.Excel.DefaultVersion = ExcelVersion.Excel2013

                ' Open the excel file. You can process also with template file.
                Dim workbook As IWorkbook = excelEngine.Excel.Workbooks.Open(importFileInfo.FullName, ExcelOpenType.Automatic)

                ' The map is keyed by base string and holds each string's integer id. It is used
                ' both to look up a row's key and to find a base string by id.
                Dim stringToIdMap As Dictionary(Of String, Integer) = localizationEngine.GetBaseDictionary(productIds)

                For sheetIndex = 0 To workbook.TabSheets.Count - 1
                    Dim worksheet = workbook.Worksheets(sheetIndex)

                    ' Sheet names will be representative of the destination culture.
                    Dim destinationCulture As New CultureInfo(worksheet.Name)

                    Dim excelRange = worksheet.UsedRange

                    ' Column A is the String ID, but I am NOT importing this now since we just want to save to the TM database.  For the Language DLL export, we will get the IDs using the TM database.
                    If excelRange.LastColumn >= 3 AndAlso excelRange.LastRow >= 2 AndAlso
                        worksheet(1, 1).Text = "id" AndAlso
                        worksheet(1, 2).Text = String.Format("{0} [{1}]", englishCulture.DisplayName, englishCulture.Name) AndAlso
                        worksheet(1, 3).Text = String.Format("{0} [{1}]", destinationCulture.DisplayName, destinationCulture.Name) Then
                        ' Row 1 holds the headers, so data starts at row 2. A sheet whose headers
                        ' do not match exactly is skipped without error.
                        For rowIndex = 2 To excelRange.LastRow
                            Dim idString As String = worksheet(rowIndex, 1).Value
                            ' Val returns 0 for a blank or non-numeric cell and reads leading
                            ' digits otherwise. For example, "42abc" gives 42.
                            Dim id As Integer = Val(idString)
                            Dim key As String = worksheet(rowIndex, 2).Value
                            Dim translation As String = worksheet(rowIndex, 3).Value
                            If Not String.IsNullOrWhiteSpace(key) AndAlso Not String.IsNullOrWhiteSpace(translation) Then
                                ' A row is matched in this order: first by its base string, then
                                ' as a new base string when the id cell is blank and forcing is
                                ' on, then by its numeric id. A row that matches none of these is
                                ' dropped without error.
                                If stringToIdMap.ContainsKey(key) Then
                                    ' The base string already exists, save a localized string associated with this base string
                                    localizedStrings.Add(New TranslatedString With {.LocaleID = destinationCulture.LCID,
                                                                                    .Key = key,
                                                                                    .Value = translation})
                                ElseIf String.IsNullOrWhiteSpace(idString) AndAlso forceImportWithNoID Then ' imported base string
                                    ' The base string does not already exist, save the localized string using this base string key
                                    localizedStrings.Add(New TranslatedString With {.LocaleID = destinationCulture.LCID,
                                                                                    .Key = key,
                                                                                    .Value = translation})
                                ElseIf (stringToIdMap.ContainsValue(id)) Then
                                    ' For an id match, the key is replaced by the stored base
                                    ' string. The map is scanned linearly, and the first entry
                                    ' with that id wins.
                                    key = stringToIdMap.Where(Function(_KV) _KV.Value = id).First.Key
                                    localizedStrings.Add(New TranslatedString With {.LocaleID = destinationCulture.LCID,
                                                                                    .Key = key,
                                                                                    .Value = translation})
                                End If
                            End If
                        Next rowIndex
                    End If
                Next sheetIndex

            End Using

            ' An import that yields no rows throws instead of saving an empty set.
            If Not localizedStrings.Any Then
                Throw New InvalidOperationException("No valid strings found to import.")
            End If

            ' Associate the strings to the correct source ID
            Call localizationEngine.SaveLocalizedStrings(localizedStrings, sourceId, productIds, overwrite)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Import SLP"

    ''' <summary>
    ''' Imports a set of strings from the specified Spreadlab Language Pack, associating the strings to the specified productIds.
    ''' </summary>
    Public Sub ImportSLP(localizationEngine As Engine, importFileInfo As FileInfo, sourceId As Integer, productId As Integer, overwrite As Boolean)

        Call ImportSLP(localizationEngine, importFileInfo, sourceId, {productId}, overwrite)

    End Sub

    ''' <summary>
    ''' Imports a set of strings from the specified Spreadlab Language Pack, associating the strings to the specified productIds.
    ''' </summary>
    Public Sub ImportSLP(localizationEngine As Engine, importFileInfo As FileInfo, sourceId As Integer, productIds As Integer(), overwrite As Boolean)

        Try
            ' Read the XML document
            Dim xmlDocument As New Xml.XmlDocument
            ' With no resolver, external DTDs or entities referenced by the language pack are not
            ' fetched while loading.
            xmlDocument.XmlResolver = Nothing

            ' The file is decoded as UTF-8 unless a byte order mark says otherwise. Because
            ' LoadXml takes a string, any encoding named in the XML declaration is not used.
            Using fStream As FileStream = importFileInfo.OpenRead(),
                  sr As New StreamReader(fStream, Text.Encoding.UTF8)

                xmlDocument.LoadXml(sr.ReadToEnd)

            End Using

            ' Save all the native translations
            Dim translations As List(Of TranslatedString) = ProcessXMLNativeElements(xmlDocument.SelectNodes("//node[@class='TNetStringNode']/row/native"))

            ' Also add in the native translations embedded in version information structures
            translations.AddRange(ProcessXMLNativeElements(xmlDocument.SelectNodes("//node[@class='TWindowsVersionNode']/row/native")))

            ' Finally add in any native translations within the named "Text" row block of a component (e.g. bitmap text)
            translations.AddRange(ProcessXMLNativeElements(xmlDocument.SelectNodes("//component/row[@id='Text']/native")))

            ' Translations are saved before the base strings of untranslated rows, and each save
            ' runs only when it has something to save.
            If translations.Any Then
                localizationEngine.SaveLocalizedStrings(translations, sourceId, productIds, overwrite)
            End If

            ' Save all the rows without native translations
            Dim baseStrings As HashSet(Of String) = ProcessXMLRowElementsWithoutTranslations(xmlDocument.SelectNodes("//node[@class='TNetStringNode']/row[not(native)]"))

            If baseStrings.Any Then
                localizationEngine.SaveBaseStrings(baseStrings, productIds)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Process all row elements with no localized translations or more than a single inner text element.  No localized strings are stored
    ''' in this method.
    ''' </summary>
    ''' <param name="xmlList"></param>
    Private Function ProcessXMLRowElementsWithoutTranslations(ByVal xmlList As Xml.XmlNodeList) As HashSet(Of String)

        Dim baseStrings As New HashSet(Of String)

        For Each element As Xml.XmlElement In xmlList

            ' Only rows with exactly one child node, such as a single text node, give a base
            ' string. Rows with several children are skipped.
            If element.ChildNodes.Count = 1 Then
                Dim baseText As String = element.InnerText
                If Not String.IsNullOrWhiteSpace(baseText) AndAlso Not baseStrings.Contains(baseText) Then
                    baseStrings.Add(element.InnerText)
                End If
            End If

        Next element

        Return baseStrings

    End Function

    ''' <summary>
    ''' Process all native elements and store any translations.
    ''' </summary>
    ''' <param name="xmlList"></param>
    Private Function ProcessXMLNativeElements(ByVal xmlList As Xml.XmlNodeList) As List(Of TranslatedString)

        Dim translations As New List(Of TranslatedString)

        ' Process all the native nodes (TNetStringNode, TWindowsVersionNode) as well as any other named data correspondingly tagged (e.g. bitmaps)
        For Each nativeEl As Xml.XmlElement In xmlList
            translations.AddRange(ProcessXMLNativeElement(nativeEl))
        Next nativeEl

        Return translations

    End Function

    ''' <summary>
    ''' Process the specified native element and associated lang elements with their respective IDs (names).
    ''' </summary>
    ''' <param name="xmlNativeElement"></param>
    ''' <remarks>This version should be called within the context of a Using block wrapped around the full XmlDocument.</remarks>
    Private Function ProcessXMLNativeElement(ByVal xmlNativeElement As Xml.XmlNode) As List(Of TranslatedString)

        ' Walk each <lang id=""> element, getting the translation from the inner text.
        Dim langElements = xmlNativeElement.ParentNode.SelectNodes("lang")
        ' The native text is the key shared by every lang translation in the same row.
        Dim localizationReference = xmlNativeElement.InnerText

        Dim translations As New List(Of TranslatedString)

        ' If there is no localization reference or associated translations then there is nothing to do
        If String.IsNullOrWhiteSpace(localizationReference) Then
            Return translations
        End If

        ' The lang elements are siblings of the native element under the same row.
        For Each langEl As Xml.XmlElement In langElements

            ' Try to get the id/culturename reference
            Dim idAttribute As Xml.XmlNode = GetNamedAttribute(langEl.Attributes, "id")
            If idAttribute IsNot Nothing Then
                Dim cultureName As String = idAttribute.Value
                If Not String.IsNullOrWhiteSpace(cultureName) Then
                    ' Get the translation, and if not empty, store in the collection
                    Dim translation As String = langEl.InnerText
                    If Not String.IsNullOrWhiteSpace(translation) Then
                        ' Each lang id is turned into an LCID. An unknown culture name throws,
                        ' which aborts the whole language pack import.
                        translations.Add(New TranslatedString With {.LocaleID = GetLCIDFromCultureName(cultureName),
                                                                    .Key = localizationReference,
                                                                    .Value = translation})
                    End If
                End If
            End If

        Next langEl

        Return translations

    End Function

#End Region ' Import SLP

#Region "Import VB6"

    ''' <summary>
    ''' Imports a set of strings from the specified VB6 project file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="solutionFileInfo">Required.</param>
    ''' <param name="productId">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportVBG(localizationEngine As Localization.Engine,
                              solutionFileInfo As FileInfo,
                              productId As Integer) As Integer

        Return ImportVBG(localizationEngine, solutionFileInfo, {productId})

    End Function

    ''' <summary>
    ''' Imports a set of strings from the specified VB6 project file, associating the strings to either a specific product or all products if the productId is not specified.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="solutionFileInfo">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportVBG(localizationEngine As Localization.Engine,
                              solutionFileInfo As FileInfo,
                              productIds As Integer()) As Integer

        Try
            ' Validate parameters
            If solutionFileInfo Is Nothing Then
                Throw New ArgumentNullException(NameOf(solutionFileInfo))
            End If

            If Not solutionFileInfo.Exists() Then
                Throw New InvalidOperationException("The specified VB6 solution file does not exist: " & solutionFileInfo.FullName)
            End If

            Dim importCount As Integer
            Dim solutionDirectory As String = solutionFileInfo.Directory.FullName
            ' Strings are global per solution, so no need to parse the file unless already imported
            Using stream As IO.FileStream = solutionFileInfo.OpenRead()
                Using streamReader As StreamReader = New StreamReader(stream)
                    While Not streamReader.EndOfStream
                        Dim nextLine As String = streamReader.ReadLine
                        If Not String.IsNullOrWhiteSpace(nextLine) Then
                            ' For example, "Project=Client\Client.vbp" gives "Client\Client.vbp".
                            ' That path is resolved against the solution's folder, and GetFullPath
                            ' collapses any ".." parts.
                            If nextLine.Contains("Project=") Then
                                Dim projectName As String = nextLine.Substring(nextLine.IndexOf("=") + 1)
                                Dim projectPath As String = System.IO.Path.GetFullPath(Path.Combine(solutionDirectory, projectName))
                                ' Each project keeps its own string set, so a string found in two
                                ' projects is counted once for each.
                                importCount += ImportVBP(localizationEngine, New IO.FileInfo(projectPath), productIds)
                            End If
                        End If
                    ' Next line
                    End While
                ' Next Using
                End Using
            ' Next Using
            End Using

            ' Return count of imported strings
            Return importCount

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Imports a set of strings from the specified VB6 project file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="projectFileInfo">Required.</param>
    ''' <param name="productId">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportVBP(localizationEngine As Localization.Engine,
                              projectFileInfo As FileInfo,
                              productId As Integer) As Integer

        Return ImportVBP(localizationEngine, projectFileInfo, {productId})

    End Function

    ''' <summary>
    ''' Imports a set of strings from the specified VB6 project file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="projectFileInfo">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportVBP(localizationEngine As Localization.Engine,
                              projectFileInfo As FileInfo,
                              productIds As Integer()) As Integer

        Try
            ' Validate parameters
            If projectFileInfo Is Nothing Then
                Throw New ArgumentNullException(NameOf(projectFileInfo))
            End If

            If Not projectFileInfo.Exists() Then
                Throw New InvalidOperationException("The specified VB6 project file does not exist: " & projectFileInfo.FullName)
            End If

            ' The set is shared by every file of the project, so a string found in several files
            ' is saved and counted once.
            Dim baseStrings As New HashSet(Of String)

            Dim projectDirectory As String = projectFileInfo.Directory.FullName

            Using stream As IO.FileStream = projectFileInfo.OpenRead()

                Using streamReader As StreamReader = New StreamReader(stream)

                    While Not streamReader.EndOfStream

                        Dim nextLine As String = streamReader.ReadLine()

                        If Not String.IsNullOrWhiteSpace(nextLine) Then

                            ' Handle Form=, UserControl=
                            Select Case True
                                Case nextLine.StartsWith("Form=") OrElse
                                     nextLine.StartsWith("UserControl=")
                                    ' For example, "Form=frmMain.frm" gives "frmMain.frm".
                                    Dim fileName As String = nextLine.Substring(nextLine.IndexOf("=") + 1)
                                    Dim filePath As String = System.IO.Path.GetFullPath(Path.Combine(projectDirectory, fileName))
                                    ImportVB6File(baseStrings, New FileInfo(filePath))

                                ' Handle Module=, Class=
                                Case nextLine.StartsWith("Module=") OrElse
                                     nextLine.StartsWith("Class=")
                                    ' Module and class lines have the form "Module=modMain;
                                    ' modMain.bas". The path starts two characters after the
                                    ' semicolon, so exactly one space is expected after it.
                                    Dim moduleNameAndPath As String = nextLine.Substring(nextLine.IndexOf(";") + 2)
                                    Dim modulePath As String = System.IO.Path.GetFullPath(Path.Combine(projectDirectory, moduleNameAndPath))
                                    ImportVB6File(baseStrings, New FileInfo(modulePath))
                            End Select

                        End If

                    ' Next line
                    End While

                ' Next Using
                End Using

            ' Next Using
            End Using

            ' Save all the strings
            If baseStrings.Any Then
                Call localizationEngine.SaveBaseStrings(baseStrings, productIds)
            End If

            ' Return count of imported strings
            Return baseStrings.Count

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import VB6

#Region "Import .NET"

    ''' <summary>
    ''' Imports a set of strings from the solution file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="solutionFileInfo">Required.</param>
    ''' <param name="productId">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportNETSolution(localizationEngine As Localization.Engine,
                                      solutionFileInfo As FileInfo,
                                      productId As Integer) As Integer

        Return ImportNETSolution(localizationEngine, solutionFileInfo, {productId})

    End Function

    ''' <summary>
    ''' Imports a set of strings from the solution file, associating the strings to either a specific product or all products if the productId is not specified.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="solutionFileInfo">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportNETSolution(localizationEngine As Localization.Engine,
                                      solutionFileInfo As FileInfo,
                                      productIds As Integer()) As Integer

        Try
            ' Validate parameters
            If solutionFileInfo Is Nothing Then
                Throw New ArgumentNullException(NameOf(solutionFileInfo))
            End If

            If Not solutionFileInfo.Exists() Then
                Throw New InvalidOperationException("The specified solution file does not exist: " & solutionFileInfo.FullName)
            End If

            Dim solutionDirectory As String = solutionFileInfo.Directory.FullName

            Dim importCount As Integer

            ' Strings are global per solution, so no need to parse the file unless already imported
            Using stream As FileStream = solutionFileInfo.OpenRead()
                Using streamReader As StreamReader = New StreamReader(stream)
                    While Not streamReader.EndOfStream
                        Dim nextLine As String = streamReader.ReadLine
                        If Not String.IsNullOrWhiteSpace(nextLine) Then
                            ' Project("{GUID}") = "Projectname", "Relative path to project file", "{GUID}"
                            If nextLine.StartsWith("Project(") Then
                                ' For example, Project("{guid}") = "App", "App\App.vbproj",
                                ' "{guid}" splits into three parts on "", "", and the middle part
                                ' is the relative project path.
                                Dim projectInfo = Split(nextLine, """, """)
                                ' {guid}-"Name -> relative path to project file -> {GUID}
                                If projectInfo.Length = 3 Then
                                    Dim projectName As String = System.IO.Path.GetFullPath(Path.Combine(solutionFileInfo.DirectoryName, projectInfo(1)))
                                    ' Only VB and C# project files are imported. Solution folders
                                    ' and other project types are skipped by their extension.
                                    Select Case Path.GetExtension(projectName).ToLowerInvariant
                                        Case ".vbproj", ".csproj"
                                            importCount += ImportNETProject(localizationEngine, New FileInfo(projectName), productIds)
                                    End Select

                                End If
                            End If
                        End If
                    End While
                End Using
            End Using

            ' Return count of imported strings
            Return importCount

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Imports a set of strings from the specified project file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    '''<param name="projectFileInfo">Required.</param>
    ''' <param name="productId">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportNETProject(localizationEngine As Localization.Engine,
                                     projectFileInfo As FileInfo,
                                     productId As Integer) As Integer

        Return ImportNETProject(localizationEngine, projectFileInfo, {productId})

    End Function

    ''' <summary>
    ''' Imports a set of strings from the specified project file, associating the strings to either a specific product or all products if the productId is not specified.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="projectFileInfo">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportNETProject(localizationEngine As Localization.Engine,
                                     projectFileInfo As FileInfo,
                                     productIds As Integer()) As Integer

        Try
            ' Validate parameters
            If projectFileInfo Is Nothing Then
                Throw New ArgumentNullException(NameOf(projectFileInfo))
            End If

            If Not projectFileInfo.Exists() Then
                Throw New InvalidOperationException("The specified project file does not exist: " & projectFileInfo.FullName)
            End If

            Dim baseStrings As New HashSet(Of String)

            Using stream As IO.FileStream = projectFileInfo.OpenRead()

                Using streamReader As StreamReader = New StreamReader(stream)

                    While Not streamReader.EndOfStream
                        ' .NET only seems to store resx for forms.
                        Dim nextLine As String = streamReader.ReadLine()

                        If Not String.IsNullOrWhiteSpace(nextLine) Then
                            ' Project files indent their elements, so the line is trimmed before
                            ' the StartsWith test.
                            nextLine = nextLine.Trim
                            Select Case True
                                ' <EmbeddedResource Include="Form1.resx">
                                ' <EmbeddedResource Include="Form1.en-US.resx">
                                Case nextLine.StartsWith("<EmbeddedResource Include=") AndAlso
                                     nextLine.Contains(".resx""")
                                    Dim name As String = String.Empty
                                    Dim value As String = String.Empty
                                    If GetKeyValuePairFromString(nextLine, name, value, "=") Then
                                        ' Remove the ending tag/designation
                                        value = value.TrimEnd("/"c, ">"c)
                                        If IsQuoted(value) Then
                                            value = RemoveQuotes(value)
                                        End If
                                        ' Try to extract the language culture name from the file (e.g. embedded.fr.resx)
                                        Dim cultureInfo As CultureInfo = Nothing
                                        ' The culture segment is taken from the raw project line,
                                        ' between its last two dots. For example,
                                        ' <EmbeddedResource Include="Form1.fr-FR.resx"> gives
                                        ' "fr-FR". A name with a single dot gives no earlier dot,
                                        ' so dotCn is -1 and the file is treated as neutral.
                                        Dim dotExt As Integer = nextLine.LastIndexOf("."c)
                                        Dim dotCn As Integer = nextLine.LastIndexOf("."c, dotExt - 1)
                                        If dotCn > 0 Then
                                            ' (e.g., .fr-FR.resx)
                                            Dim possibleCultureName As String = nextLine.Substring(dotCn + 1, dotExt - (dotCn + 1))
                                            Try
                                                ' A segment that is not a culture name makes the
                                                ' constructor throw. The file is then treated as
                                                ' neutral and imported. A neutral file whose middle
                                                ' segment happens to be a valid culture name is
                                                ' skipped.
                                                cultureInfo = New CultureInfo(possibleCultureName)
                                            Catch
                                                ' Ignore errors, leaving the cultureinfo value set to nothing
                                            End Try
                                        End If
                                        ' Only import neutral form resources and other .resx files (i.e. those with no culture information in the filename)
                                        If cultureInfo Is Nothing Then
                                            ' Determine if the resx file is associated with a form (i.e. has an associated .vb or .cs file)
                                            Dim codeFilePath As String = Path.Combine(Path.GetDirectoryName(Path.Combine(projectFileInfo.Directory.FullName, value)), Path.GetFileNameWithoutExtension(value))
                                            ' A resource file counts as a form resource when a .vb
                                            ' or .cs file of the same name sits beside it. For
                                            ' example, Forms\Main.resx is checked against
                                            ' Forms\Main.vb and Forms\Main.cs. This switches
                                            ' ImportResourceFile to importing only ".Text"
                                            ' entries.
                                            Dim isFormResourceFile As Boolean = (File.Exists($"{codeFilePath}.vb") OrElse File.Exists($"{codeFilePath}.cs"))
                                            ImportResourceFile(baseStrings, New FileInfo(Path.GetFullPath(Path.Combine(projectFileInfo.Directory.FullName, value))), isFormResourceFile)
                                        End If
                                    End If
                            End Select
                        End If

                    ' Next line
                    End While

                ' Next Using
                End Using

            ' Next Using
            End Using

            ' Save all the strings
            If baseStrings.Any Then
                Call localizationEngine.SaveBaseStrings(baseStrings, productIds)
            End If

            ' Return count of imported strings
            Return baseStrings.Count

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import .NET

#Region "Import Reports"

    ''' <summary>
    ''' Imports a set of strings from the specified report file, associating the strings to the specified productIds.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="sourceFileInfo">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <returns>The count of the imported strings.</returns>
    Public Function ImportReport(localizationEngine As Localization.Engine,
                                 sourceFileInfo As FileInfo,
                                 productIds As Integer()) As Integer

        Try
            ' Validate parameters
            If sourceFileInfo Is Nothing Then
                Throw New ArgumentNullException(NameOf(sourceFileInfo))
            End If

            If Not sourceFileInfo.Exists() Then
                Throw New InvalidOperationException("The specified report file does not exist: " & sourceFileInfo.FullName)
            End If

            ' Cases where a generic import does not work due to (a) limited number of translatable values (b) programmatic setting of labels or other strings
            ' Report IDs are internal identifiers.  If we want to take advantage of localization then we need to take special care with report IDs to ensure
            ' scripts and e-mails work with translated Report IDs.  For now, we will simply skip import of these values.
            ' We also need to worry about strings that get programmtically set in code for which we should exclude the string in the event the name matches.
            Dim baseStrings As New HashSet(Of String)

            ' This set grows while the report is read: the Caption of an lbl1Exclusions control
            ' adds its names. Those names only exclude controls that appear after that control in
            ' the file.
            Dim excludedControlNames As New HashSet(Of String) From {
                    "lblReportID",
                    "lbl2StrExclusion",
                    "lbl3VBExclusion",
                    "R1C1_FLD_Text",
                    "R1C2_FLD_Text",
                    "R1C3_FLD_Text",
                    "R2C1_FLD_Text",
                    "R2C2_FLD_Text",
                    "R2C3_FLD_Text",
                    "R3C1_FLD_Text",
                    "R3C2_FLD_Text",
                    "R3C3_FLD_Text",
                    "R1C1_LBL_Text",
                    "R2C1_LBL_Text",
                    "R3C1_LBL_Text",
                    "R1C2_LBL_Text",
                    "R3C2_LBL_Text",
                    "R1C3_LBL_Text",
                    "R2C3_LBL_Text",
                    "R3C3_LBL_Text",
                    "R2C2_LBL_Text",
                    "txtFooterCenter",
                    "txtFooterRight",
                    "txtFooterLeft"
                    }

            Dim key As String = String.Empty
            Dim value As String = String.Empty

            ' Tracks whether the current line is within a control block or not.  This is used to relax
            ' string controls vs. form controls - forms must be within a form block whereas strings can 
            ' exist natively (e.g. caption) or within form blocks (e.g. text).
            Dim withinControlBlock As Boolean

            Using stream As IO.FileStream = sourceFileInfo.OpenRead()
                Using streamReader As StreamReader = New StreamReader(stream)

                    While Not streamReader.EndOfStream

                        Dim nextLine As String = streamReader.ReadLine()

                        If Not String.IsNullOrWhiteSpace(nextLine) Then

                            ' Handle <Script> block code
                            If nextLine.Contains("<Script>") Then
                                ' ImportVBCode reads from the same reader up to the closing script
                                ' tag. The report loop then continues after the script block, and
                                ' the line holding the opening tag is not scanned itself.
                                Call ImportVBCode(baseStrings, streamReader)

                            Else

                                Select Case True

                                    ' Handle control-type agnostic key/value pairs
                                    Case nextLine.Contains("UserData=")
                                        If GetKeyValuePairFromString(nextLine, key, value, "=") AndAlso
                                                key.Trim = "UserData" AndAlso
                                                IsQuoted(value) Then
                                            value = WebUtility.HtmlDecode(RemoveQuotes(value))
                                            ' UserData in this context contains both Description and SearchKeywords in the format Description={0}\tSearchKeywords={1}
                                            Dim components As String() = Split(value, vbTab)
                                            If components.Any Then
                                                ' The limit of 2 keeps any "=" inside the
                                                ' description. For example, "Description=a=b" gives
                                                ' "Description" and "a=b".
                                                Dim descriptionInfo As String() = Split(components.First, "=", 2) ' Splits the first key/value pair into just two values
                                                If descriptionInfo.Length > 0 AndAlso descriptionInfo.First = "Description" Then
                                                    ' Simply reuse the value variable since we are over writing it anyway
                                                    value = descriptionInfo.Last
                                                    If Not baseStrings.Contains(value) AndAlso IsTranslatable(value) Then
                                                        baseStrings.Add(value)
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case nextLine.Contains("DocumentName=")
                                        If GetKeyValuePairFromString(nextLine, key, value, "=") AndAlso
                                                key.Trim = "DocumentName" AndAlso
                                                IsQuoted(value) Then
                                            value = WebUtility.HtmlDecode(RemoveQuotes(value))
                                            ' A value is added only once and only when
                                            ' IsTranslatable accepts it.
                                            If Not baseStrings.Contains(value) AndAlso IsTranslatable(value) Then
                                                baseStrings.Add(value)
                                            End If
                                        End If

                                    ' Handle the <Control> Tag - within Section Tag (i.e. THIS IS A CONTROL)
                                    Case nextLine.Contains("<Control")
                                        ' Select Case True takes only the first matching case. A
                                        ' line holding both "<Control" and "Name=" therefore only
                                        ' opens the block. The control's Name has to come on a
                                        ' later line to be checked.
                                        withinControlBlock = True

                                    Case nextLine.Contains("</Control>")
                                        withinControlBlock = False

                                    Case withinControlBlock AndAlso nextLine.Contains("Name=")
                                        If GetKeyValuePairFromString(nextLine.Trim, key, value, "=") AndAlso
                                                key.Trim.Equals("Name") AndAlso
                                                IsQuoted(value) Then
                                            ' Session text needs to be handled differently
                                            value = RemoveQuotes(value).Trim
                                            Select Case True
                                                Case value = "lblPreferences"
                                                    ' Localization strings are stored as delimited strings (by design); therefore, we parse through and look for translatable values.
                                                    While Not streamReader.EndOfStream AndAlso Not nextLine.Contains("</Control>")
                                                        nextLine = streamReader.ReadLine()
                                                        If nextLine.Contains("Caption=") Then
                                                            If Not GetKeyValuePairFromString(nextLine, key, value, "=") OrElse
                                                                  Not key.Trim = "Caption" OrElse
                                                                  Not IsQuoted(value) Then
                                                                Exit While
                                                            End If
                                                            value = WebUtility.HtmlDecode(RemoveQuotes(value))
                                                            ImportReportPreferences(baseStrings, value)
                                                            Exit While
                                                        End If
                                                    End While
                                                    withinControlBlock = False

                                                Case value = "lbl1Exclusions"
                                                    ' Exclusions need to be split on single tab (\t) and then parsed.
                                                    While Not streamReader.EndOfStream AndAlso Not nextLine.Contains("</Control>")
                                                        nextLine = streamReader.ReadLine()
                                                        If nextLine.Contains("Caption=") Then
                                                            If Not GetKeyValuePairFromString(nextLine, key, value, "=") OrElse
                                                                    Not key.Trim = "Caption" OrElse
                                                                    Not IsQuoted(value) Then
                                                                Exit While
                                                            End If
                                                            value = WebUtility.HtmlDecode(RemoveQuotes(value))
                                                            ' The caption holds control names separated by tabs,
                                                            ' for example "txtA" & vbTab & "txtB".
                                                            Dim exclusionItems As String() = Split(value, vbTab)
                                                            For Each exclusionItem As String In exclusionItems
                                                                If Not String.IsNullOrWhiteSpace(exclusionItem) AndAlso
                                                                        Not excludedControlNames.Contains(exclusionItem) Then
                                                                    excludedControlNames.Add(exclusionItem)
                                                                End If
                                                            Next
                                                            Exit While
                                                        End If
                                                    End While
                                                    withinControlBlock = False

                                                ' Do not import certain strings (specifically, do not import the strings to be overwritten)
                                                Case excludedControlNames.Contains(value)
                                                    ' Lines are consumed up to the control's closing
                                                    ' tag. The Caption and Text of an excluded control
                                                    ' therefore never reach the string case below.
                                                    While Not streamReader.EndOfStream AndAlso Not nextLine.Contains("</Control>")
                                                        nextLine = streamReader.ReadLine()
                                                    End While
                                                    withinControlBlock = False

                                            End Select
                                        End If

                                    ' Handle string-based control (captions, text, etc.)
                                    Case withinControlBlock AndAlso
                                            (nextLine.Contains("Caption=") OrElse
                                            nextLine.Contains("Text=")) AndAlso
                                            GetKeyValuePairFromString(nextLine, key, value, "=")
                                        ' Keys must match exactly after trimming. For example,
                                        ' "ToolTipText=" contains "Text=" but is not imported.
                                        Select Case key.Trim
                                            Case "Caption", "Text"
                                                If IsQuoted(value) Then
                                                    value = WebUtility.HtmlDecode(RemoveQuotes(value))
                                                    If Not baseStrings.Contains(value) AndAlso IsTranslatable(value) Then
                                                        baseStrings.Add(value)
                                                    End If
                                                End If
                                        End Select

                                End Select

                            End If

                        End If

                        ' Next line
                    End While

                ' Next Using
                End Using
            ' Next Using
            End Using

            ' Save all the strings
            If baseStrings.Any Then
                Call localizationEngine.SaveBaseStrings(baseStrings, productIds)
            End If

            ' Return count of imported strings
            Return baseStrings.Count

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Imports the report preferences from the delimited results of the lblPreferences Caption property.
    ''' </summary>
    ''' <param name="baseStrings"></param>
    ''' <param name="preferences"></param>
    ''' <remarks>The original delimited string is modified as a result of this operation.  If any values are localized,
    ''' the key is put back into its original location and the localized value is saved in a collection with the base string.</remarks>
    Private Sub ImportReportPreferences(baseStrings As HashSet(Of String), preferences As String)

        Try
            ' Preference definition: -- field, title, listvalue1-listcount, listvalue2, isTrueDate, numchars, label
            ' Wherein each field, title, etc is separated by the delimiter |; fields in turn are separated by the delimiter ~...
            Dim zoneContainer As String() = Split(preferences, "~")
            For zcCount = LBound(zoneContainer) To UBound(zoneContainer)
                Dim fieldContainer As String() = Split(zoneContainer(zcCount), "|")
                For fcCount = LBound(fieldContainer) To UBound(fieldContainer)
                    Select Case fcCount
                        ' Mark base values for import
                        Case 1, 4, 5 ' Title, Label Value, Label
                            If Not baseStrings.Contains(fieldContainer(fcCount)) AndAlso IsTranslatable(fieldContainer(fcCount)) Then
                                baseStrings.Add(fieldContainer(fcCount))
                            End If

                        ' Mark base values for import if they are not numeric (i.e. not UseLabelValue)
                        Case 2 ' Field
                            If Not IsNumeric(fieldContainer(fcCount)) AndAlso Not baseStrings.Contains(fieldContainer(fcCount)) AndAlso IsTranslatable(fieldContainer(fcCount)) Then
                                baseStrings.Add(fieldContainer(fcCount))
                            End If

                        Case 6 ' Preferences
                            ' Handle special case preferences (i.e. @Ranges)
                            ImportReportListPreference(baseStrings, fieldContainer(fcCount))

                    End Select
                Next fcCount
                ' Reset the field container value back to normal
                zoneContainer(zcCount) = Join(fieldContainer, "|")
            Next zcCount
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Imports the @ list preference from the delimited results of the lblPreferences Caption property.
    ''' </summary>
    ''' <param name="baseStrings"></param>
    ''' <param name="listPrefernce"></param>
    ''' <remarks></remarks>
    Private Sub ImportReportListPreference(baseStrings As HashSet(Of String), listPrefernce As String)

        Try
            ' @ preferences are just a list of values that should just be marked for import to handle special formatting situations
            Dim prefix As String() = Split(listPrefernce, "@")
            For pCount = LBound(prefix) To UBound(prefix)
                ' Data is translateable value:delimited options
                Dim prefList As String() = Split(prefix(pCount), ":")
                If Not baseStrings.Contains(prefList.First) AndAlso IsTranslatable(prefList.First) Then
                    baseStrings.Add(prefList.First)
                End If
            Next pCount

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region ' Import Reports

#Region "Import Resource Files (.resx)"

    ''' <summary>
    ''' Imports resource strings from the specified .resx file optionally treating any strings named with a '.Text' extension as having 
    ''' text (vs. caption) values.
    ''' </summary>
    ''' <param name="baseStrings"></param>
    ''' <param name="sourceFileInfo"></param>
    ''' <param name="isFormResourceFile"></param>
    ''' <remarks>All strings with a value type name beginning with 'System.String' are treated as either caption or text values depending
    ''' if the string name is ending with '.Text' -- if the string name ends with the '.Text' extension and the isFormResourceFile
    ''' paramter is true.  All other strings are treated as caption values.</remarks>
    Public Sub ImportResourceFile(baseStrings As HashSet(Of String), sourceFileInfo As FileInfo, isFormResourceFile As Boolean)

        Try
            Dim typeResolutionService As ITypeResolutionService = Nothing
            ' REF: https://www.codeproject.com/Articles/5223642/Importing-and-Exporting-RESX-Files-in-VB-NET
            Using stream As IO.FileStream = sourceFileInfo.OpenRead()
                Using resourceReader As New ResXResourceReader(stream)
                    ' To properly handle serialized values (e.g. ImageStreams), enable the UseXDataNodes
                    resourceReader.UseResXDataNodes = True
                    Dim resourceEnumerator As IDictionaryEnumerator = resourceReader.GetEnumerator()
                    While resourceEnumerator.MoveNext()
                        Dim entry As DictionaryEntry = resourceEnumerator.Current
                        Dim resXDataNode As ResXDataNode = entry.Value
                        ' Get the name of the object type
                        Dim typeName As String = resXDataNode.GetValueTypeName(typeResolutionService)
                        Select Case True
                            ' In a resource file that is not a form, every string-typed entry is
                            ' imported. In a form resource file, only entries whose name ends in
                            ' ".Text" are imported. For example, "Button1.Text" is taken and
                            ' "Button1.Name" is not. Entries ending in ".Text" are taken in either
                            ' kind of file, whatever their type.
                            Case (typeName.StartsWith("System.String") AndAlso
                                Not isFormResourceFile) OrElse
                                 resXDataNode.Name.EndsWith(".Text") ' Treat text no matter if this is a form or not
                                ' For entries ending in ".Text" that are not strings, the stored
                                ' text is whatever ToString returns.
                                Dim resource As String = resXDataNode.GetValue(typeResolutionService).ToString()
                                If Not baseStrings.Contains(resource) AndAlso IsTranslatable(resource) Then
                                    baseStrings.Add(resource)
                                End If
                        End Select

                    End While
                End Using
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region ' Import Resource Files (.resx)'

#Region "Import Resource JSON"

    ' Manage both Product Messages and Exceptions JSON Resource Files here
    Public Function ImportResource(localizationEngine As Localization.Engine,
                                   importFileInfo As FileInfo,
                                   overwrite As Boolean) As Integer

        Try
            ' Required format is UTF-8 NO BOM encoding support - otherwise, BOM ends up in the data stream of the root element
            ' Use the following file descriptors to determine the UTF type (description of format effects): https://stackoverflow.com/questions/33410816/result-of-gfileinout-i

            ' First-level parse is the locale id, second-level is the unique key (e.g. ExceptionReader.XX.1000) and value pair data is the dictionary
            Dim jsonMap As New Dictionary(Of String, String)

            ' Read from the file (UTF7 - no encoding is completely accounted for by default)
            Using stream As FileStream = importFileInfo.OpenRead()
                ' A StreamReader without an explicit encoding reads UTF-8 and detects a byte order
                ' mark.
                Using streamReader As StreamReader = New StreamReader(stream)
                    Dim jsonText As String = streamReader.ReadToEnd
                    ' The top level groups entries by locale. The second level holds entries keyed
                    ' by message id, each with "tag" and "defaultMessage". Invalid JSON makes
                    ' Parse throw.
                    For Each prodResources As KeyValuePair(Of String, JToken) In JObject.Parse(jsonText)
                        ' {
                        '   "XX.1000": {
                        '     "tag": "ExceptionReader.XX.1610",
                        '     "defaultMessage": "Exception message {0}"
                        '   },
                        ' }
                        For Each resEntry As KeyValuePair(Of String, JToken) In JObject.Parse(prodResources.Value.ToString)
                            Dim key As String = String.Empty
                            Dim value As String = String.Empty
                            ' Each entry is parsed again as an object, so an entry whose value is
                            ' not a JSON object throws. When "tag" or "defaultMessage" is missing,
                            ' the entry is skipped.
                            For Each kvPair As KeyValuePair(Of String, JToken) In JObject.Parse(resEntry.Value.ToString)
                                Select Case kvPair.Key
                                    Case "tag"
                                        key = kvPair.Value.ToString()
                                    Case "defaultMessage"
                                        value = kvPair.Value.ToString()
                                End Select
                            Next
                            If Not String.IsNullOrWhiteSpace(key) AndAlso Not String.IsNullOrWhiteSpace(value) Then
                                ' Tags must be unique across the whole file. Dictionary.Add throws
                                ' on a duplicate, and the import stops before anything is saved.
                                jsonMap.Add(key, value)
                            End If
                        Next
                    Next
                ' Next Using
                End Using
            ' Next Using
            End Using

            If jsonMap.Any Then
                Call localizationEngine.SaveResourceStrings(jsonMap, overwrite)
            End If

            Return jsonMap.Count

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import Resource JSON

#Region "Import JSON"

    ''' <summary>
    ''' Imports JSON localization files for WEB applications and other scenarios.  The name of the file must 
    ''' adhere to the specific format: {local-id}-{file-name}.json where {file-name} has no - or _ language 
    ''' local designations, and where {local-name] is the legally recognized name of a local recognized
    ''' through the CutlureInfo classes (e.g. en, en-us, de, de-de, zh-cht, zh-chs, etc).  Only the first, and
    ''' any other valid Json files are read.
    ''' </summary>
    ''' <param name="localizationEngine"></param>
    ''' <param name="importFileInfo"></param>
    ''' <param name="sourceId"></param>
    ''' <param name="productIds"></param>
    ''' <returns></returns>
    ''' <exception cref="InvalidOperationException"></exception>
    Public Function ImportJson(localizationEngine As Localization.Engine,
                               importFileInfo As FileInfo,
                               sourceId As Integer,
                               productIds As Integer(),
                               overwrite As Boolean) As Integer

        Try

            ' Determine the target locale and name (ensures the culture is registered and load it)
            Dim destinationCultureInfo As CultureInfo = Common.GetCultureFromJsonFileName(importFileInfo.Name)
            Dim localeInfo As CultureInfo = Common.GetCultureFromJsonFileNameCulture(destinationCultureInfo.Name)

            ' Only a culture named exactly "en" is read as the base file of English strings. Every
            ' other culture, including a specific English one, is imported as translations of an
            ' English base file.
            Select Case localeInfo.Name
                Case "en"
                    ' Determine the base strings
                    Dim baseStrings As New HashSet(Of String)

                    ' Read from the file (UTF7 - no encoding is completely accounted for by default)
                    Using stream As FileStream = importFileInfo.OpenRead()
                        Using streamReader As StreamReader = New StreamReader(stream)
                            Dim jSonText As String = streamReader.ReadToEnd
                            For Each prodResources As KeyValuePair(Of String, JToken) In JObject.Parse(jSonText)
                                ' Only the values are kept as base strings; the JSON keys are
                                ' dropped. A nested object or array value would be stored as its
                                ' JSON text.
                                Dim value As String = prodResources.Value.ToString
                                If Not baseStrings.Contains(value) Then
                                    baseStrings.Add(value)
                                End If
                            ' Next
                            Next
                        ' Next Using
                        End Using
                    ' Next Using
                    End Using

                    If baseStrings.Any Then
                        Call localizationEngine.SaveBaseStrings(baseStrings, productIds)
                    End If

                    Return baseStrings.Count

                Case Else

                    ' Determine the base StringKey:BaseString Map for the file we are importing
                    Dim baseFileInfo As New FileInfo(Path.Combine(importFileInfo.DirectoryName, Replace(importFileInfo.Name, destinationCultureInfo.Name & "-", "en-")))
                    If Not baseFileInfo.Exists Then
                        Dim files As FileInfo() = baseFileInfo.Directory.GetFiles("en*.json")
                        If files.Any Then
                            baseFileInfo = files.First
                        Else
                            ' The fallback keeps only the folder and builds "en" plus the rest of the
                            ' import file name after its culture name. For example, "fr-FR-app.json"
                            ' again becomes "en-app.json", and the import fails if that file does not
                            ' exist.
                            baseFileInfo = New FileInfo(Path.Combine(baseFileInfo.DirectoryName, $"en{importFileInfo.Name.Substring(destinationCultureInfo.Name.Length)}"))
                        End If
                        If Not baseFileInfo.Exists Then
                            Throw New InvalidOperationException($"The file containing the base Set Of strings does Not exist: {baseFileInfo.FullName}")
                        End If
                    End If
                    Dim baseFileJsonMap As Dictionary(Of String, String) = MapJson(baseFileInfo)

                    ' The strings should already exist in the database but we need to save them again to ensure the Language DLL export works since strings must
                    ' be associated with the selected source - plus we need to associate the strings with the intended product (which may have no strings yet)
                    Dim localizedStrings As New List(Of TranslatedString)
                    Dim localizedStringCount As Integer

                    ' Read from the file (UTF7 - no encoding is completely accounted for by default)
                    Using stream As FileStream = importFileInfo.OpenRead()
                        Using streamReader As StreamReader = New StreamReader(stream)
                            Dim jSonText As String = streamReader.ReadToEnd
                            For Each prodResources As KeyValuePair(Of String, JToken) In JObject.Parse(jSonText)
                                ' Keys missing from the English file are skipped without error.
                                ' Each translation is stored against the English text of the same
                                ' key, not against the JSON key.
                                If baseFileJsonMap.ContainsKey(prodResources.Key) Then
                                    localizedStrings.Add(New TranslatedString(baseFileJsonMap(prodResources.Key), localeInfo.LCID, prodResources.Value.ToString))
                                    localizedStringCount += 1
                                End If
                            ' Next
                            Next
                        ' Next Using
                        End Using
                    ' Next Using
                    End Using

                    ' Save the translated strings
                    Call localizationEngine.SaveLocalizedStrings(localizedStrings, sourceId, productIds, overwrite)

                    ' The count is the number of keys matched in the English file. The save still
                    ' runs when nothing matched.
                    Return localizedStringCount

            End Select

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Reads the specified base JSON file mapping the key to the string value.
    ''' </summary>
    ''' <param name="baseFileInfo">The path to the base JSON file (English).</param>
    ''' <returns></returns>
    Public Function MapJson(baseFileInfo As FileInfo) As Dictionary(Of String, String)

        Try
            Dim jsonMap As New Dictionary(Of String, String)

            ' Read from the file (UTF7 - no encoding is completely accounted for by default)
            Using stream As FileStream = baseFileInfo.OpenRead()
                Using streamReader As StreamReader = New StreamReader(stream)
                    Dim jSonText As String = streamReader.ReadToEnd
                    For Each prodResources As KeyValuePair(Of String, JToken) In JObject.Parse(jSonText)
                        ' Values that are not strings are stored as their JSON text.
                        jsonMap.Add(prodResources.Key, prodResources.Value.ToString)
                    Next
                ' Next Using
                End Using
            ' Next Using
            End Using

            Return jsonMap

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import JSON

#Region "Import VB6 Files and Code"

    ''' <summary>
    ''' Imports the strings of the header and the code of the specified VB6 form, control, module or class file.
    ''' </summary>
    ''' <param name="baseStrings">Required.</param>
    ''' <param name="sourceFileInfo">Required.</param>
    Private Sub ImportVB6File(baseStrings As HashSet(Of String), sourceFileInfo As FileInfo)

        Try
            Using stream As FileStream = sourceFileInfo.OpenRead()
                Using streamReader As StreamReader = New StreamReader(stream, Text.Encoding.Default)
                    ' The header scan and the code scan share one reader, so the order matters.
                    ' The header scan returns just after the "Attribute VB_Name =" line, and the
                    ' code scan starts from there. If a file has no VB_Name line, the header scan
                    ' reads to the end and no code strings are imported.
                    ImportVB6Header(baseStrings, streamReader)
                    ImportVBCode(baseStrings, streamReader)
                ' Next Using
                End Using
            ' Next Using
            End Using

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Imports the caption and tooltip strings of the VB6 file header, stopping at the VB_Name attribute.
    ''' </summary>
    ''' <param name="baseStrings">Required.</param>
    ''' <param name="streamReader">Required.</param>
    Private Sub ImportVB6Header(baseStrings As HashSet(Of String), streamReader As StreamReader)

        Try
            Dim key As String = String.Empty
            Dim value As String = String.Empty

            While Not streamReader.EndOfStream

                Dim nextLine As String = streamReader.ReadLine()

                If Not String.IsNullOrWhiteSpace(nextLine) Then
                    nextLine = nextLine.Trim

                    ' The header ends with the name attribute
                    If nextLine.StartsWith("Attribute VB_Name =") Then
                        Return
                    End If

                    If GetKeyValuePairFromString(nextLine, key, value, "="c) Then
                        Select Case True
                            ' Any key containing Caption or ToolTipText is imported, for example
                            ' Caption = "OK", but keys containing CaptionMargins are not. The
                            ' value must be quoted.
                            Case key.Contains("Caption"), key.Contains("ToolTipText")
                                If Not key.Contains("CaptionMargins") AndAlso IsQuoted(value) Then
                                    value = RemoveQuotes(value)
                                    If Not baseStrings.Contains(value) AndAlso IsTranslatable(value) Then
                                        baseStrings.Add(value)
                                    End If
                                End If
                        End Select
                    End If
                End If

            ' Next line
            End While

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Imports the string literals of VB code, honoring the VBLM directives, until the end of the stream or a closing script tag.
    ''' </summary>
    ''' <param name="baseStrings">Required.</param>
    ''' <param name="streamReader">Required.</param>
    Private Sub ImportVBCode(baseStrings As HashSet(Of String), streamReader As StreamReader)

        Try
            ' Import is switched off by 'VBLM OFF until the end of the current procedure, and by 'VBLM OFF! until 'VBLM ON
            Dim importEnabled As Boolean = True
            Dim importEnabledGlobally As Boolean = True

            While Not streamReader.EndOfStream

                Dim nextLine As String = streamReader.ReadLine()

                If Not String.IsNullOrWhiteSpace(nextLine) Then

                    ' The first apostrophe on the line is treated as the start of a comment. A
                    ' keyword found after it is ignored in the checks below.
                    Dim commentIndex As Integer = nextLine.IndexOf("'")

                    ' Order matters among these cases. "'VBLM GET=" must be tested before "'VBLM
                    ' GET", "'VBLM SKIP=" before "'VBLM SKIP", and "'VBLM OFF!" before "'VBLM
                    ' OFF", because each shorter marker is contained in the longer one. Any line
                    ' that matches an earlier case is never scanned for strings. That includes
                    ' procedure header lines, even while import is on.
                    Select Case True
                        ' In a report, the script block ends at the closing tag and control
                        ' returns to the report loop. In a VB6 file, there is no closing tag, so
                        ' the scan runs to the end of the file.
                        Case nextLine.Contains("</Script>") AndAlso (commentIndex < 0 OrElse commentIndex > nextLine.IndexOf("</Script>"))
                            Exit While

                        ' Skip declarations, attributes and data markers
                        Case nextLine.Contains(" Declare ") AndAlso (commentIndex < 0 OrElse commentIndex > nextLine.IndexOf(" Declare "))

                        ' These cases have no body, so declaration, attribute and CDATA lines are
                        ' not scanned for strings.
                        Case nextLine.StartsWith("Attribute ") AndAlso (commentIndex < 0 OrElse commentIndex > nextLine.IndexOf("Attribute "))

                        Case nextLine.StartsWith("<![CDATA[") AndAlso (commentIndex < 0 OrElse commentIndex > nextLine.IndexOf("<![CDATA["))

                        Case nextLine.Contains("'VBLM GET=")
                            If importEnabled AndAlso importEnabledGlobally Then
                                ImportVB6Line(baseStrings, nextLine, Nothing, Nothing)
                            Else
                                ' While import is switched off, only the strings at the listed
                                ' positions are imported. While it is on, the same directive
                                ' imports every string on the line.
                                Dim getPatternSet As HashSet(Of Integer) = GetPattern(nextLine, "'VBLM GET=")
                                ImportVB6Line(baseStrings, nextLine, Nothing, getPatternSet)
                            End If

                        Case nextLine.Contains("'VBLM GET")
                            ' A bare 'VBLM GET imports every string on the line, whether or not
                            ' import is switched off.
                            ImportVB6Line(baseStrings, nextLine, Nothing, Nothing)

                        Case nextLine.Contains("'VBLM SKIP=")
                            If importEnabled AndAlso importEnabledGlobally Then
                                ' SKIP= only applies while import is on. While import is off,
                                ' nothing on the line is imported anyway.
                                Dim skipPattern As HashSet(Of Integer) = GetPattern(nextLine, "'VBLM SKIP=")
                                ImportVB6Line(baseStrings, nextLine, skipPattern, Nothing)
                            End If

                        ' This case has no body, so the whole line is left out.
                        Case nextLine.Contains("'VBLM SKIP")
                            ' Skip the whole line

                        Case nextLine.Contains("'VBLM ON")
                            ' 'VBLM ON clears both the per-procedure and the global switch.
                            importEnabled = True
                            importEnabledGlobally = True

                        Case nextLine.Contains("'VBLM OFF!")
                            importEnabledGlobally = False

                        Case nextLine.Contains("'VBLM OFF")
                            importEnabled = False

                        ' The end or start of a procedure switches the import back on
                        Case nextLine.StartsWith("End Function")
                            ' Reaching the end of a procedure clears only the per-procedure 'VBLM
                            ' OFF. A 'VBLM OFF! stays in force until 'VBLM ON. A keyword that
                            ' appears after the comment apostrophe does not count.
                            If Not importEnabled Then
                                Dim endIndex As Integer = nextLine.IndexOf("End Function")
                                If commentIndex < 0 OrElse commentIndex > endIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.StartsWith("End Sub")
                            If Not importEnabled Then
                                Dim endIndex As Integer = nextLine.IndexOf("End Sub")
                                If commentIndex < 0 OrElse commentIndex > endIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.StartsWith("End Property")
                            If Not importEnabled Then
                                Dim endIndex As Integer = nextLine.IndexOf("End Property")
                                If commentIndex < 0 OrElse commentIndex > endIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.StartsWith("End Class")
                            If Not importEnabled Then
                                Dim endIndex As Integer = nextLine.IndexOf("End Class")
                                If commentIndex < 0 OrElse commentIndex > endIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.Contains(" Sub ")
                            If Not importEnabled Then
                                Dim startIndex As Integer = nextLine.IndexOf(" Sub ")
                                If commentIndex < 0 OrElse commentIndex > startIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.Contains(" Function ")
                            If Not importEnabled Then
                                Dim startIndex As Integer = nextLine.IndexOf(" Function ")
                                If commentIndex < 0 OrElse commentIndex > startIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case nextLine.Contains(" Property ")
                            If Not importEnabled Then
                                Dim startIndex As Integer = nextLine.IndexOf(" Property ")
                                If commentIndex < 0 OrElse commentIndex > startIndex Then
                                    importEnabled = True
                                End If
                            End If

                        Case Else
                            If importEnabled AndAlso importEnabledGlobally Then
                                ImportVB6Line(baseStrings, nextLine, Nothing, Nothing)
                            End If

                    End Select

                End If

            ' Next line
            End While

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Imports the quoted strings of the specified line, optionally skipping or getting only the strings at the positions of the patterns.
    ''' </summary>
    ''' <param name="baseStrings">Required.</param>
    ''' <param name="line">Required.</param>
    ''' <param name="skipPattern">Optional. The 1-based positions of the strings to skip.</param>
    ''' <param name="getPattern">Optional. The 1-based positions of the only strings to get.</param>
    ''' <returns></returns>
    Private Function ImportVB6Line(baseStrings As HashSet(Of String),
                                   line As String,
                                   Optional skipPattern As HashSet(Of Integer) = Nothing,
                                   Optional getPattern As HashSet(Of Integer) = Nothing) As Integer

        Try
            Dim searchIndex As Integer
            Dim itemStart As Integer
            Dim itemEnd As Integer
            Dim stringCount As Integer
            Dim importCount As Integer

            ' Protect escaped quotes within strings
            line = line.Replace("""""", vbVerticalTab)

            ' Doubled quotes were replaced by a vertical tab above. This keeps "Say ""hi""" as one
            ' item instead of splitting it at the inner quotes. The loop ends only once
            ' searchIndex goes negative, so the call below has to move it forward on each pass.
            While searchIndex >= 0
                Dim searchStart As Integer = searchIndex
                Dim item As String = GetItemFromString(line, searchIndex, """", """", itemStart, itemEnd)
                If Not String.IsNullOrWhiteSpace(item) Then
                    item = item.Replace(vbVerticalTab, """")
                    ' Stop at a comment
                    Dim commentLocation As Integer = GetCommentDirectiveLocation(line, searchStart, itemStart, itemEnd)
                    ' Once a comment apostrophe comes before the next quoted item, the rest of the
                    ' line is ignored. Quoted text inside comments is never imported.
                    If commentLocation >= 0 AndAlso commentLocation < itemStart Then
                        Exit While
                    End If
                    ' Positions count only non-blank quoted items, starting at 1, so SKIP= and
                    ' GET= numbers refer to this count. For example, in MsgBox "A", , "B" 'VBLM
                    ' SKIP=2, "A" is imported and "B" is skipped.
                    stringCount += 1
                    ' When a position appears in both patterns, skipping wins over getting.
                    If skipPattern Is Nothing OrElse Not skipPattern.Contains(stringCount) Then
                        If getPattern Is Nothing OrElse getPattern.Contains(stringCount) Then
                            If Not baseStrings.Contains(item) AndAlso IsTranslatable(item) Then
                                baseStrings.Add(item)
                            End If
                        End If
                    End If
                End If
            End While

            Return importCount

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import VB6 Files and Code

#Region "Import LMX"

    Public Sub ImportLMX(localizationEngine As Localization.Engine,
                         importFileInfo As FileInfo,
                         localeId As Integer,
                         sourceId As Integer,
                         productId As Integer,
                         overwrite As Boolean)

        Call ImportLMX(localizationEngine, importFileInfo, localeId, sourceId, {productId}, overwrite)

    End Sub

    ''' <summary>
    ''' Imports a set of strings from the specified LMX file.
    ''' </summary>
    ''' <param name="localizationEngine">Required.</param>
    ''' <param name="importFileInfo">Required.</param>
    ''' <param name="sourceId">Required.</param>
    ''' <param name="productIds">Required.</param>
    ''' <param name="overwrite">Optional.</param>
    Public Sub ImportLMX(localizationEngine As Localization.Engine,
                         importFileInfo As FileInfo,
                         localeId As Integer,
                         sourceId As Integer,
                         productIds As Integer(),
                         overwrite As Boolean)

        Try
            ' Validate Culture
            If localeId = Nothing Then
                ' Nothing for an Integer is 0, so this rejects only a zero locale id. An unknown
                ' nonzero id fails in the CultureInfo constructor below.
                Throw New ArgumentOutOfRangeException(NameOf(localeId))
            End If

            ' Create Selected Lanugage culture for importing the strings
            Dim localizedCultureInfo As CultureInfo = New CultureInfo(localeId)

            ' Load all translatedstrings
            Dim localizedStrings As New List(Of TranslatedString)

            ' Result is in notes (DBCS/SBCS) using line feeds (ALL)
            '   Source file encoding is 850 as shown on "Options->Files->Encoding" tab in the NOTES/XP application
            Using sr As New StreamReader(importFileInfo.OpenRead(), Text.Encoding.GetEncoding(localizedCultureInfo.TextInfo.ANSICodePage))

                ' Continue to read until you reach end of file 
                Dim sourceLanguageKey As String = String.Empty
                Dim targetLanguageKey As String = String.Empty

                ' The file is decoded with the target culture's ANSI code page. The header ends at
                ' the first blank line, and unless it names both languages no entries are read,
                ' although an empty list is still saved.
                If ProcessLMXHeader(sr, sourceLanguageKey, targetLanguageKey) Then
                    ' The "=" is appended so that, for example, "EN" matches only lines starting
                    ' "EN=" and not "ENG=".
                    sourceLanguageKey &= "="
                    targetLanguageKey &= "="

                    While Not sr.EndOfStream
                        ' Name=Value
                        ' 0041 = 0041 Z
                        ' #DATA{'Brand Marketing Guidelines - US'
                        ' }

                        Dim sourceText As String = Nothing
                        Dim targetText As String = Nothing
                        Dim line As String

                        line = sr.ReadLine()
                        If Not String.IsNullOrWhiteSpace(line) Then
                            If line.StartsWith(sourceLanguageKey) Then
                                sourceText = Common.GetValueFromKeyValuePairString(line)

                                ' Every target-language line up to the next blank line adds a
                                ' translation of the same source text. Only the first source line
                                ' is used as the key.
                                While Not sr.EndOfStream
                                    line = sr.ReadLine()
                                    If String.IsNullOrWhiteSpace(line) Then
                                        ' Source text defined only as the first line - no multi-line support.  To support multiline, change the Do Until Loop ending
                                        Exit While
                                    Else
                                        If line.StartsWith(targetLanguageKey) Then
                                            targetText = Common.GetValueFromKeyValuePairString(line)

                                            ' Save the translated string
                                            If Not String.IsNullOrWhiteSpace(sourceText) AndAlso Not String.IsNullOrWhiteSpace(targetText) Then
                                                ' The locale comes from the parameter, not from the
                                                ' TransLanguage named in the header.
                                                localizedStrings.Add(New TranslatedString With {.LocaleID = localeId,
                                                                                                .Key = sourceText,
                                                                                                .Value = targetText})
                                            End If
                                        End If
                                    End If
                                End While

                            End If
                        End If

                    End While

                End If
            ' Next Using
            End Using

            ' Save the selected translated strings
            Call localizationEngine.SaveLocalizedStrings(localizedStrings, sourceId, productIds, overwrite)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets the SourceLanguage and TargetLanguage and Returns Result = Sourcelanguage IsNot Nothing AndAlso TargetLanguage IsNot Nothing AndAlso SourceLanguage.Length > 0 AndAlso TargetLanguage.Length > 0
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <param name="sourceLanguage">SourceLanguage Name</param>
    ''' <param name="targetLanguage">TranslatedLanguage Name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ProcessLMXHeader(stream As StreamReader,
                                      ByRef sourceLanguage As String,
                                      ByRef targetLanguage As String) As Boolean

        sourceLanguage = String.Empty
        targetLanguage = String.Empty

        While Not stream.EndOfStream
            Dim line As String = stream.ReadLine
            ' A blank first line leaves both names empty, so the header check fails.
            If String.IsNullOrWhiteSpace(line) Then
                Exit While
            Else
                Select Case True
                    Case line.StartsWith("SourceLanguage=")
                        sourceLanguage = Common.GetValueFromKeyValuePairString(line)
                    Case line.StartsWith("TransLanguage=")
                        targetLanguage = Common.GetValueFromKeyValuePairString(line)
                End Select
            End If
        End While

        Return (Not String.IsNullOrWhiteSpace(sourceLanguage) AndAlso
                Not String.IsNullOrWhiteSpace(targetLanguage))

    End Function

    ''' <summary>
    ''' Gets (or sets the LCID for) the culture based on the passed name.
    ''' </summary>
    ''' <param name="cultureName">Required. The culture name to resolve (e.g., Zh.trs)</param>
    ''' <returns></returns>
    Private Function GetLCIDFromCultureName(cultureName As String) As Integer

        Try
            Dim localeCulture As CultureInfo

            ' Special case mapping from PowerBuilder format
            Select Case cultureName.ToLowerInvariant
                Case "zh.tra"
                    localeCulture = New CultureInfo("zh-cht")
                Case "zh.trs"
                    localeCulture = New CultureInfo("zh-chs")
                Case Else
                    localeCulture = New CultureInfo(cultureName)
            End Select

            Return localeCulture.LCID

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region ' Import LMX

End Module
