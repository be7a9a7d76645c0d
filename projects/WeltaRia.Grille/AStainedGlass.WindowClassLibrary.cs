/*
 * Writes one XML element whose attributes carry the design name, the unit type and the total
 * thickness, and returns it as text without an XML declaration.
 */
using System.Text;
using System.Xml;

namespace WeltaRia
{
    public abstract partial class AStainedGlass
    {
        /// <summary>The stained glass as a window's serialization embeds it: its design, unit type and thickness.</summary>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            // Without OmitXmlDeclaration the returned text would begin with an XML declaration.
            XmlWriterSettings settings = new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment };
            using (XmlWriter writer = XmlWriter.Create(sb, settings))
            {
                writer.WriteStartElement("stainedglassdesign");
                writer.WriteAttributeString("DesignName", DesignName);
                // Written as the enum's number, not its name.
                writer.WriteAttributeString("UnitType", ((int)UnitType).ToString());
                writer.WriteAttributeString("TotalThickness", TotalThickness);
                writer.WriteEndElement();
            }
            // Read only after the using block has disposed the writer, which flushes its buffered
            // output into sb.
            return sb.ToString();
        }
    }
}
