/*
 * Holds optional OCR settings for recognizing a text field and turns them into the cloud SDK's
 * TextFieldProcessingParams request object. Callers set the public fields, where null means "not
 * set", and then call ToTextFieldProcessingParams. That method joins the languages through
 * GetLanguages and casts each AbbyyEngine enum value to the matching SDK enum. The two public
 * static lookups, GetLanguageDisplayName and DoesLanguageSupportICR, read no instance state and
 * can be called without building any options.
 */
using System;
using Abbyy.CloudSdk.V2.Client.Models.Enums;
using Abbyy.CloudSdk.V2.Client.Models.RequestParams;

namespace Zalbevio.Remark.Cloud.Vision
{
    /// <summary>
    /// This class maintains a number of Abbyy's OCR options
    /// </summary>
    public class AbbyyOptions
    {
        /// <summary>
        /// Joins the languages' enum member names into one string with the delimiter between them.
        /// It appends each name followed by the delimiter, then removes the final delimiter. For
        /// example, [English, German] with "," first builds "English,German," and then cuts it to
        /// "English,German". A null or empty array returns an empty string.
        /// </summary>
        internal static string GetLanguages(AbbyyEngine.Language[] languages, string delimiter = ",")
        {
            string languagesString = string.Empty;

            // A null array skips the loop, so the method returns string.Empty instead of throwing.
            if(languages!=null)
            {
                // Each name comes from the enum's ToString, so it is the member name exactly as
                // declared, such as "ChinesePRC". It is not the display name from
                // GetLanguageDisplayName.
                foreach (AbbyyEngine.Language language in languages)
                    languagesString += language.ToString() + delimiter;

                // An empty array leaves the string empty. Without this check, Substring would get
                // a negative length and throw. The cut uses delimiter.Length, so a delimiter
                // longer than one character is removed in full, for example "; " from "English;
                // German; ".
                if (languagesString.Length > 0)
                    languagesString = languagesString.Substring(0, languagesString.Length - delimiter.Length);
            }

            return languagesString;
        }

        /// <summary>
        /// Languages to recognize. ToTextFieldProcessingParams joins them with commas; a null or
        /// empty array becomes an empty Language string in the request.
        /// </summary>
        public AbbyyEngine.Language[] Languages = null;
        /// <summary>
        /// Text types to expect. Each element is cast to the SDK's TextType by its underlying
        /// numeric value, and null is passed on as null.
        /// </summary>
        public AbbyyEngine.TextType[] TextTypes = null;
        /// <summary>
        /// Optional marking type. Null means unset; any other value is cast to the SDK enum with
        /// the same numeric value.
        /// </summary>
        public AbbyyEngine.MarkingType? MarkingType= null;
        /// <summary>
        /// Optional writing style, converted the same way as MarkingType.
        /// </summary>
        public AbbyyEngine.WritingStyle? WritingStyle = null;
        /// <summary>
        /// Passed to the request's LetterSet unchanged, null included.
        /// </summary>
        public String LetterSet = null;
        /// <summary>
        /// Maps to OneTextLine; null leaves the setting unset in the request.
        /// </summary>
        public bool? OneLine = null;
        /// <summary>
        /// Maps to OneWordPerTextLine; null leaves it unset.
        /// </summary>
        public bool? OneWordPerLine = null;
        /// <summary>
        /// Only a value above zero reaches PlaceholdersCount. Null, zero and negative values all
        /// become null in the request.
        /// </summary>
        public int? NumPlaceholders = null;
        /// <summary>
        /// Passed to the request's RegExp unchanged.
        /// </summary>
        public String RegularExpression = null;

