using System.Collections.Generic;
using System.Xml;

namespace TormeVex
{
    /// <summary>
    /// A snapshot of an object's fields for its change history, in groups by backend name. Two
    /// snapshots are compared group by group and field by field; the XML form is
    /// &lt;Group Name=".." Display=".."&gt;&lt;Entry Name=".." BackendName=".." Handling=".."&gt;value&lt;/Entry&gt;...&lt;/Group&gt;.
    /// </summary>
    public class HistoryGroups : Dictionary<string, HistoryGroup>
    {
        /// <summary>Adds an empty group (replacing one of the same backend name) and returns it.</summary>
        public HistoryGroup CreateGroup(string displayName, string backendName)
        {
            HistoryGroup group = new HistoryGroup { DisplayName = displayName, BackendName = backendName };
            this[backendName] = group;
            return group;
        }

        internal void Write(XmlWriter writer)
        {
            foreach (HistoryGroup group in Values)
            {
                writer.WriteStartElement("Group");
                writer.WriteAttributeString("Name", group.BackendName);
                writer.WriteAttributeString("Display", group.DisplayName);
                foreach (HistoryData data in group.HistoryEntries.Values)
                    data.Write(writer);
                writer.WriteEndElement();
            }
        }

        internal void Read(XmlElement parent)
        {
            foreach (XmlNode node in parent.ChildNodes)
            {
                if (!(node is XmlElement element) || element.Name != "Group")
                    continue;
                HistoryGroup group = CreateGroup(element.GetAttribute("Display"), element.GetAttribute("Name"));
                foreach (XmlElement entry in element.GetElementsByTagName("Entry"))
                {
                    HistoryData data = HistoryData.Read(entry);
                    group.HistoryEntries[data.BackendName] = data;
                }
            }
        }
    }
}
