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

        /// <summary>Writes the glass into its window's serialization: its number, place, size and bars.</summary>
        public void GetSerialization(PKSerializationParams SerParams, XmlWriter writer)
        {
            writer.WriteStartElement("glass");
            writer.WriteAttributeString("Number", GlassNumber.ToString());
            writer.WriteAttributeString("StartX", SerParams.FloatToString(StartX));
            writer.WriteAttributeString("StartY", SerParams.FloatToString(StartY));
            writer.WriteAttributeString("Width", SerParams.FloatToString(Width));
            writer.WriteAttributeString("Height", SerParams.FloatToString(Height));
            foreach (GrilleBar bar in GrilleBars)
                bar.GetSerialization(SerParams.ForHashCode, writer);
            writer.WriteEndElement();
        }
    }
}