        /// <summary>
        /// Return a formal language name based on Abbyy's enums
        /// </summary>
        public static string GetLanguageDisplayName(AbbyyEngine.Language language)
        {
            // Only members whose names need rewording are listed, such as ChinesePRC returning
            // "Chinese Simplified". Every other member falls to the default branch.
            switch (language)
            {
                // Each case returns at once, so there are no fall-through or break statements in
                // this switch.
                case AbbyyEngine.Language.Arabic:
                    return "Arabic (Saudi Arabia)";
                case AbbyyEngine.Language.ArmenianEastern:
                    return "Armenian (Eastern)";
                case AbbyyEngine.Language.ArmenianGrabar:
                    return "Armenian (Grabar)";
                case AbbyyEngine.Language.ArmenianWestern:
                    return "Armenian (Western)";
                case AbbyyEngine.Language.AzeriCyrillic:
                    return "Azerbaijani (Cyrillic)";
                case AbbyyEngine.Language.AzeriLatin:
                    return "Azerbaijani (Latin)";
                case AbbyyEngine.Language.Belarusian:
                    return "Belarussian ";
                // The PRC and Taiwan members map to the names of the two Chinese scripts, not to
                // region names.
                case AbbyyEngine.Language.ChinesePRC:
                    return "Chinese Simplified";
                case AbbyyEngine.Language.ChineseTaiwan:
                    return "Chinese Traditional";
                // Some members are not languages at all, such as the CMC-7 and E-13B MICR fonts
                // and Digits. They still get readable names here.
                case AbbyyEngine.Language.CMC7:
                    return "MICR CMC-7";
                case AbbyyEngine.Language.CrimeanTatar:
                    return "Crimean Tatar";
                case AbbyyEngine.Language.Digits:
                    return "Numbers";
                case AbbyyEngine.Language.Dutch:
                    return "Dutch (Netherlands)";
                case AbbyyEngine.Language.DutchBelgian:
                    return "Dutch (Belgium) ";
                case AbbyyEngine.Language.E13B:
                    return "MICR (E-13B)";
                case AbbyyEngine.Language.EskimoCyrillic:
                    return "Eskimo (Cyrillic)";
                case AbbyyEngine.Language.EskimoLatin:
                    return "Eskimo (Latin)";
                case AbbyyEngine.Language.GaelicScottish:
                    return "Scottish Gaelic";
                case AbbyyEngine.Language.GermanLuxembourg:
                    return "German (Luxembourg)";
                case AbbyyEngine.Language.GermanNewSpelling:
                    return "German (new spelling)";
                case AbbyyEngine.Language.KarachayBalkar:
                    return "Karachay-Balkar";
                case AbbyyEngine.Language.KoreanHangul:
                    return "Korean (Hangul)";
                case AbbyyEngine.Language.Lappish:
                    return "Sami (Lappish)";
                case AbbyyEngine.Language.LatvianGothic:
                    return "Latvian (Gothic script)";
                // Norwegian covers both written standards, while the two members that follow name
                // each standard alone.
                case AbbyyEngine.Language.Norwegian:
                    return "Norwegian (Bokmal + Nynorsk)";
                case AbbyyEngine.Language.NorwegianBokmal:
                    return "Norwegian (Bokmal)";
                case AbbyyEngine.Language.NorwegianNynorsk:
                    return "Norwegian (Nynorsk)";
                case AbbyyEngine.Language.OldEnglish:
                    return "Old English";
                case AbbyyEngine.Language.OldFrench:
                    return "Old French";
                case AbbyyEngine.Language.OldGerman:
                    return "Old German";
                case AbbyyEngine.Language.OldItalian:
                    return "Old Italian";
                case AbbyyEngine.Language.OldSlavonic:
                    return "Old Slavonic";
                case AbbyyEngine.Language.OldSpanish:
                    return "Old Spanish";
                // The member name and the returned name differ entirely here, as they also do for
                // Visayan and Lappish. A search by display name will not find these members by
                // their enum names.
                case AbbyyEngine.Language.PidginEnglish:
                    return "Tok Pisin";
                case AbbyyEngine.Language.PortugueseBrazilian:
                    return "Portuguese (Brazil)";
                case AbbyyEngine.Language.PortugueseStandard:
                    return "Portuguese (Portugal)";
                case AbbyyEngine.Language.RhaetoRomanic:
                    return "Rhaeto-Romanic";
                case AbbyyEngine.Language.RomanianMoldavia:
                    return "Romanian (Moldavia)";
                case AbbyyEngine.Language.RussianOldSpelling:
                    return "Russian (old spelling)";
                case AbbyyEngine.Language.SerbianCyrillic:
                    return "Serbian (Cyrillic)";
                case AbbyyEngine.Language.SerbianLatin:
                    return "Serbian (Latin)";
                case AbbyyEngine.Language.UighurCyrillic:
                    return "Uighur (Cyrillic)";
                case AbbyyEngine.Language.UighurLatin:
                    return "Uighur (Latin)";
                case AbbyyEngine.Language.UzbekCyrillic:
                    return "Uzbek (Cyrillic)";
                case AbbyyEngine.Language.UzbekLatin:
                    return "Uzbek (Latin)";
                case AbbyyEngine.Language.Visayan:
                    return "Cebuano ";
                // For unlisted members the result is the raw member name, such as English giving
                // "English". Adding a case is only needed when that name does not read well.
                default:
                    return language.ToString();
            }
        }

