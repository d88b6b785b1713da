Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Syncfusion.Licensing
Imports Syncfusion.XlsIO

Module Export


	''' <summary>
	''' Exports the entire contents of the specified product DB to the specified DB file.
	''' </summary>
	''' <param name="localizationEngine"></param>
	''' <param name="locales"></param>
	''' <param name="productIds"></param>
	''' <param name="sourceIds"></param>
	''' <param name="exportFile"></param>
	''' <returns></returns>
	Public Function ExportDB(ByVal localizationEngine As Engine, ByVal locales As List(Of CultureInfo), ByVal productIds() As Integer, ByVal sourceIds() As Integer, ByVal exportFile As String)
		Try
			Dim le As New Engine(exportFile)
			' The result is the growth of the target's total. For example, 100 before and 130
			' after returns 30.
			Dim initialExportCount = le.GetLocalizedStringCount()
			' Base strings for all products are saved once, before any localized strings are
			' written.
			le.SaveBaseStrings(localizationEngine.GetBaseStrings(productIds).ToHashSet(), productIds)
			For Each culture In locales
				For Each product In productIds
					For Each src In sourceIds

						' Disable all sources, then enable the one we want to use.
						localizationEngine.Sources.DisableAll()
						' With only src enabled, the lookups below read from that source alone,
						' and the results are saved under that same src.
						localizationEngine.Sources.EnableSource(src)

						Dim baseStrings = localizationEngine.GetBaseDictionary({product})

						If Not localizationEngine.IsInitialized(culture) Then
							localizationEngine.Initialize(culture, {product}, True)
						End If

						Dim strings As New List(Of TranslatedString)
						For Each resourceString In baseStrings
							Dim locstring = localizationEngine.GetLocalizedString(resourceString.Key, culture)
							' A result equal to the key means no translation exists, so it is not
							' saved.
							If String.IsNullOrWhiteSpace(locstring) OrElse locstring = resourceString.Key Then Continue For
							strings.Add(New TranslatedString(resourceString.Key, culture.LCID, locstring))
						Next
						le.SaveLocalizedStrings(strings, src, {product})
					Next src
				Next product
			Next
			Dim newStrings = le.GetLocalizedStringCount
			Return newStrings - initialExportCount
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Exports the specified languages to the specified Excel file.
	''' </summary>
	''' <param name="localizationEngine">The localization engine to use.</param>
	''' <param name="locales">The list of locales to be exported.</param>
	''' <param name="productIds"></param>
	''' <param name="exportFile">The filename to save to.</param>
	''' <param name="untranslatedOnly">Indicates whether to export only un-translated settings.</param>
	''' <returns>The total number of resource strings exported.</returns>
	Public Function ExportExcel(ByVal localizationEngine As Engine, ByVal locales As List(Of CultureInfo), ByVal productIds() As Integer, ByVal exportFile As String, ByVal untranslatedOnly As Boolean) As Integer
		Try
			Dim exportedStringCount As Integer
			' The license must be registered before the ExcelEngine is created.
			SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")
			Using excelEngine As New ExcelEngine
				Dim englishCulture As New CultureInfo("en")
				Dim resourceStrings As Dictionary(Of String, Integer) = localizationEngine.GetBaseDictionary(productIds)

				' Get a list of all embedded resource strings so that we could replace them if necessary.
				Dim allResources = localizationEngine.GetResourceStrings()

				Dim workbook As IWorkbook = excelEngine.Excel.Workbooks.Create(locales.Count)
				workbook.Version = ExcelVersion.Excel2016

				For Each locale In locales
					Dim localeName = locale.Name

					' Setup the sheet and column headings
					workbook.Worksheets(locales.IndexOf(locale)).Name = localeName
					' Each locale gets its own sheet, created above in list order and renamed here
					' to the culture name.
					Dim sheet As IWorksheet = workbook.Worksheets(localeName)

					' Add Header Row and Freeze Panes
					Dim hrow As Integer = 1

					If Not localizationEngine.IsInitialized(locale) Then
						localizationEngine.Initialize(locale, productIds, True, False)
					End If

					sheet.SetText(hrow, 1, "id")
					sheet.SetText(hrow, 2, String.Format("{0} [{1}]", englishCulture.DisplayName, englishCulture.Name))
					sheet.SetText(hrow, 3, String.Format("{0} [{1}]", locale.DisplayName, locale.Name))
					sheet.Range(hrow, 1, hrow, 3).CellStyle.Font.Bold = True
					sheet.Range(hrow, 1, hrow, 3).CellStyle.Color = Drawing.Color.LightSlateGray
					sheet.Range(hrow, 1, hrow, 3).CellStyle.Locked = True
					sheet.Range(hrow, 2, hrow, 3).ColumnWidth = 80
					' Freezing at row 2, column 3 keeps the header row and the id and English
					' columns in view while scrolling.
					sheet.Range(hrow + 1, 3).FreezePanes()

					For Each res In resourceStrings

						' Determine whether this string has been translated yet.
						Dim localizedString = localizationEngine.GetLocalizedString(res.Key, locale)
						' GetLocalizedString returns the key itself when there is no translation.
						Dim isUntranslated = localizedString = res.Key

						' Only advance the row index and export the row if it passes the filter condition below.
						If untranslatedOnly AndAlso Not isUntranslated Then
							Continue For
						End If

						' This resource string needs to be exported; advance the row index.
						hrow += 1

						sheet.SetText(hrow, 1, CStr(res.Value))
						' Only the English column shows the text with embedded resources replaced.
						' The id and the translation lookup use the raw key.
						sheet.SetText(hrow, 2, Engine.ReplaceEmbeddedResources(res.Key, allResources))
						' Untranslated cells are left blank for the translator to fill in.
						sheet.SetText(hrow, 3, If(isUntranslated, String.Empty, localizedString))
					Next

					' Row 1 is the header, so 40 exported strings leave hrow at 41 and add 40 to
					' the total.
					exportedStringCount += hrow - 1

					' A sheet with no exported rows is left unprotected.
					If hrow > 1 Then
						sheet.Range(2, 1, hrow, 2).CellStyle.Color = Drawing.Color.LightGray
						' Only the translation column is unlocked, so once the sheet is protected,
						' translators can edit column 3 and nothing else.
						sheet.Range(2, 3, hrow, 3).CellStyle.Locked = False
						sheet.Protect("SHEET-PROTECTION-PASSWORD")
					End If
				Next

				' Saving the Workbook as an Excel file .xlsx
				workbook.SaveAs(exportFile)
				Return exportedStringCount
			End Using
		Catch ex As Exception
			Throw
		End Try
	End Function

	''' <summary>
	''' Exports all the projects within a Visual Studio solution to the specified target cultures.
	''' </summary>
	''' <param name="solutionFileInfo">The full filename (and path) of the solution file.</param>
	''' <param name="targetCultures">The list of target cultures to export.</param>
	Public Function ExportNETSolution(ByVal localizationEngine As Engine, ByVal solutionFileInfo As FileInfo, ByVal targetCultures As List(Of CultureInfo)) As Integer

		Try
			If (solutionFileInfo Is Nothing) Then Throw New ArgumentNullException(NameOf(solutionFileInfo))
			If (Not solutionFileInfo.Exists()) Then Throw New InvalidOperationException("The specified solution file does not exist: " & solutionFileInfo.FullName)

			' Get the path to the solution file without the filename.
			Dim solutionDirectory As String = solutionFileInfo.Directory.FullName

			' Open the solution file and get the path to each project file.
			Using sourceFileStream = solutionFileInfo.OpenRead()
				Using sourceReader As New StreamReader(sourceFileStream)

					While Not sourceReader.EndOfStream

						Dim line = sourceReader.ReadLine()

						If (line.StartsWith("Project(")) Then

							' Note: The project line will look like the following:
							'
							'	Project("{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}") = "Replication", "Replication\Replication.vbproj", "{88789AC3-CE06-4B08-9838-64A73001D4BA}"
							'
							Dim projectLineParts = Split(line, """, """)
							' Splitting on "", "" gives three parts for a project line: the type
							' and name, the relative path, and the project GUID.
							If (projectLineParts.Length = 3) Then

								' Convert the relative path to the project file to an absolute path.
								Dim projectFilePath As String = Path.GetFullPath(Path.Combine(solutionFileInfo.DirectoryName, projectLineParts(1)))
								' Solution folders also appear as Project( lines, but their "path"
								' has no project extension, so they are skipped here.
								Select Case Path.GetExtension(projectFilePath).ToLowerInvariant()
									Case ".vbproj", ".csproj"

										' Found a Visual Basic .NET or C# project file, export the project.
										ExportNETSolution += ExportNETProject(localizationEngine, New FileInfo(projectFilePath), targetCultures)

									Case Else
										' Skip any other files; the solution file contains a bunch of stuff along with the projects.

								End Select
							End If

						End If

					End While

				End Using
			End Using

			' ExportNETSolution is the function's implicit return variable. It starts at 0 and
			' sums the counts of every exported project.
			Return ExportNETSolution

		Catch ex As Exception

			Throw
		End Try

	End Function

	''' <summary>
	''' Exports all the embedded resource files in the specified project to the specified cultures.
	''' </summary>
	''' <param name="projectFileInfo">The project file information.</param>
	''' <param name="targetCultures">The cultures to export.</param>
	''' <returns></returns>
	Public Function ExportNETProject(ByVal localizationEngine As Engine, ByVal projectFileInfo As FileInfo, ByVal targetCultures As List(Of CultureInfo)) As Integer

		Try
			If (projectFileInfo Is Nothing) Then Throw New ArgumentNullException(NameOf(projectFileInfo))
			If (Not projectFileInfo.Exists()) Then Throw New InvalidOperationException("The specified project file does not exist: " & projectFileInfo.FullName)

			' Open the project file and look for embedded resource files to extract.
			Using sourceFileStream = projectFileInfo.OpenRead()
				Using sourceReader As New StreamReader(sourceFileStream)

					While Not sourceReader.EndOfStream

						' Trimming lets indented tags match the StartsWith test below.
						Dim line = sourceReader.ReadLine().Trim()

						' Note: This code assumes that the project file is nicely formatted with each <EmbeddedResource> tag having the format
						'
						' 	<EmbeddedResource Include="Program_Help.resx" />
						'
						' where the Include path is relative to the project file and points to the "base" resource file for a form or set of non-translatable
						' strings, or has the format
						'
						'	<EmbeddedResource Include="Program_Help.fr.resx" />
						'
						' which is the localized version of that file including two-character ISO 639 language identifiers. If no language identifier is found
						' before the .resx extension, that file will be treated as a default resource file.
						'
						If (line.StartsWith("<EmbeddedResource Include=") AndAlso line.Contains(".resx""")) Then

							' 1) Treat the '<EmbeddedResource Include="Program_Help.resx"/>' line above as a single key=value pair [Include, resource filename].
							' 2) Call GetKeyValuePairFromString() to do the work of splitting it up into a key and a value, removing any unnecessary characters.

							Dim key As String = String.Empty
							Dim value As String = String.Empty

							' Call GetKeyValuePairFromString() to return the key and value.
							If (Common.GetKeyValuePairFromString(line, key, value, "="c)) Then

								' Remove any trailing '/' or '>' characters from the value field that might be left over from the tag.
								value = value.TrimEnd("/>".ToCharArray())

								' If there are quotation marks surrounding the value portion, remove them.
								' This is whether the value was modified above or not.
								If Common.IsQuoted(value) Then
									value = Common.RemoveQuotes(value)
								End If

								' Now that we have the path to the embedded resource file, extract the culture information from the filename.
								Dim resourceFileCulture As CultureInfo = Nothing
								' The culture code is taken from the whole trimmed line, not from
								' value. The last period is the one before "resx", and the one
								' before it opens the code: for Include="Program_Help.fr.resx" />
								' this gives "fr".
								Dim period1 = line.LastIndexOf("."c)
								Dim period2 = line.LastIndexOf("."c, period1 - 1)
								' For "Program_Help.resx" there is no earlier period, so period2
								' is -1 and the file counts as unlocalized.
								If (period2 > 0) Then
									Dim cultureCode = line.Substring(period2 + 1, period1 - (period2 + 1))
									Try
										' A name like "Program_Help.frmHelp.resx" throws here and
										' leaves the culture Nothing, so that file is still
										' treated as a base file and exported.
										resourceFileCulture = New CultureInfo(cultureCode)
									Catch
										' Whatever was between the two periods wasn't a valid culture code.
									End Try
								End If

								' Source like "Program_Help.frmHelp.resx" indicates an unlocalized L10N resource file.
								' We'll only export the embedded resource file if it has no culture code between the base filename
								' and the ".resx" extension.
								If (resourceFileCulture Is Nothing) Then

									' Convert the relative path to the embedded resource file to an absolute path.
									Dim resourceFilePath As String = Path.GetFullPath(Path.Combine(projectFileInfo.Directory.FullName, value))

									' Check if this resource file is form based or not, i.e. if there is a
									' .vb or .cs file with the same name as the resource file.
									Dim resXBasePath As String = Path.Combine(
											Path.GetDirectoryName(resourceFilePath),
											Path.GetFileNameWithoutExtension(resourceFilePath))

									' A sibling .vb or .cs file marks a form resource file, which
									' limits which entries ExportResourceFile writes.
									Dim isFormResourceFile = (File.Exists(resXBasePath & ".vb") OrElse
											File.Exists(resXBasePath & ".cs"))

									' Found an eligible resource file, export it.
									For Each targetCulture In targetCultures

										' One localized file is written per target culture, and
										' each file's count is added to the total.
										ExportNETProject += ExportResourceFile(localizationEngine, New FileInfo(resourceFilePath), isFormResourceFile, targetCulture)

									Next

									' Found what we were looking for on this line, move on to the next line in the project file.
									Continue While
								End If
							End If
						End If

					End While
				End Using
			End Using

			' This is the implicit return variable, summed over every base resource file in the
			' project.
			Return ExportNETProject

		Catch ex As Exception

			Throw
		End Try

	End Function

	''' <summary>
	''' Exports the specified resource file to a new culture in the same location.
	''' </summary>
	''' <param name="sourceFileInfo">The source resource file.</param>
	''' <param name="isFormResourceFile">Indicates whether this resource file belongs to a form.</param>
	''' <param name="culture">The target culture to export.</param>
	''' <returns>The number of resource strings exported.</returns>
	Public Function ExportResourceFile(
			ByVal localizationEngine As Engine,
			ByVal sourceFileInfo As FileInfo,
			ByVal isFormResourceFile As Boolean,
			ByVal culture As CultureInfo) As Integer

		Try

			' Open the source file to export from.
			Dim destinationFileInfo As New FileInfo(Path.Combine(sourceFileInfo.DirectoryName, Path.GetFileNameWithoutExtension(sourceFileInfo.Name) & "." & culture.Name & ".resx"))
			' OpenWrite does not truncate, so an older and longer localized file would keep its
			' trailing bytes after the new content; deleting it first avoids that.
			If (destinationFileInfo.Exists()) Then
				' This can happen when a solution file is being exported.
				destinationFileInfo.Delete()
			End If

			Dim typeResolver As System.ComponentModel.Design.ITypeResolutionService = Nothing

			Using destStream As FileStream = destinationFileInfo.OpenWrite(),
					 destinationWriter As New Resources.ResXResourceWriter(destStream)

				Using sourceStream As FileStream = sourceFileInfo.OpenRead(),
						sourceReader As New Resources.ResXResourceReader(sourceStream)

					' Since this is a Winforms Form, find all System.String objects and
					' translate them to the target culture.
					sourceReader.UseResXDataNodes = True
					Dim resDict = sourceReader.GetEnumerator()

					Dim resourceCount As Integer
					While resDict.MoveNext()

						Dim resDatum As DictionaryEntry = resDict.Current
						' The cast holds only because UseResXDataNodes was set before the
						' enumerator was created; without it the values would be the raw objects.
						Dim dataNode As Resources.ResXDataNode = DirectCast(resDatum.Value, Resources.ResXDataNode)

						Dim typeName As String = dataNode.GetValueTypeName(typeResolver)

						' Translate the string and place it in the base resource file.
						Dim isFormProperty = (typeName.StartsWith("System.String") AndAlso Not isFormResourceFile)
						Dim isStandardProperty = (dataNode.Name.EndsWith("Text"))

						' For form resource files only entries whose names end in "Text" are
						' exported. For other files every System.String entry is exported as well.
						If (isFormProperty OrElse isStandardProperty) Then
							Dim sourceString As String = dataNode.GetValue(typeResolver).ToString()
							If Common.IsTranslatable(sourceString) Then
								Dim localizedString = localizationEngine.GetLocalizedString(sourceString, culture)

								' Report string to be localized if it hasn't already been translated
								If localizedString <> sourceString Then

									' Only strings whose translation differs from the source are
									' written. Missing entries fall back to the base resource file
									' at run time.
									Dim destinationNode As New Resources.ResXDataNode(dataNode.Name, localizedString)
									destinationNode.Comment = dataNode.Comment
									destinationWriter.AddResource(destinationNode)
									resourceCount += 1

								End If
							End If
						End If
					End While
					' The writer generates the .resx when it is disposed after this return, so the
					' file is written even when the count is 0.
					Return resourceCount
				End Using
			End Using

		Catch ex As Exception

			Throw
		End Try

	End Function

