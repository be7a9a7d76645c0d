using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class AShipDateExclusionMessage
    {
        /// <summary>Set from the row by CreateShipDateExclusionMessage; not in the XML (its enum names no members, which XmlSerializer refuses).</summary>
        [System.Xml.Serialization.XmlIgnore]
        public ShipDateExclusionTypes ExclusionType { get; set; }
        public List<Guid> LineItemIDs { get; set; } = new List<Guid>();

        /// <summary>Reads the message's own fields from the XML its type stores.</summary>
        public void LoadExtendedSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public long ID { get; set; }


    }
}
