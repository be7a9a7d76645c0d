namespace TormeVex.ActiveReports
{
    /// <summary>
    /// Every option is nullable, so null means the option was not given and the exporter's default
    /// applies.
    /// </summary>
    public class HTMLExportOptions
    {
        #region Constructors
        #endregion

        #region Properties

        /// <summary>
        /// This property defines the method used for creating bookmarks in the output.
        /// </summary>
        public BookmarkStyles? BookmarkStyle { get; set; }

        /// <summary>
        /// This property defines the character set to use in the output.
        /// </summary>
        public HtmlCharacterSet? CharacterSet { get; set; }

        /// <summary>
        /// This property determines whether or not a frameset page will be created
        /// </summary>
        public bool? CreateFramesetPage { get; set; }

        /// <summary>
        /// This property determines whether or not a Html header and footer will be
        /// included for the output.
        /// </summary>
        public bool? IncludeHtmlHeader { get; set; }

        /// <summary>
        /// This property determines whether or not to include page margins in the output.
        /// </summary>
        public bool? IncludePageMargins { get; set; }

        /// <summary>
        /// This property determines whether or not to output multiple pages or a single 
        /// long page of report information.
        /// </summary>
        public bool? MultiPage { get; set; }

        /// <summary>
        /// This property determines what HTML version is output.  DynamicHtml outputs
        /// version 4.0.  LegacyHtml outputs version 3.2 (or the lowest requested;
        /// e.g., it will produce version 1.0 if a bookmarkstyle of Html is selected
        /// since that option required an absolute minimum of 1.0.
        /// This is ignored prompting/printing or if creating a frames non-html page.
        /// </summary>
        public HtmlOutputType? OutputType { get; set; }

        /// <summary>
        /// This property determines whether or not to include the Pagination
        /// hyperlinks.
        /// </summary>
        public bool? Pagination { get; set; }

        /// <summary>
        /// This property determines whether or not to remove vertical space between
        /// sections.
        /// </summary>
        public bool? RemoveVerticalSpace { get; set; }

        /// <summary>
        /// This property allows you to specify a title for the HTML output.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets a page range to export.
        /// </summary>
        public string PageRange { get; set; }

        #endregion

        #region Enums

        /// <summary>
        /// The values are given explicitly so that stored or cast integers keep their meaning.
        /// </summary>
        public enum BookmarkStyles
        {
            /// <summary>
            /// No bookmark information is included in the document.
            /// </summary>
            None = 0,
            /// <summary>
            /// The output contains Html anchor tag bookmarks that are 
            /// recognized by hyperlinks and browser history.
            /// </summary>
            Html = 1
        }
        /// <summary>
        /// These members have no explicit values, so inserting or reordering them changes the
        /// underlying integers of all later members.
        /// </summary>
        public enum HtmlCharacterSet
        {
            /// <summary>
            /// Big 5, a Chinese Character set.
            /// </summary>
            Big5,

            /// <summary>
            /// A Japanese Character set, Extended UNIX EUC
            /// </summary>
            EucJp,

            /// <summary>
            /// A Chinese Character set, China GB2312 base 64
            /// </summary>
            HzGb2312,

            /// <summary>
            /// IBM/MS-DOS code page 850
            /// </summary>
            Ibm850,

            /// <summary>
            /// A Japanese Character set, ISO2022JP
            /// </summary>
            Iso2022Jp,

            /// <summary>
            /// A Korean Character set, ISO2022KR
            /// </summary>
            Iso2022Kr,

            /// <summary>
            /// ISO Latin 1
            /// </summary>
            Iso8859_1,

            /// <summary>
            /// ISO Latin 2
            /// </summary>
            Iso8859_2,

            /// <summary>
            /// ISO 8859-5 = Cyrillic/Slavic
            /// </summary>
            Iso8859_5,

            /// <summary>
            /// ISO 8859-6 = Arabic
            /// </summary>
            Iso8859_6,

            /// <summary>
            /// KOI8-R = Cyrillic Russian/Slavic
            /// </summary>
            Koi8r,

            /// <summary>
            /// Korean KSC5601
            /// </summary>
            Ksc5601,

            /// <summary>
            /// Shift-JIS - A JAPANESE Character set, ASCII & JAPANESE
            /// </summary>
            ShiftJis,

            /// <summary>
            /// 16 bit UCS-4 (2-byte) unicode byte ordering
            /// </summary>
            UnicodeUtf16,

            /// <summary>
            /// 8 bit UCS-4 (3-byte) unicode 8 bit hex output
            /// </summary>
            UnicodeUtf8
        }

        #endregion

        #region Methods
        #endregion

        /// <summary>
        /// DynamicHtml is 0, so a default-initialized value is DynamicHtml and not LegacyHtml.
        /// </summary>
        public enum HtmlOutputType
        {
            /// <summary>
            /// Outputs version 4.0/Dynamic HTML.
            /// </summary>
            DynamicHtml,

            /// <summary>
            /// Will output the minimum version of HTML necessary to display a 
            /// given finite set of features.
            /// </summary>
            LegacyHtml
        }
    }
}
