// Stand-in for the report designer library's control types (no package serves it): called members only.
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    /// <summary>A control placed on a report section, positioned in inches.</summary>
    public class ARControl
    {
        public string Name { get; set; }
        public PointF Location { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        public bool Visible { get; set; } = true;
        public Color BackColor { get; set; } = Color.Transparent;
    }

    /// <summary>A control that shows a text in a style.</summary>
    public class TextControl : ARControl
    {
        public string Text { get; set; } = "";
        public Color ForeColor { get; set; } = Color.Black;
        public string Style { get; set; } = "";
    }

    public class Label : TextControl { }

    public class TextBox : TextControl { }

    public class CheckBox : TextControl { }

    public class Shape : ARControl { }

    public class Picture : ARControl
    {
        public Image Image { get; set; }
    }

    public enum BarCodeStyle
    {
        None,
        Code39,
        Code128
    }

    public class Barcode : ARControl
    {
        public string Text { get; set; } = "";
        public Color ForeColor { get; set; } = Color.Black;
        public BarCodeStyle Style { get; set; }
    }

    /// <summary>A band of the report holding controls.</summary>
    public class Section
    {
        public Color BackColor { get; set; } = Color.Transparent;
    }
}
