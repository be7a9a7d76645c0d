using System.Drawing;

namespace TormeVex
{
    /// <summary>How a line is drawn in the quote's line list; the programming points may set it.</summary>
    public class LineItemStyle
    {
        public Color BackColor { get; set; }
    }
}
