' Exposes the library's Google options to COM by wrapping one library options object and
' forwarding to it. Language reads and writes that object's language list, and casts between this
' enum and the library's go by numeric value.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Cloud.Vision

''' <summary>
''' The constants below repeat these COM identifiers and must stay equal to them.
''' </summary>
<ComClass("e165fa7f-a7b9-4a84-ae1a-db15b6aad1f6", "02989450-a5cb-488d-9456-290cb7e7b414", "4a052a22-a286-4167-9d2a-1e280b270b4d")>
Public Class GoogleOptions
	Public Const ClassId As String = "e165fa7f-a7b9-4a84-ae1a-db15b6aad1f6"
	Public Const InterfaceId As String = "02989450-a5cb-488d-9456-290cb7e7b414"
	Public Const EventsId As String = "4a052a22-a286-4167-9d2a-1e280b270b4d"

	Private _Base As Zalbevio.Remark.Cloud.Vision.GoogleOptions

	''' <summary>
	''' COM needs this parameterless form; it wraps a fresh library options object.
	''' </summary>
	Public Sub New()
		Me.New(New Zalbevio.Remark.Cloud.Vision.GoogleOptions)
	End Sub

	Public Sub New(options As Zalbevio.Remark.Cloud.Vision.GoogleOptions)
		_Base = options
	End Sub

	<ComVisible(False)>
	Friend ReadOnly Property Base As Zalbevio.Remark.Cloud.Vision.GoogleOptions
		Get
			Return _Base
		End Get
	End Property

	''' <summary>
	''' Values run from zero in declaration order and cross to the library unchanged, so reordering
	''' members changes the language selected.
	''' </summary>
	Public Enum GoogleLanguage
		Afrikaans
		Albanian
		Arabic
		Armenian
		Belorussian
		Bengali
		Bulgarian
		Catalan
		Chinese
		Croatian
		Czech
		Danish
		Dutch
		English
		Estonian
		Filipino
		Finnish
		French
		German
		Greek
		Gujarati
		Hebrew
		Hindi
		Hungarian
		Icelandic
		Indonesian
		Italian
		Japanese
		Kannada
		Khmer
		Korean
		Lao
		Latvian
		Lithuanian
		Macedonian
		Malay
		Malayalam
		Marathi
		Nepali
		Norwegian
		Persian
		Polish
		Portuguese
		Punjabi
		Romanian
		Russian
		RussianOldSpelling
		SerbianCyrillic
		SerbianLatin
		Slovak
		Slovenian
		Spanish
		Swedish
		Tamil
		Telugu
		Thai
		Turkish
		Ukrainian
		Vietnamese
		Yiddish
	End Enum

	Public Property Language As GoogleLanguage
		Get
			Dim languages As GoogleEngine.Language() = Me._Base.Languages
			' A missing list yields -1, which names no member; an empty list makes First throw;
			' otherwise only the first language is reported.
			Return If(languages Is Nothing, CType(-1, GoogleLanguage), CType(languages.First, GoogleLanguage))
		End Get
		Set(value As GoogleLanguage)
			' Replaces the whole list, dropping any other languages.
			Me._Base.Languages = {value}
		End Set
	End Property

	Public Function GetLanguageDisplayName(language As GoogleLanguage) As String
		Return Zalbevio.Remark.Cloud.Vision.GoogleOptions.GetLanguageDisplayName(language)
	End Function

	Public Function GetLanguageCode(language As GoogleLanguage) As String
		Return Zalbevio.Remark.Cloud.Vision.GoogleOptions.GetLanguageCode(language)
	End Function
End Class
