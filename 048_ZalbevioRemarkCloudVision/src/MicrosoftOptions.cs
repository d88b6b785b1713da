/*
 * Configures which recognition languages are requested and turns the language enum into strings
 * for the rest of the program. Callers fill the Languages array. GetLanguages flattens such an
 * array into one delimited string. GetLanguageCode maps a single enum value to a short code, and
 * GetLanguageDisplayName maps it to a readable name, each through its own switch. The two switches
 * list the same members in the same order, so an added enum member needs a case in both; otherwise
 * it falls to the default and yields an empty string. The static methods share no state.
 */
using System;

namespace Zalbevio.Remark.Cloud.Vision
{
    public class MicrosoftOptions
    {
        /// <summary>
        /// Stays null until a caller assigns it; GetLanguages treats null the same as an empty
        /// array, and both give an empty string. Duplicates are not removed, so a language listed
        /// twice appears twice in the joined string.
        /// </summary>
        public MicrosoftEngine.Language[] Languages;

        /// <summary>
        /// Appends each value followed by the delimiter, then cuts off the trailing delimiter. The
        /// enum is converted with its ToString, so the pieces are enum member names, not the codes
        /// from GetLanguageCode. For example, [English, German] with "," first builds
        /// "English,German," and then returns "English,German".
        /// </summary>
        internal static string GetLanguages(MicrosoftEngine.Language[] languages, string delimiter = ",")
        {
            // Starting from String.Empty means a null or empty array returns an empty string,
            // never null.
            var result = String.Empty;

            // ReSharper disable once UseNullPropagation
            if (languages != null)
            {
                // Each += allocates a new string holding everything built so far, so the work
                // grows with the square of the array length.
                foreach (var item in languages)
                {
                    // A numeric value that matches no named member would appear here as its
                    // digits, because enum ToString falls back to the number.
                    result += item + delimiter;
                }

                // Guards the trim: after an empty array nothing was appended, and Substring with
                // the resulting negative length would throw ArgumentOutOfRangeException.
                if (result.Length > 0)
                {
                    // Removes exactly one trailing delimiter. The delimiter must not be null,
                    // because its Length is read here. With an empty delimiter nothing is removed
                    // and the names run together, for example "EnglishGerman".
                    result = result.Substring(0, result.Length - delimiter.Length);
                }
            }

            return result;
        }

