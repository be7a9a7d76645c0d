using System.Globalization;
using System.Xml;

namespace WeltaRia
{
    public partial class GrilleBar
    {
        /// <summary>Writes the bar's type and drawn ends into a window's serialization.</summary>
        public void GetSerialization(bool ForHashCode, XmlWriter writer)
        {
            writer.WriteStartElement("grillebar");
            writer.WriteAttributeString("Type", ((int)GrilleBarType).ToString());
            writer.WriteAttributeString("StartX", DrawStartX.ToString("R", CultureInfo.InvariantCulture));
            writer.WriteAttributeString("StartY", DrawStartY.ToString("R", CultureInfo.InvariantCulture));
            writer.WriteAttributeString("EndX", DrawEndX.ToString("R", CultureInfo.InvariantCulture));
            writer.WriteAttributeString("EndY", DrawEndY.ToString("R", CultureInfo.InvariantCulture));
            writer.WriteEndElement();
        }
    }
}
