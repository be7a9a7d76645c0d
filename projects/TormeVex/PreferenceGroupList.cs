using System.Collections.Generic;
using System.Xml;
using WeltaRia.Data;

namespace TormeVex
{
    /// <summary>The preference groups a configurator session shows and updates.</summary>
    public partial class PreferenceGroupList : List<PreferenceGroup>
    {
        /// <summary>Writes each group with its name, brand and headers (PreferenceGroupHelper reads them back).</summary>
        public void WriteXML(XmlWriter writer)
        {
            foreach (PreferenceGroup group in this)
            {
                writer.WriteStartElement("Group");
                writer.WriteAttributeString("Name", group.GroupName ?? string.Empty);
                writer.WriteAttributeString("BrandID", group.BrandID.ToString());
                group.Headers.WriteXML(writer);
                writer.WriteEndElement();
            }
        }
    }
}