        /// <summary>
        /// Maps one language to its short code through a switch, with no lookup table or caching.
        /// Most results are two letters, but some are three, such as "ast", "ceb" and "fil", and
        /// some carry a script subtag, so callers must not assume a fixed length. Any value without
        /// a case, such as an integer cast to the enum, returns an empty string instead of
        /// throwing.
        /// </summary>
        public static string GetLanguageCode(MicrosoftEngine.Language language)
        {
            string result;

            // Each case assigns result and breaks, with no fallthrough, so the order of the cases
            // never changes the outcome.
            switch (language)
            {
                case MicrosoftEngine.Language.Afrikaans:
                    result = "af";
                    break;
                case MicrosoftEngine.Language.Albanian:
                    result = "sq";
                    break;
                case MicrosoftEngine.Language.Arabic:
                    result = "ar";
                    break;
                case MicrosoftEngine.Language.Asturian:
                    result = "ast";
                    break;
                case MicrosoftEngine.Language.Basque:
                    result = "eu";
                    break;
                case MicrosoftEngine.Language.Bislama:
                    result = "bi";
                    break;
                case MicrosoftEngine.Language.Breton:
                    result = "br";
                    break;
                case MicrosoftEngine.Language.Catalan:
                    result = "ca";
                    break;
                case MicrosoftEngine.Language.Cebuano:
                    result = "ceb";
                    break;
                case MicrosoftEngine.Language.Chamorro:
                    result = "ch";
                    break;
                // Chinese has no plain code here. The two members differ only by script subtag,
                // "zh-Hans" versus "zh-Hant", so the caller's choice of enum member decides which
                // script is requested.
                case MicrosoftEngine.Language.ChineseSimplified:
                    result = "zh-Hans";
                    break;
                case MicrosoftEngine.Language.ChineseTraditional:
                    result = "zh-Hant";
                    break;
                case MicrosoftEngine.Language.Cornish:
                    result = "kw";
                    break;
                case MicrosoftEngine.Language.Corsican:
                    result = "co";
                    break;
                // The member name mentions a script, but the code carries no script subtag, unlike
                // the Chinese and Serbian entries.
                case MicrosoftEngine.Language.CrimeanTatarLatin:
                    result = "crh";
                    break;
                case MicrosoftEngine.Language.Czech:
                    result = "cs";
                    break;
                case MicrosoftEngine.Language.Danish:
                    result = "da";
                    break;
                case MicrosoftEngine.Language.Dutch:
                    result = "nl";
                    break;
                // English maps to a bare language code with no region part, so regional variants
                // are not distinguished.
                case MicrosoftEngine.Language.English:
                    result = "en";
                    break;
                case MicrosoftEngine.Language.Estonian:
                    result = "et";
                    break;
                case MicrosoftEngine.Language.Fijian:
                    result = "fj";
                    break;
                case MicrosoftEngine.Language.Filipino:
                    // This is a three-letter code, while its neighbours Fijian and Finnish map to
                    // two letters.
                    result = "fil";
                    break;
                case MicrosoftEngine.Language.Finnish:
                    result = "fi";
                    break;
                case MicrosoftEngine.Language.French:
                    result = "fr";
                    break;
                case MicrosoftEngine.Language.Friulian:
                    result = "fur";
                    break;
                case MicrosoftEngine.Language.Galician:
                    result = "gl";
                    break;
                case MicrosoftEngine.Language.German:
                    result = "de";
                    break;
                case MicrosoftEngine.Language.Gilbertese:
                    result = "gil";
                    break;
                case MicrosoftEngine.Language.Greek:
                    result = "el";
                    break;
                case MicrosoftEngine.Language.Greenlandic:
                    result = "kl";
                    break;
                case MicrosoftEngine.Language.HaitianCreole:
                    result = "ht";
                    break;
                case MicrosoftEngine.Language.Hani:
                    result = "hni";
                    break;
                // Like the other members ending in Latin, this maps to a bare code; the script is
                // implied by the member, not written into the string.
                case MicrosoftEngine.Language.HmongDawLatin:
                    result = "mww";
                    break;
                case MicrosoftEngine.Language.Hungarian:
                    result = "hu";
                    break;
                case MicrosoftEngine.Language.Indonesian:
                    result = "id";
                    break;
                case MicrosoftEngine.Language.Interlingua:
                    result = "ia";
                    break;
                case MicrosoftEngine.Language.InuktitutLatin:
                    result = "iu";
                    break;
                case MicrosoftEngine.Language.Irish:
                    result = "ga";
                    break;
                case MicrosoftEngine.Language.Italian:
                    result = "it";
                    break;
                case MicrosoftEngine.Language.Japanese:
                    result = "ja";
                    break;
                case MicrosoftEngine.Language.Javanese:
                    result = "jv";
                    break;
                // Kiche sits before Kabuverdianu, so the cases are not strictly alphabetical;
                // don't rely on sort order when searching for a member.
                case MicrosoftEngine.Language.Kiche:
                    result = "quc";
                    break;
                case MicrosoftEngine.Language.Kabuverdianu:
                    result = "kea";
                    break;
                case MicrosoftEngine.Language.KachinLatin:
                    result = "kac";
                    break;
                case MicrosoftEngine.Language.KaraKalpak:
                    result = "kaa";
                    break;
                case MicrosoftEngine.Language.Kashubian:
                    result = "csb";
                    break;
                case MicrosoftEngine.Language.Khasi:
                    result = "kha";
                    break;
                case MicrosoftEngine.Language.Korean:
                    result = "ko";
                    break;
                // KurdishLatin maps to a three-letter code, while neighbours such as Korean and
                // Luxembourgish use two.
                case MicrosoftEngine.Language.KurdishLatin:
                    result = "kur";
                    break;
                case MicrosoftEngine.Language.Luxembourgish:
                    result = "lb";
                    break;
                case MicrosoftEngine.Language.MalayLatin:
                    result = "ms";
                    break;
                case MicrosoftEngine.Language.Manx:
                    result = "gv";
                    break;
                case MicrosoftEngine.Language.Neapolitan:
                    result = "nap";
                    break;
                case MicrosoftEngine.Language.Norwegian:
                    result = "no";
                    break;
                case MicrosoftEngine.Language.Occitan:
                    result = "oc";
                    break;
                case MicrosoftEngine.Language.Polish:
                    result = "pl";
                    break;
                case MicrosoftEngine.Language.Portuguese:
                    result = "pt";
                    break;
                case MicrosoftEngine.Language.Romanian:
                    result = "ro";
                    break;
                case MicrosoftEngine.Language.Romansh:
                    result = "rm";
                    break;
                case MicrosoftEngine.Language.Russian:
                    result = "ru";
                    break;
                case MicrosoftEngine.Language.Scots:
                    result = "sco";
                    break;
                case MicrosoftEngine.Language.ScottishGaelic:
                    result = "gd";
                    break;
                // The two Serbian members share the language part and differ only by script
                // subtag, "sr-Cyrl" versus "sr-Latn"; neither method returns a plain "sr".
                case MicrosoftEngine.Language.SerbianCyrillic:
                    result = "sr-Cyrl";
                    break;
                case MicrosoftEngine.Language.SerbianLatin:
                    result = "sr-Latn";
                    break;
                case MicrosoftEngine.Language.Slovak:
                    result = "sk";
                    break;
                // Slovenian maps to three letters, while Slovak just above maps to two. The
                // result's length depends on the member alone, not on any rule.
                case MicrosoftEngine.Language.Slovenian:
                    result = "slv";
                    break;
                case MicrosoftEngine.Language.Spanish:
                    result = "es";
                    break;
                case MicrosoftEngine.Language.SwahiliLatin:
                    result = "sw";
                    break;
                case MicrosoftEngine.Language.Swedish:
                    result = "sv";
                    break;
                case MicrosoftEngine.Language.TatarLatin:
                    result = "tat";
                    break;
                case MicrosoftEngine.Language.Tetum:
                    result = "tet";
                    break;
                case MicrosoftEngine.Language.Turkish:
                    result = "tr";
                    break;
                case MicrosoftEngine.Language.UpperSorbian:
                    result = "hsb";
                    break;
                case MicrosoftEngine.Language.UzbekLatin:
                    result = "uz";
                    break;
                // The member name contains the non-ASCII letter ü, which C# allows in identifiers.
                // Any code naming this case must use that exact character, or it will not compile.
                case MicrosoftEngine.Language.Volapük:
                    result = "vo";
                    break;
                case MicrosoftEngine.Language.Walser:
                    result = "wae";
                    break;
                case MicrosoftEngine.Language.WesternFrisian:
                    result = "fy";
                    break;
                case MicrosoftEngine.Language.YucatecMaya:
                    result = "yua";
                    break;
                case MicrosoftEngine.Language.Zhuang:
                    result = "za";
                    break;
                case MicrosoftEngine.Language.Zulu:
                    result = "zu";
                    break;
                // Reached by any value without a case above. The empty string lets callers detect
                // an unknown language with string.IsNullOrEmpty instead of catching an exception.
                default:
                    result = string.Empty;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Maps one language to an English display name, using a switch parallel to
        /// GetLanguageCode. Most names are the member name with spaces between its capitalised
        /// parts, so ChineseSimplified gives "Chinese Simplified". A few names add punctuation the
        /// identifier cannot hold. Unknown values give an empty string, so a caller building a list
        /// can skip blanks.
        /// </summary>
        public static string GetLanguageDisplayName(MicrosoftEngine.Language language)
        {
            string result;

            switch (language)
            {
                case MicrosoftEngine.Language.Afrikaans:
                    result = "Afrikaans";
                    break;
                case MicrosoftEngine.Language.Albanian:
                    result = "Albanian";
                    break;
                case MicrosoftEngine.Language.Arabic:
                    result = "Arabic";
                    break;
                case MicrosoftEngine.Language.Asturian:
                    result = "Asturian";
                    break;
                case MicrosoftEngine.Language.Basque:
                    result = "Basque";
                    break;
                case MicrosoftEngine.Language.Bislama:
                    result = "Bislama";
                    break;
                case MicrosoftEngine.Language.Breton:
                    result = "Breton";
                    break;
                case MicrosoftEngine.Language.Catalan:
                    result = "Catalan";
                    break;
                case MicrosoftEngine.Language.Cebuano:
                    result = "Cebuano";
                    break;
                case MicrosoftEngine.Language.Chamorro:
                    result = "Chamorro";
                    break;
                // The spaced text is written out by hand, not derived from the identifier, so
                // renaming a member leaves its display text unchanged.
                case MicrosoftEngine.Language.ChineseSimplified:
                    result = "Chinese Simplified";
                    break;
                case MicrosoftEngine.Language.ChineseTraditional:
                    result = "Chinese Traditional";
                    break;
                case MicrosoftEngine.Language.Cornish:
                    result = "Cornish";
                    break;
                case MicrosoftEngine.Language.Corsican:
                    result = "Corsican";
                    break;
                case MicrosoftEngine.Language.CrimeanTatarLatin:
                    result = "Crimean Tatar Latin";
                    break;
                case MicrosoftEngine.Language.Czech:
                    result = "Czech";
                    break;
                case MicrosoftEngine.Language.Danish:
                    result = "Danish";
                    break;
                case MicrosoftEngine.Language.Dutch:
                    result = "Dutch";
                    break;
                case MicrosoftEngine.Language.English:
                    result = "English";
                    break;
                case MicrosoftEngine.Language.Estonian:
                    result = "Estonian";
                    break;
                case MicrosoftEngine.Language.Fijian:
                    result = "Fijian";
                    break;
                case MicrosoftEngine.Language.Filipino:
                    result = "Filipino";
                    break;
                case MicrosoftEngine.Language.Finnish:
                    result = "Finnish";
                    break;
                case MicrosoftEngine.Language.French:
                    result = "French";
                    break;
                case MicrosoftEngine.Language.Friulian:
                    result = "Friulian";
                    break;
                case MicrosoftEngine.Language.Galician:
                    result = "Galician";
                    break;
                case MicrosoftEngine.Language.German:
                    result = "German";
                    break;
                case MicrosoftEngine.Language.Gilbertese:
                    result = "Gilbertese";
                    break;
                case MicrosoftEngine.Language.Greek:
                    result = "Greek";
                    break;
                case MicrosoftEngine.Language.Greenlandic:
                    result = "Greenlandic";
                    break;
                case MicrosoftEngine.Language.HaitianCreole:
                    result = "Haitian Creole";
                    break;
                case MicrosoftEngine.Language.Hani:
                    result = "Hani";
                    break;
                case MicrosoftEngine.Language.HmongDawLatin:
                    result = "Hmong Daw Latin";
                    break;
                case MicrosoftEngine.Language.Hungarian:
                    result = "Hungarian";
                    break;
                case MicrosoftEngine.Language.Indonesian:
                    result = "Indonesian";
                    break;
                case MicrosoftEngine.Language.Interlingua:
                    result = "Interlingua";
                    break;
                case MicrosoftEngine.Language.InuktitutLatin:
                    result = "Inuktitut Latin";
                    break;
                case MicrosoftEngine.Language.Irish:
                    result = "Irish";
                    break;
                case MicrosoftEngine.Language.Italian:
                    result = "Italian";
                    break;
                case MicrosoftEngine.Language.Japanese:
                    result = "Japanese";
                    break;
                case MicrosoftEngine.Language.Javanese:
                    result = "Javanese";
                    break;
                // The apostrophes exist only in this text, because an identifier cannot contain
                // them, so this name cannot be rebuilt by splitting the member name.
                case MicrosoftEngine.Language.Kiche:
                    result = "K'iche'";
                    break;
                case MicrosoftEngine.Language.Kabuverdianu:
                    result = "Kabuverdianu";
                    break;
                case MicrosoftEngine.Language.KachinLatin:
                    result = "Kachin Latin";
                    break;
                // The display name is hyphenated although the member is plain camel case; this is
                // another name that differs from a simple split of the identifier.
                case MicrosoftEngine.Language.KaraKalpak:
                    result = "Kara-Kalpak";
                    break;
                case MicrosoftEngine.Language.Kashubian:
                    result = "Kashubian";
                    break;
                case MicrosoftEngine.Language.Khasi:
                    result = "Khasi";
                    break;
                case MicrosoftEngine.Language.Korean:
                    result = "Korean";
                    break;
                case MicrosoftEngine.Language.KurdishLatin:
                    result = "Kurdish Latin";
                    break;
                case MicrosoftEngine.Language.Luxembourgish:
                    result = "Luxembourgish";
                    break;
                case MicrosoftEngine.Language.MalayLatin:
                    result = "Malay Latin";
                    break;
                case MicrosoftEngine.Language.Manx:
                    result = "Manx";
                    break;
                case MicrosoftEngine.Language.Neapolitan:
                    result = "Neapolitan";
                    break;
                case MicrosoftEngine.Language.Norwegian:
                    result = "Norwegian";
                    break;
                case MicrosoftEngine.Language.Occitan:
                    result = "Occitan";
                    break;
                case MicrosoftEngine.Language.Polish:
                    result = "Polish";
                    break;
                case MicrosoftEngine.Language.Portuguese:
                    result = "Portuguese";
                    break;
                case MicrosoftEngine.Language.Romanian:
                    result = "Romanian";
                    break;
                case MicrosoftEngine.Language.Romansh:
                    result = "Romansh";
                    break;
                case MicrosoftEngine.Language.Russian:
                    result = "Russian";
                    break;
                case MicrosoftEngine.Language.Scots:
                    result = "Scots";
                    break;
                case MicrosoftEngine.Language.ScottishGaelic:
                    result = "Scottish Gaelic";
                    break;
                case MicrosoftEngine.Language.SerbianCyrillic:
                    result = "Serbian Cyrillic";
                    break;
                case MicrosoftEngine.Language.SerbianLatin:
                    result = "Serbian Latin";
                    break;
                case MicrosoftEngine.Language.Slovak:
                    result = "Slovak";
                    break;
                case MicrosoftEngine.Language.Slovenian:
                    result = "Slovenian";
                    break;
                case MicrosoftEngine.Language.Spanish:
                    result = "Spanish";
                    break;
                case MicrosoftEngine.Language.SwahiliLatin:
                    result = "Swahili Latin";
                    break;
                case MicrosoftEngine.Language.Swedish:
                    result = "Swedish";
                    break;
                case MicrosoftEngine.Language.TatarLatin:
                    result = "Tatar Latin";
                    break;
                case MicrosoftEngine.Language.Tetum:
                    result = "Tetum";
                    break;
                case MicrosoftEngine.Language.Turkish:
                    result = "Turkish";
                    break;
                case MicrosoftEngine.Language.UpperSorbian:
                    result = "Upper Sorbian";
                    break;
                case MicrosoftEngine.Language.UzbekLatin:
                    result = "Uzbek Latin";
                    break;
                // Both the identifier and the text keep the ü, so the output is not ASCII-only,
                // and anything writing it out needs an encoding that can represent that character.
                case MicrosoftEngine.Language.Volapük:
                    result = "Volapük";
                    break;
                case MicrosoftEngine.Language.Walser:
                    result = "Walser";
                    break;
                case MicrosoftEngine.Language.WesternFrisian:
                    result = "Western Frisian";
                    break;
                case MicrosoftEngine.Language.YucatecMaya:
                    result = "Yucatec Maya";
                    break;
                case MicrosoftEngine.Language.Zhuang:
                    result = "Zhuang";
                    break;
                case MicrosoftEngine.Language.Zulu:
                    result = "Zulu";
                    break;
                // Uses the same empty-string fallback as GetLanguageCode, so both methods treat
                // unknown values the same way.
                default:
                    result = string.Empty;
                    break;
            }

            return result;
        }
    }
}
