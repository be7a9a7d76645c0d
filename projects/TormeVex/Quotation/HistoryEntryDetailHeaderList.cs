using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The changes a save made, by history group, in the order they were found (XML by XmlSerializer).</summary>
    public class HistoryEntryDetailHeaderList : List<HistoryEntryDetailHeader>
    {
        /// <summary>Adds the field's change under its group's header (made on its first change).</summary>
        public void AddHistoryEntryDetail(string groupName, HistoryDetailHandling handling, string fieldName, string oldValue, string newValue)
        {
            HistoryEntryDetailHeader header = Find(h => h.GroupName == groupName);
            if (header == null)
            {
                header = new HistoryEntryDetailHeader { GroupName = groupName };
                Add(header);
            }
            header.Details.Add(new HistoryEntryDetail { FieldName = fieldName, Handling = handling, OldValue = oldValue, NewValue = newValue });
        }

        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

    }
}