        /// <summary>
        /// For some OCR engines you need to know which languages support ICR (checkbox forms)
        /// </summary>
        public static bool DoesLanguageSupportICR(AbbyyEngine.Language language)
        {
            // Works as an allow-list: each listed member returns true, and the default returns
            // false. Any member not named here is therefore treated as not supporting ICR,
            // including members added to the enum later. For example, Arabic and ChinesePRC are
            // not listed and return false.
            switch (language)
            {
                case AbbyyEngine.Language.Afrikaans:
                    return true;
                case AbbyyEngine.Language.Albanian:
                    return true;
                case AbbyyEngine.Language.Aymara:
                    return true;
                case AbbyyEngine.Language.Basque:
                    return true;
                case AbbyyEngine.Language.Bemba:
                    return true;
                case AbbyyEngine.Language.Blackfoot:
                    return true;
                case AbbyyEngine.Language.Breton:
                    return true;
                case AbbyyEngine.Language.Bugotu:
                    return true;
                case AbbyyEngine.Language.Bulgarian:
                    return true;
                case AbbyyEngine.Language.Buryat:
                    return true;
                case AbbyyEngine.Language.Chamorro:
                    return true;
                case AbbyyEngine.Language.Corsican:
                    return true;
                case AbbyyEngine.Language.Croatian:
                    return true;
                case AbbyyEngine.Language.Crow:
                    return true;
                case AbbyyEngine.Language.Czech:
                    return true;
                case AbbyyEngine.Language.Danish:
                    return true;
                // Digits is listed, so a numbers-only field counts as ICR-capable alongside the
                // natural languages.
                case AbbyyEngine.Language.Digits:
                    return true;
                case AbbyyEngine.Language.Dutch:
                    return true;
                case AbbyyEngine.Language.English:
                    return true;
                case AbbyyEngine.Language.Estonian:
                    return true;
                case AbbyyEngine.Language.Even:
                    return true;
                case AbbyyEngine.Language.Evenki:
                    return true;
                case AbbyyEngine.Language.Fijian:
                    return true;
                case AbbyyEngine.Language.Finnish:
                    return true;
                case AbbyyEngine.Language.French:
                    return true;
                case AbbyyEngine.Language.Frisian:
                    return true;
                case AbbyyEngine.Language.Friulian:
                    return true;
                case AbbyyEngine.Language.Gagauz:
                    return true;
                case AbbyyEngine.Language.Galician:
                    return true;
                case AbbyyEngine.Language.Ganda:
                    return true;
                case AbbyyEngine.Language.German:
                    return true;
                // Regional and spelling variants are listed one by one. German being supported
                // does not make GermanLuxembourg true by itself, so each variant needs its own
                // case.
                case AbbyyEngine.Language.GermanLuxembourg:
                    return true;
                case AbbyyEngine.Language.GermanNewSpelling:
                    return true;
                case AbbyyEngine.Language.Greek:
                    return true;
                case AbbyyEngine.Language.Guarani:
                    return true;
                case AbbyyEngine.Language.Hani:
                    return true;
                case AbbyyEngine.Language.Hawaiian:
                    return true;
                case AbbyyEngine.Language.Hungarian:
                    return true;
                case AbbyyEngine.Language.Ido:
                    return true;
                case AbbyyEngine.Language.Indonesian:
                    return true;
                case AbbyyEngine.Language.Interlingua:
                    return true;
                case AbbyyEngine.Language.Irish:
                    return true;
                case AbbyyEngine.Language.Italian:
                    return true;
                case AbbyyEngine.Language.KarachayBalkar:
                    return true;
                case AbbyyEngine.Language.Kasub:
                    return true;
                case AbbyyEngine.Language.Kawa:
                    return true;
                case AbbyyEngine.Language.Kazakh:
                    return true;
                case AbbyyEngine.Language.Kirghiz:
                    return true;
                case AbbyyEngine.Language.Kongo:
                    return true;
                case AbbyyEngine.Language.Korean:
                    return true;
                case AbbyyEngine.Language.KoreanHangul:
                    return true;
                case AbbyyEngine.Language.Koryak:
                    return true;
                case AbbyyEngine.Language.Kpelle:
                    return true;
                case AbbyyEngine.Language.Kumyk:
                    return true;
                case AbbyyEngine.Language.Kurdish:
                    return true;
                case AbbyyEngine.Language.Lappish:
                    return true;
                case AbbyyEngine.Language.Latin:
                    return true;
                case AbbyyEngine.Language.Latvian:
                    return true;
                case AbbyyEngine.Language.Lithuanian:
                    return true;
                case AbbyyEngine.Language.Luba:
                    return true;
                case AbbyyEngine.Language.Malagasy:
                    return true;
                case AbbyyEngine.Language.Malinke:
                    return true;
                case AbbyyEngine.Language.Maori:
                    return true;
                case AbbyyEngine.Language.Maya:
                    return true;
                case AbbyyEngine.Language.Miao:
                    return true;
                case AbbyyEngine.Language.Minangkabau:
                    return true;
                case AbbyyEngine.Language.Mohawk:
                    return true;
                case AbbyyEngine.Language.Mongol:
                    return true;
                case AbbyyEngine.Language.Mordvin:
                    return true;
                case AbbyyEngine.Language.Nahuatl:
                    return true;
                case AbbyyEngine.Language.Nenets:
                    return true;
                case AbbyyEngine.Language.Nivkh:
                    return true;
                case AbbyyEngine.Language.Nogay:
                    return true;
                case AbbyyEngine.Language.Norwegian:
                    return true;
                case AbbyyEngine.Language.NorwegianBokmal:
                    return true;
                case AbbyyEngine.Language.NorwegianNynorsk:
                    return true;
                case AbbyyEngine.Language.Nyanja:
                    return true;
                case AbbyyEngine.Language.Ojibway:
                    return true;
                case AbbyyEngine.Language.OldEnglish:
                    return true;
                case AbbyyEngine.Language.OldFrench:
                    return true;
                case AbbyyEngine.Language.OldGerman:
                    return true;
                case AbbyyEngine.Language.OldItalian:
                    return true;
                case AbbyyEngine.Language.OldSpanish:
                    return true;
                case AbbyyEngine.Language.Papiamento:
                    return true;
                case AbbyyEngine.Language.PidginEnglish:
                    return true;
                case AbbyyEngine.Language.Polish:
                    return true;
                case AbbyyEngine.Language.PortugueseBrazilian:
                    return true;
                case AbbyyEngine.Language.PortugueseStandard:
                    return true;
                case AbbyyEngine.Language.Quechua:
                    return true;
                case AbbyyEngine.Language.RhaetoRomanic:
                    return true;
                case AbbyyEngine.Language.Romanian:
                    return true;
                case AbbyyEngine.Language.RomanianMoldavia:
                    return true;
                case AbbyyEngine.Language.Romany:
                    return true;
                case AbbyyEngine.Language.Ruanda:
                    return true;
                case AbbyyEngine.Language.Rundi:
                    return true;
                case AbbyyEngine.Language.Russian:
                    return true;
                case AbbyyEngine.Language.Samoan:
                    return true;
                case AbbyyEngine.Language.Selkup:
                    return true;
                // Both Serbian scripts are listed, but only the Latin forms of Uighur and Uzbek
                // appear. So UighurCyrillic and UzbekCyrillic fall to the default and return
                // false.
                case AbbyyEngine.Language.SerbianCyrillic:
                    return true;
                case AbbyyEngine.Language.SerbianLatin:
                    return true;
                case AbbyyEngine.Language.Dakota:
                    return true;
                case AbbyyEngine.Language.Slovak:
                    return true;
                case AbbyyEngine.Language.Slovenian:
                    return true;
                case AbbyyEngine.Language.Somali:
                    return true;
                case AbbyyEngine.Language.Sotho:
                    return true;
                case AbbyyEngine.Language.Spanish:
                    return true;
                case AbbyyEngine.Language.Swahili:
                    return true;
                case AbbyyEngine.Language.Swazi:
                    return true;
                case AbbyyEngine.Language.Swedish:
                    return true;
                case AbbyyEngine.Language.Tagalog:
                    return true;
                case AbbyyEngine.Language.Tahitian:
                    return true;
                case AbbyyEngine.Language.Tajik:
                    return true;
                case AbbyyEngine.Language.Jingpo:
                    return true;
                case AbbyyEngine.Language.Tongan:
                    return true;
                case AbbyyEngine.Language.Tswana:
                    return true;
                case AbbyyEngine.Language.Tun:
                    return true;
                case AbbyyEngine.Language.Turkish:
                    return true;
                case AbbyyEngine.Language.Tuvan:
                    return true;
                case AbbyyEngine.Language.UighurLatin:
                    return true;
                case AbbyyEngine.Language.Ukrainian:
                    return true;
                case AbbyyEngine.Language.UzbekLatin:
                    return true;
                case AbbyyEngine.Language.Visayan:
                    return true;
                case AbbyyEngine.Language.Xhosa:
                    return true;
                case AbbyyEngine.Language.Zapotec:
                    return true;
                // Every member not matched by a case above ends here and reports no ICR support.
                default:
                    return false;
            }
        }

