using System;
using System.Text;
using System.Xml;
using TormeVex;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>Who chose the window's grille application.</summary>
        public virtual AnsweredBy GrilleAppAnsweredBy { get; set; }

        /// <summary>The stained glass the window holds.</summary>
        public virtual AStainedGlass StainedGlassObj { get; set; }

        /// <summary>The window reads back its text (GetSerialization's); the load's messages are returned.</summary>
        public virtual string LoadSerialization(string sXML, bool CheckPKUpdate)
        {
            return string.Empty;
        }

        /// <summary>The hash code of the window's standard text in a standard group.</summary>
        public int CalculateWindowStandardHashCode(Guid GroupID)
        {
            var text = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                GetSerialization(true, new PKSerializationParams { ForHashCode = true }, writer);
            }
            return StableHashCode(GroupID + text.ToString());
        }
    }
}
