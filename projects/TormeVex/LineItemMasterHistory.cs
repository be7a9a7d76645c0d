/*
 * Writes a line item master's history snapshot to an XML string and reads it back.
 * GetSerialization writes one LineItemMasterHistory element holding the master's attributes, then
 * the master's HistoryGroups, then one LineItem child per line with its own HistoryGroups.
 * LoadSerialization walks that same shape in reverse and fills this object's properties and
 * collections.
 */
using System;
using System.Globalization;
using System.Text;
using System.Xml;

namespace TormeVex
{
    /// <summary>
    /// The history snapshot of a line item master and its lines, stored as XML with the master so
    /// that the next save can tell what changed.
    /// </summary>
    public class LineItemMasterHistory
    {
        public int LineNumberForDisplay { get; set; }
        public bool AllLinesCanceled { get; set; }
        public HistoryGroups History { get; } = new HistoryGroups();
        /// <summary>
        /// Keyed by line item ID, so loading two LineItem elements with the same ID keeps only the
        /// later one.
        /// </summary>
        public LineItemHistoryCollection LineItemHistory { get; } = new LineItemHistoryCollection();

        public string GetSerialization()
        {
            StringBuilder xml = new StringBuilder();
            // The writer is disposed before xml.ToString(), which flushes the last elements into
            // the builder. The result is a fragment with no XML declaration.
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                writer.WriteStartElement("LineItemMasterHistory");
                // Numbers are written with the invariant culture so LoadSerialization's int.Parse
                // reads them back the same way on any machine. For example, 1500 is written as
                // "1500", never "1,500".
                writer.WriteAttributeString("LineNumber", LineNumberForDisplay.ToString(CultureInfo.InvariantCulture));
                writer.WriteAttributeString("AllLinesCanceled", XmlConvert.ToString(AllLinesCanceled));
                History.Write(writer);
                foreach (LineItemHistory line in LineItemHistory.Values)
                {
                    writer.WriteStartElement("LineItem");
                    writer.WriteAttributeString("ID", line.LineItemID.ToString());
                    writer.WriteAttributeString("Number", line.LineNumber.ToString(CultureInfo.InvariantCulture));
                    writer.WriteAttributeString("Canceled", XmlConvert.ToString(line.Canceled));
                    line.History.Write(writer);
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return xml.ToString();
        }

        /// <summary>
        /// Adds to the current History and LineItemHistory rather than clearing them first, so it
        /// is meant for a fresh object. A missing or malformed attribute throws: int.Parse,
        /// XmlConvert.ToBoolean and new Guid all reject the empty string that GetAttribute returns
        /// for an absent attribute.
        /// </summary>
        public void LoadSerialization(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            XmlElement root = doc.DocumentElement;
            LineNumberForDisplay = int.Parse(root.GetAttribute("LineNumber"), CultureInfo.InvariantCulture);
            AllLinesCanceled = XmlConvert.ToBoolean(root.GetAttribute("AllLinesCanceled"));
            History.Read(root);
            foreach (XmlNode node in root.ChildNodes)
            {
                // Only LineItem elements become lines; any other child of the root is skipped
                // here.
                if (node is XmlElement element && element.Name == "LineItem")
                {
                    // AddLineItemHistory stores the line under its ID, replacing any earlier entry
                    // with that ID, and returns it so the flag and history can be filled in.
                    LineItemHistory line = LineItemHistory.AddLineItemHistory(new Guid(element.GetAttribute("ID")), int.Parse(element.GetAttribute("Number"), CultureInfo.InvariantCulture));
                    line.Canceled = XmlConvert.ToBoolean(element.GetAttribute("Canceled"));
                    line.History.Read(element);
                }
            }
        }
    }
}
