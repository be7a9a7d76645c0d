using System.Xml;

namespace ZALDETIA.View
{
    /// <summary>One value of a view row, as the text shown; ValueDiffers marks a value that differs
    /// from the row above (grouped display).</summary>
    public class ViewValue : IViewValue
    {
        public ViewValue()
        {
            Value = string.Empty;
        }

        public ViewValue(string value)
        {
            Value = value ?? string.Empty;
        }

        public string Value { get; set; }

        public bool ValueDiffers { get; set; }

        public IViewValue CloneMe()
        {
            return new ViewValue(Value) { ValueDiffers = ValueDiffers };
        }

        public string GetSerialization()
        {
            return "<value differs=\"" + ValueDiffers + "\">" + System.Security.SecurityElement.Escape(Value) + "</value>";
        }

        public string LoadSerialization(XmlNode Node)
        {
            Value = Node.InnerText;
            XmlAttribute differs = Node.Attributes?["differs"];
            ValueDiffers = differs != null && differs.Value == bool.TrueString;
            return string.Empty;
        }
    }
}
