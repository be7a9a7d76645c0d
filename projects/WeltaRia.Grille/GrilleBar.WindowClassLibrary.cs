using System.Globalization;
using System.Xml;

namespace WeltaRia
{
    public partial class GrilleBar
    {
        /// <summary>Writes the bar's type and drawn ends into a window's serialization, each a child whose Value the line item options read.</summary>
        public void GetSerialization(bool ForHashCode, XmlWriter writer)
        {
            writer.WriteStartElement("grillebar");
            Glass.WriteValue(writer, "grillebartype", ((int)GrilleBarType).ToString());
            Glass.WriteValue(writer, "drawstartx", DrawStartX.ToString("R", CultureInfo.InvariantCulture));
            Glass.WriteValue(writer, "drawstarty", DrawStartY.ToString("R", CultureInfo.InvariantCulture));
            Glass.WriteValue(writer, "drawendx", DrawEndX.ToString("R", CultureInfo.InvariantCulture));
            Glass.WriteValue(writer, "drawendy", DrawEndY.ToString("R", CultureInfo.InvariantCulture));
            writer.WriteEndElement();
        }
    }
}
