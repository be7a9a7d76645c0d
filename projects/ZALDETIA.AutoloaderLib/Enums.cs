/*
 * Defines three int-backed enums that give names to numeric codes: operating system languages,
 * processor architectures and processor families. The numbers themselves carry meaning, so an
 * integer cast to one of these types keeps its value. A number with no matching member still casts
 * without error, but it prints as the bare number and fails Enum.IsDefined. The types do not refer
 * to each other and hold no state.
 */
using System.Xml.Serialization;
namespace ZALDETIA.AutoloaderLib {
    /// <summary>
    /// List of Operating System supported languages
    /// </summary>
    public enum OSLanguageType:int {
        /// <summary>
        /// The three small values are base language numbers, and regional variants below add
        /// multiples of 1024 to them. For example, Arabic 1 gives Arabic_Saudi_Arabia 1025 and
        /// Arabic_Iraq 2049 (2 × 1024 + 1), and English 9 gives English_US 1033 and English_UK
        /// 2057.
        /// </summary>
        Arabic = 1,
        Chinese = 4,
        English = 9,
        /// <summary>
        /// The numbering is sparse: values such as 1064 or 1067 have no member, so casting them
        /// yields an unnamed value.
        /// </summary>
        Arabic_Saudi_Arabia = 1025,
        Bulgarian = 1026,
        Catalan = 1027,
        Chinese_Taiwan = 1028,
        Czech = 1029,
        Danish = 1030,
        German = 1031,
        Greek = 1032,
        English_US = 1033,
        Spanish_TraditionalSort = 1034,
        Finnish = 1035,
        French_France = 1036,
        Hebrew = 1037,
        Hungarian = 1038,
        Icelandic = 1039,
        Italian_Italy = 1040,
        Japanese = 1041,
        Korean = 1042,
        Dutch_Netherlands = 1043,
        Norwegian_Bokmal = 1044,
        Polish = 1045,
        Portuguese_Brazil = 1046,
        Rhaeto_Romanic = 1047,
        Romanian = 1048,
        Russian = 1049,
        Croatian = 1050,
        Slovak = 1051,
        Albanian = 1052,
        Swedish = 1053,
        Thai = 1054,
        Turkish = 1055,
        Urdu = 1056,
        Indonesian = 1057,
        Ukrainian = 1058,
        Belarusian = 1059,
        Slovenian = 1060,
        Estonian = 1061,
        Latvian = 1062,
        Lithuanian = 1063,
        Farsi = 1065,
        Vietnamese = 1066,
        Basque = 1069,
        Sorbian = 1070,
        Macedonian_Fyrom = 1071,
        Sutu = 1072,
        Tsonga = 1073,
        Tswana = 1074,
        Xhosa = 1076,
        Zulu = 1077,
        Afrikaans = 1078,
        Faeroese = 1080,
        Hindi = 1081,
        Maltese = 1082,
        Gaelic = 1084,
        Yiddish = 1085,
        Malay_Malaysia = 1086,
        /// <summary>
        /// Variants of the same base lie in different blocks of 1024, so members sharing a base are
        /// not adjacent in value; value % 1024 lines them up, e.g. Spanish_PuertoRico 20490 % 1024
        /// = 10, the same remainder as Spanish_TraditionalSort 1034.
        /// </summary>
        Arabic_Iraq = 2049,
        Chinese_RRC = 2052,
        German_Switzerland = 2055,
        English_UK = 2057,
        Spanish_Mexico = 2058,
        French_Belgium = 2060,
        Italian_Switzerland = 2064,
        Dutch_Belgium = 2067,
        Norwegian_Nynorsk = 2068,
        Portuguese_Portugal = 2070,
        Romanian_Moldova = 2072,
        Russian_Moldova = 2073,
        Serbian_Latin = 2074,
        Swedish_Finland = 2077,
        Arabic_Egypt = 3073,
        Chinese_HongKong = 3076,
        German_Austria = 3079,
        English_Australia = 3081,
        Spanish_InternationalSort = 3082,
        French_Canada = 3084,
        Serbian_Cyrillic = 3098,
        Arabic_Libya = 4097,
        Chinese_Singapore = 4100,
        German_Luxembourg = 4103,
        English_Canada = 4105,
        Spanish_Guatemala = 4106,
        French_Switzerland = 4108,
        Arabic_Algeria = 5121,
        German_Liechtenstein = 5127,
        English_NewZealand = 5129,
        Spanish_CostaRica = 5130,
        French_Luxembourg = 5132,
        Arabic_Morocco = 6145,
        English_Ireland = 6153,
        Spanish_Panama = 6154,
        Arabic_Tunisia = 7169,
        English_SouthAfrica = 7177,
        Spanish_DominicanRepublic = 7178,
        Arabic_Oman = 8193,
        English_Jamaica = 8201,
        Spanish_Venezuela = 8202,
        Arabic_Yemen = 9217,
        Spanish_Colombia = 9226,
        Arabic_Syria = 10241,
        English_Belize = 10249,
        Spanish_Peru = 10250,
        Arabic_Jordan = 11265,
        English_Trinidad = 11273,
        Spanish_Argentina = 11274,
        Arabic_Lebanon = 12289,
        Spanish_Ecuador = 12298,
        Arabic_Kuwait = 13313,
        Spanish_Chile = 13322,
        Arabic_UAE = 14337,
        Spanish_Uruguay = 14346,
        Arabic_Bahrain = 15361,
        Spanish_Paraguay = 15370,
        Arabic_Qatar = 16385,
        Spanish_Bolivia = 16394,
        Spanish_ElSalvador = 17418,
        Spanish_Honduras = 18442,
        Spanish_Nicaragua = 19466,
        Spanish_PuertoRico = 20490
    }

