// Stand-in for the ReportPrinting library (not served here): the fonts of report text.
using System.Drawing;

namespace ReportPrinting
{
    public class TextStyle
    {
        private readonly Font _font;

        /// <summary>The font, at Size plus SizeDelta points.</summary>
        internal Font Font => new Font(_font.FontFamily, Size + SizeDelta, _font.Style);

        public float Size { get; set; }
        public float SizeDelta { get; set; }
        public Brush Brush { get; set; } = Brushes.Black;
        public Brush BackgroundBrush { get; set; }
        /// <summary>Space above and below the text, in inches.</summary>
        public float MarginTop { get; set; }
        public float MarginBottom { get; set; }

        private TextStyle(Font font)
        {
            _font = font;
            Size = font.Size;
        }

        public static TextStyle Normal { get; private set; }
        public static TextStyle Heading1 { get; private set; }
        public static TextStyle Heading2 { get; private set; }
        public static TextStyle TableHeader { get; private set; }
        public static TextStyle TableRow { get; private set; }

        static TextStyle()
        {
            ResetStyles();
        }

        /// <summary>Puts every style back to its default font.</summary>
        public static void ResetStyles()
        {
            Normal = new TextStyle(new Font(FontFamily.GenericSansSerif, 9f));
            Heading1 = new TextStyle(new Font(FontFamily.GenericSansSerif, 14f, FontStyle.Bold));
            Heading2 = new TextStyle(new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold));
            TableHeader = new TextStyle(new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Bold));
            TableRow = new TextStyle(new Font(FontFamily.GenericSansSerif, 9f));
        }
    }
}
