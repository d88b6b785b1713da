' Exposes the cloud vision library's AbbyyOptions to COM clients by wrapping one instance of it
' and forwarding every property read and write to that instance. Public enums stand in for the
' library's enum types, and values cross between them as plain numbers. Language and text-type
' settings are held as arrays on the wrapped object, but only one value passes through here. Unset
' nullable settings read back as fixed defaults. Two instance functions forward to the library's
' shared helpers.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Cloud.Vision

''' <summary>
''' ComClass builds the COM class, its default interface and its events interface from these three
''' GUIDs, so changing any of them breaks clients that were registered against the old ones.
''' </summary>
<ComClass(AbbyyOptions.ClassId, AbbyyOptions.InterfaceId, AbbyyOptions.EventsId)>
Public Class AbbyyOptions

#Region "COM GUIDs"

    Public Const ClassId As String = "76630f8e-90e0-4e82-bf7e-1b6061cfd849"
    Public Const InterfaceId As String = "79429e1c-21cb-4c15-a000-3b316b7e82a2"
    Public Const EventsId As String = "8f4075b2-80a3-49d4-b337-83132ea983c5"

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Starts from a new library options object, so a COM client that creates this class gets
    ''' default settings.
    ''' </summary>
    Sub New()
        MyClass.New(New Zalbevio.Remark.Cloud.Vision.AbbyyOptions())
    End Sub

    ''' <summary>
    ''' Wraps the given instance without copying it, so changes made here and changes made by other
    ''' holders of the same object affect each other.
    ''' </summary>
    Sub New(options As Zalbevio.Remark.Cloud.Vision.AbbyyOptions)
        _Base = options
    End Sub

#End Region

#Region "Objects"

    Private _Base As Zalbevio.Remark.Cloud.Vision.AbbyyOptions