    /// <summary>
    /// List of Operating System architecture types
    /// </summary>
    public enum ProcessorArchitectureType:int { 
        /// <summary>
        /// No explicit values are given, so members number from 0 in declaration order: x86 = 0,
        /// MIPS = 1, Alpha = 2, PowerPC = 3. Inserting or reordering a member changes the numbers
        /// of every member after it.
        /// </summary>
        x86,
        MIPS,
        Alpha,
        PowerPC
    }

    /// <summary>
    /// List of processor configurations
    /// </summary>
    public enum ProcessorFamilyType:int { 
        /// <summary>
        /// Numbering starts at 1, so the enum's default value 0 names no member. Names that would
        /// begin with a digit take a leading underscore, since C# identifiers cannot start with a
        /// digit.
        /// </summary>
        Other = 1,
        Unknown = 2,
        _8086 = 3,
        _80286 = 4,
        _80386 = 5,
        _80486 = 6,
        _8087 = 7,
        _80287 = 8,
        _80387 = 9,
        _80487 = 10,
        PentiumFamily = 11,
        PentiumPro = 12,
        PentiumII = 13,
        PentiumMMX = 14,
        Celeron = 15,
        PentiumIIXeon = 16,
        PentiumIII = 17,
        M1Family = 18,
        M2Family = 19,
        K5Family = 20,
        K6Family = 21,
        K6_2 = 22,
        K6_III = 23,
        Athlon = 24,
        PowerPCFamily = 25,
        PowerPC601 = 26,
        PowerPC603 = 27,
        PowerPC603Plus = 28,
        PowerPC604 = 29,
        AlphaFamily = 30,
        MIPSFamily = 31,
        SPARCFamily = 32,
        _68040 = 33,
        _68xxxFamily = 34,
        _68000 = 35,
        _68010 = 36,
        _68020 = 37,
        _68030 = 38,
        HobbitFamily = 39,
        Weitek = 40,
        PA_RISCFamily = 41,
        V30Family = 42,
        /// <summary>
        /// Values run without gaps from 1 to 55 in declaration order, so PentiumIIIXeon is 43,
        /// after unrelated families, rather than next to PentiumIII at 17.
        /// </summary>
        PentiumIIIXeon = 43,
        AS400Family = 44,
        IBM390Family = 45,
        i860 = 46,
        i960 = 47,
        SH_3 = 48,
        SH_4 = 49,
        ARM = 50,
        StrongARM = 51,
        _6x86 = 52,
        MediaGX = 53,
        MII = 54,
        WinChip = 55
    }
}
