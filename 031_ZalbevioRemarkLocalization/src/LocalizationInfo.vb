''' <summary>
''' Represents a StringInfo, including the base string, a complete list of its translations and its associated product IDs. NOTE: The base string must not exist within this object's translations collection.
''' </summary>
''' <remarks>
''' NOTES FOR JSON SERIALIZATION
''' 
''' var stringInfo = {
'''   Base: "A String",
'''   Detail: [
'''     {
'''       Translation: "Une Chaîne",
'''       LocaleID: 1036,
'''       SourceID: 1
'''     },
'''     {
'''       Translation: "Ein Saite",
'''       LocaleID: 1031,
'''       SourceID: 1
'''     }
'''   ],
'''   Products: [ 3, 6 ]
''' };
''' 
''' </remarks>
Public Class StringInfo

	''' <summary>
	''' Gets or sets the base (default) string.
	''' </summary>
	Public Property [Base] As String
	''' <summary>
	''' Gets or sets the list of languages/cultures, sources, and the translations for each.
	''' </summary>
	Public Property Detail As New List(Of LocalizationInfo)
	''' <summary>
	''' Gets or sets the products which use the strings.
	''' </summary>
	Public Property Products As New List(Of Integer)

End Class

''' <summary>
''' Represents a string translation for a specific language and culture, by a specific source.
''' </summary>
Public Class LocalizationInfo

	''' <summary>
	''' Gets or sets the translation of the string.
	''' </summary>
	Public Property Translation As String
	''' <summary>
	''' Gets or sets the language/culture ID.
	''' </summary>
	Public Property LocaleID As Integer
	''' <summary>
	''' Gets or sets the translation source ID.
	''' </summary>
	Public Property SourceID As Integer

End Class