#End Region

    ''' <summary>
    ''' Hidden from COM so that only code in this assembly can reach the wrapped library object, for
    ''' example to pass it on to a recognition call.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Cloud.Vision.AbbyyOptions
        Get
            Return _Base
        End Get
    End Property

    ''' <summary>
    ''' Members have no explicit values, so they count up from zero in this order (Abkhaz is 0,
    ''' Adyghe is 1). The Language property converts them to the engine's language type by number,
    ''' so inserting or reordering a member changes which engine language is sent.
    ''' </summary>
    Public Enum AbbyyLanguage
        Abkhaz
        Adyghe
        Afrikaans
        Agul
        Albanian
        Altaic
        Arabic
        ArmenianEastern
        ArmenianGrabar
        ArmenianWestern
        Avar
        Aymara
        AzeriCyrillic
        AzeriLatin
        Bashkir
        Basque
        Belarusian
        Bemba
        Blackfoot
        Breton
        Bugotu
        Bulgarian
        Buryat
        Catalan
        Chamorro
        Chechen
        ChinesePRC
        ChineseTaiwan
        Chukcha
        Chuvash
        CMC7
        Corsican
        CrimeanTatar
        Croatian
        Crow
        Czech
        Danish
        Dargwa
        Digits
        Dungan
        Dutch
        DutchBelgian
        E13B
        English
        EskimoCyrillic
        EskimoLatin
        Esperanto
        Estonian
        Even
        Evenki
        Farsi
        Faeroese
        Fijian
        Finnish
        French
        Frisian
        Friulian
        GaelicScottish
        Gagauz
        Galician
        Ganda
        German
        GermanLuxembourg
        GermanNewSpelling
        Greek
        Guarani
        Hani
        Hausa
        Hawaiian
        Hebrew
        Hungarian
        Icelandic
        Ido
        Indonesian
        Ingush
        Interlingua
        Irish
        Italian
        Japanese
        Kabardian
        Kalmyk
        KarachayBalkar
        Karakalpak
        Kasub
        Kawa
        Kazakh
        Khakas
        Khanty
        Kikuyu
        Kirghiz
        Kongo
        Korean
        KoreanHangul
        Koryak
        Kpelle
        Kumyk
        Kurdish
        Lak
        Lappish
        Latin
        Latvian
        LatvianGothic
        Lezgin
        Lithuanian
        Luba
        Macedonian
        Malagasy
        Malay
        Malinke
        Maltese
        Mansi
        Maori
        Mari
        Maya
        Miao
        Minangkabau
        Mohawk
        Mongol
        Mordvin
        Nahuatl
        Nenets
        Nivkh
        Nogay
        Norwegian
        NorwegianBokmal
        NorwegianNynorsk
        Nyanja
        Occidental
        Ojibway
        OldEnglish
        OldFrench
        OldGerman
        OldItalian
        OldSlavonic
        OldSpanish
        Ossetian
        Papiamento
        PidginEnglish
        Polish
        PortugueseBrazilian
        PortugueseStandard
        Provencal
        Quechua
        RhaetoRomanic
        Romanian
        RomanianMoldavia
        Romany
        Ruanda
        Rundi
        RussianOldSpelling
        Russian
        Samoan
        Selkup
        SerbianCyrillic
        SerbianLatin
        Shona
        Dakota
        Slovak
        Slovenian
        Somali
        Sorbian
        Sotho
        Spanish
        Sunda
        Swahili
        Swazi
        Swedish
        Tabassaran
        Tagalog
        Tahitian
        Tajik
        Tatar
        Thai
        Jingpo
        Tongan
        Tswana
        Tun
        Turkish
        Turkmen
        Tuvan
        Udmurt
        UighurCyrillic
        UighurLatin
        Ukrainian
        UzbekCyrillic
        UzbekLatin
        Vietnamese
        Visayan
        Welsh
        Wolof
        Xhosa
        Yakut
        Yiddish
        Zapotec
        Zulu
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so Normal is 1 and Handprinted is 5. This enum is converted to and
    ''' from the engine's text type by number.
    ''' </summary>
    Public Enum AbbyyTextType
        Normal = 1
        Typewriter
        Matrix
        Index
        Handprinted
        OcrA
        OcrB
        E13b
        Cmc7
        Gothic
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so SimpleText, the fallback for an unset marking type, is 1.
    ''' </summary>
    Public Enum AbbyyMarkingType
        SimpleText = 1
        UnderlinedText
        TextInFrame
        GreyBoxes
        CharBoxSeries
        SimpleComb
        CombInFrame
        PartitionedFrame
    End Enum

    ''' <summary>
    ''' After Chinese = 24, the unnumbered members continue from there: Azerbaijan is 25 and Latvian
    ''' is 28.
    ''' </summary>
    Public Enum AbbyyWritingStyle
        [Default] = 0
        American = 1
        German = 2
        Russian = 3
        Polish = 4
        Thai = 5
        Japanese = 6
        Arabic = 7
        Baltic = 8
        British = 9
        Bulgarian = 10
        Canadian = 11
        Czech = 12
        Croatian = 13
        French = 14
        Greek = 15
        Hungarian = 16
        Italian = 17
        Romanian = 18
        Slovak = 19
        Spanish = 20
        Turkish = 21
        Ukrainian = 22
        Common = 23
        Chinese = 24
        Azerbaijan
        Kazakh
        Kirgiz
        Latvian
    End Enum

    Public Property Language As AbbyyLanguage
        Get
            ' The library may hold several languages, but this property reads only the first of
            ' them.
            Dim values = _Base.Languages
            If (values Is Nothing) Then
                ' An unset list reads back as -1, which matches no member, because Abkhaz already
                ' uses 0. An empty but non-null array instead makes First throw.
                Return -1
            End If
            Return CType(values.First(), AbbyyLanguage)
        End Get
        Set(value As AbbyyLanguage)
            ' Replaces any existing list with a single-element array, so languages set directly on
            ' the library object are lost.
            _Base.Languages = {CType(value, AbbyyEngine.Language)}
        End Set
    End Property

    Public Property TextTypes As AbbyyTextType
        Get
            Dim values = _Base.TextTypes

            ' An unset list reads back as Handprinted (5). Otherwise, the first engine text type
            ' is turned into an integer and then read back as this enum by its number.
            Return If(values Is Nothing, AbbyyTextType.Handprinted, CInt(values.First()))
        End Get
        Set(value As AbbyyTextType)
            _Base.TextTypes = {CType(value, AbbyyEngine.TextType)}
        End Set
    End Property

    Public Property ConstraintType As AbbyyMarkingType
        Get
            ' An unset marking type reads back as SimpleText (1).
            Return _Base.MarkingType.GetValueOrDefault(AbbyyMarkingType.SimpleText)
        End Get
        Set(value As AbbyyMarkingType)
            _Base.MarkingType = value
        End Set
    End Property

    Public Property HandWritingStyle As AbbyyWritingStyle
        Get
            ' An unset writing style reads back as Default (0).
            Return _Base.WritingStyle.GetValueOrDefault(AbbyyWritingStyle.Default)
        End Get
        Set(value As AbbyyWritingStyle)
            _Base.WritingStyle = value
        End Set
    End Property

    Public Property LetterSet As String
        Get
            Return _Base.LetterSet
        End Get
        Set(value As String)
            _Base.LetterSet = value
        End Set
    End Property

    Public Property OneLine As Boolean
        Get
            ' An unset value reads back as False, like ConstraintType and HandWritingStyle.
            Return _Base.OneLine.GetValueOrDefault()
        End Get
        Set(value As Boolean)
            _Base.OneLine = value
        End Set
    End Property

    Public Property OneWordPerLine As Boolean
        Get
            ' An unset value reads back as False.
            Return _Base.OneWordPerLine.GetValueOrDefault()
        End Get
        Set(value As Boolean)
            _Base.OneWordPerLine = value
        End Set
    End Property

    Public Property NumPlaceholders As Integer
        Get
            ' An unset count reads back as 0, so the getter alone cannot tell zero from unset.
            Return _Base.NumPlaceholders.GetValueOrDefault()
        End Get
        Set(value As Integer)
            _Base.NumPlaceholders = value
        End Set
    End Property

    Public Property RegularExpression As String
        Get
            Return _Base.RegularExpression
        End Get
        Set(value As String)
            _Base.RegularExpression = value
        End Set
    End Property

    Public Function GetLanguageDisplayName(language As AbbyyLanguage) As String
        ' COM clients cannot call shared members, so this instance function forwards to the
        ' library's shared helper. The enum argument is passed by its number.
        Return Zalbevio.Remark.Cloud.Vision.AbbyyOptions.GetLanguageDisplayName(language)
    End Function

    Public Function DoesLanguageSupportICR(language As AbbyyLanguage) As Boolean
        Return Zalbevio.Remark.Cloud.Vision.AbbyyOptions.DoesLanguageSupportICR(language)
    End Function

End Class