#Region "JSON Forms Export"

	''' <summary>
	''' Exports a JSON file for each of the specified cultures.
	''' </summary>
	''' <param name="englishSourceFileInfo"></param>
	''' <param name="cultures"></param>
	''' <returns>The total number of strings exported.</returns>
	Public Function ExportJson(ByVal localizationEngine As Engine, ByVal englishSourceFileInfo As FileInfo, ByVal cultures As List(Of CultureInfo)) As Integer

		If (englishSourceFileInfo Is Nothing) Then Throw New ArgumentNullException(NameOf(englishSourceFileInfo))
		If (Not englishSourceFileInfo.Exists()) Then Throw New InvalidOperationException("The specified file does not exist: " & englishSourceFileInfo.FullName)
		' The target filename is made by replacing "en-" with the culture name, so the English
		' file must carry that prefix.
		If (Not englishSourceFileInfo.Name.StartsWith("en-")) Then Throw New InvalidOperationException("The specified filename does not start with 'en-': " & englishSourceFileInfo.FullName)

		Try

			' 1) Read the English source file into memory.
			Dim original = String.Empty
			Using sourceFileStream = englishSourceFileInfo.OpenRead()
				Using sourceReader As New StreamReader(sourceFileStream)
					original = sourceReader.ReadToEnd
				End Using
			End Using

			' A top-level JSON object comes back as a JObject, and iterating it late-bound yields
			' properties with Name and Value.
			Dim englishStrings = JsonConvert.DeserializeObject(original)

			' 2) For each culture to be exported, create a new target file.
			Dim exportedStringCount As Integer
			For Each culture In cultures

				' a) Copy the English source to a new file in the same directory with the target culture inserted.
				Dim translatedStrings As Dictionary(Of String, String) = New Dictionary(Of String, String)()

				For Each stringValue In englishStrings
					' A name that appears twice makes Add throw.
					translatedStrings.Add(stringValue.Name, localizationEngine.GetLocalizedString(stringValue.Value, culture))
				Next

				' For example, "en-forms.json" exported to fr-FR becomes "fr-FR-forms.json" in the
				' same directory.
				Dim translatedFileInfo As New FileInfo(Path.Combine(englishSourceFileInfo.DirectoryName, Replace(englishSourceFileInfo.Name, "en-", culture.Name & "-")))
				' Create overwrites any existing target file.
				Using destinationFileStream = translatedFileInfo.Create()
					Using destinationWriter As New StreamWriter(destinationFileStream)
						Dim json = JsonConvert.SerializeObject(translatedStrings)
						destinationWriter.Write(json)
					End Using
				End Using

				' Every entry is counted, including ones whose value came back unchanged from the
				' English.
				exportedStringCount += translatedStrings.Count
			Next

			Return exportedStringCount

		Catch ex As Exception

			Throw
		End Try

	End Function

#End Region

End Module
