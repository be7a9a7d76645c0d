using System.Xml;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public partial class Glass
    {
        /// <summary>The grille bars that lie on this glass.</summary>
        public GrilleBarList GrilleBars { get; } = new GrilleBarList();

        /// <summary>Builds the glass's grille decorations: the renderer's (not rebuilt), so the glass keeps its bars as they are.</summary>
        public void CreateGrilleData()
        {
        }

        /// <summary>Writes the glass into its window's serialization: its number, place, size, shape, facing and bars, each a child whose Value the line item options read.</summary>
        public void GetSerialization(PKSerializationParams SerParams, XmlWriter writer)
        {
            writer.WriteStartElement("glass");
            WriteValue(writer, "glassnumber", GlassNumber.ToString());
            WriteValue(writer, "startx", SerParams.FloatToString(StartX));
            WriteValue(writer, "starty", SerParams.FloatToString(StartY));
            WriteValue(writer, "width", SerParams.FloatToString(Width));
            WriteValue(writer, "height", SerParams.FloatToString(Height));
            WriteValue(writer, "shape", GlassShape.ToString());
            WriteValue(writer, "facing", GlassFacing.ToString());
            foreach (GrilleBar bar in GrilleBars)
                bar.GetSerialization(SerParams.ForHashCode, writer);
            writer.WriteEndElement();
        }

        internal static void WriteValue(XmlWriter writer, string name, string value)
        {
            writer.WriteStartElement(name);
            writer.WriteAttributeString("Value", value);
            writer.WriteEndElement();
        }
    }
}
