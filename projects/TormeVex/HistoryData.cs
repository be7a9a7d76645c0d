/*
 * Holds one field of a history snapshot, and writes it to or reads it from one Entry element of
 * the snapshot XML.
 */
using System.Xml;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>One value of a history snapshot: a field's display and backend names, its value as text and how a change of it is shown.</summary>
    public class HistoryData
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public string Data { get; set; }
        public HistoryDetailHandling Handling { get; set; }

        /// <summary>
        /// The Name attribute takes DisplayName, and a null Data is written as empty text, so it
        /// reads back as an empty string rather than null.
        /// </summary>
        internal void Write(XmlWriter writer)
        {
            writer.WriteStartElement("Entry");
            writer.WriteAttributeString("Name", DisplayName);
            writer.WriteAttributeString("BackendName", BackendName);
            writer.WriteAttributeString("Handling", Handling.ToString());
            writer.WriteString(Data ?? string.Empty);
            writer.WriteEndElement();
        }

        /// <summary>
        /// An Entry without BackendName uses its Name as the backend name; Enum.Parse throws when
        /// Handling is missing or does not parse, and Write's ToString output parses back.
        /// </summary>
        internal static HistoryData Read(XmlElement element)
        {
            return new HistoryData
            {
                DisplayName = element.GetAttribute("Name"),
                BackendName = element.HasAttribute("BackendName") ? element.GetAttribute("BackendName") : element.GetAttribute("Name"),
                Handling = (HistoryDetailHandling)System.Enum.Parse(typeof(HistoryDetailHandling), element.GetAttribute("Handling")),
                Data = element.InnerText
            };
        }
    }
}