        /// <summary>
        /// Builds a new SDK request object from the current fields on each call and leaves the
        /// fields themselves unchanged. Repeated calls give separate objects, so changing one
        /// request does not affect this options object or other requests.
        /// </summary>
        internal TextFieldProcessingParams ToTextFieldProcessingParams()
        {
            // The language list is joined with the default comma delimiter, so [English, French]
            // becomes "English,French".
            TextFieldProcessingParams textFieldProcessing = new TextFieldProcessingParams()
            {
                Language = GetLanguages(Languages)
            };
            // Array.ConvertAll makes a new array of the same length. Each element is cast by its
            // underlying integer, so each AbbyyEngine member maps to the SDK member with the same
            // number. A null TextTypes stays null and does not become an empty array.
            textFieldProcessing.TextTypes = TextTypes == null ? null : Array.ConvertAll(TextTypes, element => (TextType)element);
            // The check keeps an unset value as null. A plain cast of the field would not give an
            // enum's zero member, because a nullable enum has no value to cast when it is unset.
            textFieldProcessing.MarkingType = MarkingType == null ? (MarkingType?)null : (MarkingType)MarkingType;
            // Same null-preserving conversion as for MarkingType, here to the SDK's WritingStyle.
            textFieldProcessing.WritingStyle = WritingStyle == null ? (WritingStyle?)null : (WritingStyle)WritingStyle;
            textFieldProcessing.LetterSet = LetterSet;
            // Both flags are nullable, so false and unset stay distinct in the request.
            textFieldProcessing.OneTextLine = OneLine;
            textFieldProcessing.OneWordPerTextLine = OneWordPerLine;
            // When NumPlaceholders is null, the comparison with 0 evaluates to false, so the
            // result is null. For example, 3 gives 3, while 0, -2 and null all give null, which
            // leaves PlaceholdersCount unset.
            textFieldProcessing.PlaceholdersCount = NumPlaceholders > 0 ? NumPlaceholders : (int?)null;
            textFieldProcessing.RegExp = RegularExpression;
            // The returned object is fully filled in; callers do not need to set anything else
            // before using it.
            return textFieldProcessing;
        }

    }
}
