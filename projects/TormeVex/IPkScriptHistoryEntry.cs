/*
 * Describes one script history entry: an index, a source, an optional rule ID, an action and keyed
 * string extras. It can write itself as an XML string, to an XmlWriter or under a parent node, and
 * can load from an XML string.
 */
using System.Collections.Generic;
using System.Xml;

namespace TormeVex
{
    public interface IPkScriptHistoryEntry
    {
        int Index { get; set; }
        string Source { get; set; }
        int? RuleID { get; set; }
        string Action { get; set; }
        Dictionary<string, string> AdditionalData { get; }

        void SetValue(string key, string value);
        string GetValue(string key);
        IEnumerable<string> SortDataFields(IEnumerable<string> fieldNames);
        string GetXmlSerialization();
        void WriteXmlSerialization(XmlWriter writer);
        XmlNode GetXmlSerialization(XmlNode parentNode);
        void LoadXmlSerialization(string xml);
    }
}
