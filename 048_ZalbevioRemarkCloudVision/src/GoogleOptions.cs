/*
 * Holds the languages a caller wants as hints for Google text detection and converts
 * GoogleEngine.Language values into text. GoogleEngine reads Languages and passes each member
 * through GetLanguageCode to fill the request's language hints. GetLanguages gives a joined list
 * of member names, and GetLanguageDisplayName gives a readable name. Both switch statements list
 * the same members as the enum, so a new Language member needs a case in each or it falls to their
 * defaults.
 */
namespace Zalbevio.Remark.Cloud.Vision
{
    public class GoogleOptions
    {
        /// <summary>
        /// Null unless set. Hints are sent only when an options object is given and this array has
        /// at least one entry. Each entry is added in turn, so a repeated language becomes a
        /// repeated hint.
        /// </summary>
        public GoogleEngine.Language[] Languages;

        /// <summary>
        /// Appends each member name followed by the delimiter, then cuts off the last delimiter.
        /// For example, [English, German] with the default comma gives English,German. A null or
        /// empty array gives an empty string.
        /// </summary>
        internal static string GetLanguages(GoogleEngine.Language[] languages, string delimiter = ",")
        {
            string result = string.Empty;

            if (languages != null)
            {
                foreach (GoogleEngine.Language language in languages)
                {
                    // Names come from ToString, so this yields member names such as
                    // RussianOldSpelling, not codes or display names.
                    result = result + language.ToString() + delimiter;
                }

                // Skips trimming when nothing was appended, so Substring is never asked for a
                // negative length.
                if (result.Length > 0)
                {
                    result = result.Substring(0, result.Length - delimiter.Length);
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the code sent to the service as a hint. Most members map to two-letter ISO 639-1
        /// codes; Filipino, RussianOldSpelling and SerbianLatin use longer tags. A value outside
        /// the listed members, such as an integer cast to Language, returns an empty string, which
        /// GoogleEngine still adds as a hint.
        /// </summary>
        public static string GetLanguageCode(GoogleEngine.Language language)
        {
            string result;

            switch (language)
            {
                case GoogleEngine.Language.Afrikaans:
                    result = "af";
                    break;
                case GoogleEngine.Language.Albanian:
                    result = "sq";
                    break;
                case GoogleEngine.Language.Arabic:
                    result = "ar";
                    break;
                case GoogleEngine.Language.Armenian:
                    result = "hy";
                    break;
                case GoogleEngine.Language.Belorussian:
                    result = "be";
                    break;
                case GoogleEngine.Language.Bengali:
                    result = "bn";
                    break;
                case GoogleEngine.Language.Bulgarian:
                    result = "bg";
                    break;
                case GoogleEngine.Language.Catalan:
                    result = "ca";
                    break;
                // Chinese gets the bare language code with no script or region subtag.
                case GoogleEngine.Language.Chinese:
                    result = "zh";
                    break;
                case GoogleEngine.Language.Croatian:
                    result = "hr";
                    break;
                case GoogleEngine.Language.Czech:
                    result = "cs";
                    break;
                case GoogleEngine.Language.Danish:
                    result = "da";
                    break;
                case GoogleEngine.Language.Dutch:
                    result = "nl";
                    break;
                case GoogleEngine.Language.English:
                    result = "en";
                    break;
                case GoogleEngine.Language.Estonian:
                    result = "et";
                    break;
                // Filipino has no two-letter ISO 639-1 code, so the three-letter code is used.
                case GoogleEngine.Language.Filipino:
                    result = "fil";
                    break;
                case GoogleEngine.Language.Finnish:
                    result = "fi";
                    break;
                case GoogleEngine.Language.French:
                    result = "fr";
                    break;
                case GoogleEngine.Language.German:
                    result = "de";
                    break;
                case GoogleEngine.Language.Greek:
                    result = "el";
                    break;
                case GoogleEngine.Language.Gujarati:
                    result = "gu";
                    break;
                // Hebrew maps to iw, the older code that ISO 639 replaced with he, rather than to
                // he.
                case GoogleEngine.Language.Hebrew:
                    result = "iw";
                    break;
                case GoogleEngine.Language.Hindi:
                    result = "hi";
                    break;
                case GoogleEngine.Language.Hungarian:
                    result = "hu";
                    break;
                case GoogleEngine.Language.Icelandic:
                    result = "is";
                    break;
                case GoogleEngine.Language.Indonesian:
                    result = "id";
                    break;
                case GoogleEngine.Language.Italian:
                    result = "it";
                    break;
                case GoogleEngine.Language.Japanese:
                    result = "ja";
                    break;
                case GoogleEngine.Language.Kannada:
                    result = "kn";
                    break;
                case GoogleEngine.Language.Khmer:
                    result = "km";
                    break;
                case GoogleEngine.Language.Korean:
                    result = "ko";
                    break;
                case GoogleEngine.Language.Lao:
                    result = "lo";
                    break;
                case GoogleEngine.Language.Latvian:
                    result = "lv";
                    break;
                case GoogleEngine.Language.Lithuanian:
                    result = "lt";
                    break;
                case GoogleEngine.Language.Macedonian:
                    result = "mk";
                    break;
                case GoogleEngine.Language.Malay:
                    result = "ms";
                    break;
                case GoogleEngine.Language.Malayalam:
                    result = "ml";
                    break;
                case GoogleEngine.Language.Marathi:
                    result = "mr";
                    break;
                case GoogleEngine.Language.Nepali:
                    result = "ne";
                    break;
                // Norwegian maps to the general code no rather than the written-standard codes nb
                // or nn.
                case GoogleEngine.Language.Norwegian:
                    result = "no";
                    break;
                case GoogleEngine.Language.Persian:
                    result = "fa";
                    break;
                case GoogleEngine.Language.Polish:
                    result = "pl";
                    break;
                case GoogleEngine.Language.Portuguese:
                    result = "pt";
                    break;
                case GoogleEngine.Language.Punjabi:
                    result = "pa";
                    break;
                case GoogleEngine.Language.Romanian:
                    result = "ro";
                    break;
                case GoogleEngine.Language.Russian:
                    result = "ru";
                    break;
                // Adds a BCP 47 variant subtag to ru to tell this spelling apart from plain
                // Russian.
                case GoogleEngine.Language.RussianOldSpelling:
                    result = "ru-PETR1708";
                    break;
                // SerbianCyrillic gets the bare sr, while SerbianLatin adds the Latn script
                // subtag, so only the Latin form names its script.
                case GoogleEngine.Language.SerbianCyrillic:
                    result = "sr";
                    break;
                case GoogleEngine.Language.SerbianLatin:
                    result = "sr-Latn";
                    break;
                case GoogleEngine.Language.Slovak:
                    result = "sk";
                    break;
                case GoogleEngine.Language.Slovenian:
                    result = "sl";
                    break;
                case GoogleEngine.Language.Spanish:
                    result = "es";
                    break;
                case GoogleEngine.Language.Swedish:
                    result = "sv";
                    break;
                case GoogleEngine.Language.Tamil:
                    result = "ta";
                    break;
                case GoogleEngine.Language.Telugu:
                    result = "te";
                    break;
                case GoogleEngine.Language.Thai:
                    result = "th";
                    break;
                case GoogleEngine.Language.Turkish:
                    result = "tr";
                    break;
                case GoogleEngine.Language.Ukrainian:
                    result = "uk";
                    break;
                case GoogleEngine.Language.Vietnamese:
                    result = "vi";
                    break;
                case GoogleEngine.Language.Yiddish:
                    result = "yi";
                    break;
                // Reached only for values not listed above; the caller gets an empty string rather
                // than an exception.
                default:
                    result = string.Empty;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Returns an English name for display. Most cases return the member name unchanged;
        /// RussianOldSpelling, SerbianCyrillic and SerbianLatin get a spaced form with the variant
        /// in parentheses.
        /// </summary>
        public static string GetLanguageDisplayName(GoogleEngine.Language language)
        {
            string result;

            switch (language)
            {
                case GoogleEngine.Language.Afrikaans:
                    result = "Afrikaans";
                    break;
                case GoogleEngine.Language.Albanian:
                    result = "Albanian";
                    break;
                case GoogleEngine.Language.Arabic:
                    result = "Arabic";
                    break;
                case GoogleEngine.Language.Armenian:
                    result = "Armenian";
                    break;
                case GoogleEngine.Language.Belorussian:
                    result = "Belorussian";
                    break;
                case GoogleEngine.Language.Bengali:
                    result = "Bengali";
                    break;
                case GoogleEngine.Language.Bulgarian:
                    result = "Bulgarian";
                    break;
                case GoogleEngine.Language.Catalan:
                    result = "Catalan";
                    break;
                case GoogleEngine.Language.Chinese:
                    result = "Chinese";
                    break;
                case GoogleEngine.Language.Croatian:
                    result = "Croatian";
                    break;
                case GoogleEngine.Language.Czech:
                    result = "Czech";
                    break;
                case GoogleEngine.Language.Danish:
                    result = "Danish";
                    break;
                case GoogleEngine.Language.Dutch:
                    result = "Dutch";
                    break;
                case GoogleEngine.Language.English:
                    result = "English";
                    break;
                case GoogleEngine.Language.Estonian:
                    result = "Estonian";
                    break;
                case GoogleEngine.Language.Filipino:
                    result = "Filipino";
                    break;
                case GoogleEngine.Language.Finnish:
                    result = "Finnish";
                    break;
                case GoogleEngine.Language.French:
                    result = "French";
                    break;
                case GoogleEngine.Language.German:
                    result = "German";
                    break;
                case GoogleEngine.Language.Greek:
                    result = "Greek";
                    break;
                case GoogleEngine.Language.Gujarati:
                    result = "Gujarati";
                    break;
                case GoogleEngine.Language.Hebrew:
                    result = "Hebrew";
                    break;
                case GoogleEngine.Language.Hindi:
                    result = "Hindi";
                    break;
                case GoogleEngine.Language.Hungarian:
                    result = "Hungarian";
                    break;
                case GoogleEngine.Language.Icelandic:
                    result = "Icelandic";
                    break;
                case GoogleEngine.Language.Indonesian:
                    result = "Indonesian";
                    break;
                case GoogleEngine.Language.Italian:
                    result = "Italian";
                    break;
                case GoogleEngine.Language.Japanese:
                    result = "Japanese";
                    break;
                case GoogleEngine.Language.Kannada:
                    result = "Kannada";
                    break;
                case GoogleEngine.Language.Khmer:
                    result = "Khmer";
                    break;
                case GoogleEngine.Language.Korean:
                    result = "Korean";
                    break;
                case GoogleEngine.Language.Lao:
                    result = "Lao";
                    break;
                case GoogleEngine.Language.Latvian:
                    result = "Latvian";
                    break;
                case GoogleEngine.Language.Lithuanian:
                    result = "Lithuanian";
                    break;
                case GoogleEngine.Language.Macedonian:
                    result = "Macedonian";
                    break;
                case GoogleEngine.Language.Malay:
                    result = "Malay";
                    break;
                case GoogleEngine.Language.Malayalam:
                    result = "Malayalam";
                    break;
                case GoogleEngine.Language.Marathi:
                    result = "Marathi";
                    break;
                case GoogleEngine.Language.Nepali:
                    result = "Nepali";
                    break;
                case GoogleEngine.Language.Norwegian:
                    result = "Norwegian";
                    break;
                case GoogleEngine.Language.Persian:
                    result = "Persian";
                    break;
                case GoogleEngine.Language.Polish:
                    result = "Polish";
                    break;
                case GoogleEngine.Language.Portuguese:
                    result = "Portuguese";
                    break;
                case GoogleEngine.Language.Punjabi:
                    result = "Punjabi";
                    break;
                case GoogleEngine.Language.Romanian:
                    result = "Romanian";
                    break;
                case GoogleEngine.Language.Russian:
                    result = "Russian";
                    break;
                // Russian (old spelling), Serbian (Cyrillic) and Serbian (Latin) are the only
                // texts in this switch that differ from the member names.
                case GoogleEngine.Language.RussianOldSpelling:
                    result = "Russian (old spelling)";
                    break;
                case GoogleEngine.Language.SerbianCyrillic:
                    result = "Serbian (Cyrillic)";
                    break;
                case GoogleEngine.Language.SerbianLatin:
                    result = "Serbian (Latin)";
                    break;
                case GoogleEngine.Language.Slovak:
                    result = "Slovak";
                    break;
                case GoogleEngine.Language.Slovenian:
                    result = "Slovenian";
                    break;
                case GoogleEngine.Language.Spanish:
                    result = "Spanish";
                    break;
                case GoogleEngine.Language.Swedish:
                    result = "Swedish";
                    break;
                case GoogleEngine.Language.Tamil:
                    result = "Tamil";
                    break;
                case GoogleEngine.Language.Telugu:
                    result = "Telugu";
                    break;
                case GoogleEngine.Language.Thai:
                    result = "Thai";
                    break;
                case GoogleEngine.Language.Turkish:
                    result = "Turkish";
                    break;
                case GoogleEngine.Language.Ukrainian:
                    result = "Ukrainian";
                    break;
                case GoogleEngine.Language.Vietnamese:
                    result = "Vietnamese";
                    break;
                case GoogleEngine.Language.Yiddish:
                    result = "Yiddish";
                    break;
                // For an undefined integer value, ToString gives its digits, so (Language)99
                // yields 99. A defined member without a case yields its member name.
                default:
                    result = language.ToString();
                    break;
            }

            return result;
        }
    }
}
