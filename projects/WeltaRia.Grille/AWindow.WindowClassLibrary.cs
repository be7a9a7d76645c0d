using System;
using System.Xml;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>Writes the window into a window set's serialization (WeltaRia.WindowClassLibrary's Window).</summary>
        public virtual void GetSerialization(bool ForStandard, PKSerializationParams SerParams, XmlWriter myXmlTextWriter)
        {
        }

        /// <summary>Makes the mull the only one on that side (none when null).</summary>
        private static void SetMull(MullList side, Mull mull)
        {
            side.Clear();
            if (mull != null)
                side.Add(mull);
        }

        /// <summary>The window's places in its set's grid.</summary>
        public GridPositionList GridPositions { get; set; } = new GridPositionList();

        /// <summary>The standard the window was matched to (empty when none).</summary>
        public Guid StandardID { get; set; }

        public Guid GetStandardID()
        {
            return StandardID;
        }

        /// <summary>Writes the window's record ID (its WID) as the first element of its serialization.</summary>
        public void WriteRecordID(XmlWriter writer)
        {
            writer.WriteStartElement("wid");
            writer.WriteAttributeString("Value", WID.ToString());
            writer.WriteEndElement();
        }
    }
}
