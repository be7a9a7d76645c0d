// Stand-in for the ReportPrinting library (not served here): the fonts of report text.
using System.Drawing;

namespace ReportPrinting
{
    public class TextStyle
    {
        public Font Font { get; private set; }

        private TextStyle(Font font)
        {
            Font = font;
        }

        public static TextStyle Normal { get; private set; }
        public static TextStyle Heading1 { get; private set; }
        public static TextStyle TableHeader { get; private set; }

        static TextStyle()
        {
            ResetStyles();
        }

        /// <summary>Puts every style back to its default font.</summary>
        public static void ResetStyles()
        {
            Normal = new TextStyle(new Font(FontFamily.GenericSansSerif, 9f));
            Heading1 = new TextStyle(new Font(FontFamily.GenericSansSerif, 14f, FontStyle.Bold));
            TableHeader = new TextStyle(new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Bold));
        }
    }
}
