' Presents the library's Microsoft recognition options to COM clients as a wrapper around one
' library options object. The Language property maps between this file's enum and the library's
' language list by numeric value, and the two lookup functions hand an enum value to the library's
' shared methods.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Cloud.Vision

''' <summary>
''' The class, interface and events identifiers here must match the constants declared below.
''' </summary>
<ComClass("a8772d6a-120f-4bb1-97f7-939606744eeb", "b24a722a-d08a-4434-8036-7b85d13e003f", "12e026ae-9f53-443a-8cbe-61e3ba6d61c8")>
Public Class MicrosoftOptions
	Public Const ClassId As String = "a8772d6a-120f-4bb1-97f7-939606744eeb"
	Public Const InterfaceId As String = "b24a722a-d08a-4434-8036-7b85d13e003f"
	Public Const EventsId As String = "12e026ae-9f53-443a-8cbe-61e3ba6d61c8"

	Private _Base As Zalbevio.Remark.Cloud.Vision.MicrosoftOptions

	''' <summary>
	''' COM creation goes through this constructor, which wraps new default library options.
	''' </summary>
	Public Sub New()
		Me.New(New Zalbevio.Remark.Cloud.Vision.MicrosoftOptions)
	End Sub

	Public Sub New(options As Zalbevio.Remark.Cloud.Vision.MicrosoftOptions)
		_Base = options
	End Sub

	''' <summary>
	''' Hidden from COM, this lets code in the same assembly pass the wrapped object to the library.
	''' </summary>
	<ComVisible(False)>
	Friend ReadOnly Property Base As Zalbevio.Remark.Cloud.Vision.MicrosoftOptions
		Get
			Return _Base
		End Get
	End Property

	''' <summary>
	''' Numbering starts at zero and follows declaration order; that number is what the casts pass
	''' through.
	''' </summary>
	Public Enum MicrosoftLanguage
		Afrikaans
		Albanian
		Arabic
		Asturian
		Basque
		Bislama
		Breton
		Catalan
		Cebuano
		Chamorro
		ChineseSimplified
		ChineseTraditional
		Cornish
		Corsican
		CrimeanTatarLatin
		Czech
		Danish
		Dutch
		English
		Estonian
		Fijian
		Filipino
		Finnish
		French
		Friulian
		Galician
		German
		Gilbertese
		Greek
		Greenlandic
		HaitianCreole
		Hani
		HmongDawLatin
		Hungarian
		Indonesian
		Interlingua
		InuktitutLatin
		Irish
		Italian
		Japanese
		Javanese
		Kiche
		Kabuverdianu
		KachinLatin
		KaraKalpak
		Kashubian
		Khasi
		Korean
		KurdishLatin
		Luxembourgish
		MalayLatin
		Manx
		Neapolitan
		Norwegian
		Occitan
		Polish
		Portuguese
		Romanian
		Romansh
		Russian
		Scots
		ScottishGaelic
		SerbianCyrillic
		SerbianLatin
		Slovak
		Slovenian
		Spanish
		SwahiliLatin
		Swedish
		TatarLatin
		Tetum
		Turkish
		UpperSorbian
		UzbekLatin
		Volapük
		Walser
		WesternFrisian
		YucatecMaya
		Zhuang
		Zulu
	End Enum

	Public Property Language As MicrosoftLanguage
		Get
			Dim languages As MicrosoftEngine.Language() = Me._Base.Languages
			' With no list the getter returns -1, outside the enum; an empty list throws from
			' First.
			Return If(languages Is Nothing, CType(-1, MicrosoftLanguage), CType(languages.First, MicrosoftLanguage))
		End Get
		Set(value As MicrosoftLanguage)
			Me._Base.Languages = {value}
		End Set
	End Property

	Public Function GetLanguageDisplayName(language As MicrosoftLanguage) As String
		Return Zalbevio.Remark.Cloud.Vision.MicrosoftOptions.GetLanguageDisplayName(language)
	End Function

	Public Function GetLanguageCode(language As MicrosoftLanguage) As String
		Return Zalbevio.Remark.Cloud.Vision.MicrosoftOptions.GetLanguageCode(language)
	End Function
End Class
