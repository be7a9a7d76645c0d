/*
 * Writes a batch's six properties as child elements of one "Batch" element, for the view's report
 * data.
 */
using System;
using System.Text;
using System.Xml;
using TormeVex;

namespace ZALDETIA.View
{
    /// <summary>The batch a view's items are released in, written into the view's report data.</summary>
    public class ViewBatch
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Notes { get; set; } = string.Empty;
        public DateTime StartDate { get; set; }
        public DateTime CompletionDate { get; set; }
        public int MasterScheduleID { get; set; }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("Batch");
            // ID and MasterScheduleID use the current culture's ToString.
            writer.WriteElementString("ID", ID.ToString());
            // A null Name or Notes is written as an empty element.
            writer.WriteElementString("Name", Name ?? string.Empty);
            writer.WriteElementString("Notes", Notes ?? string.Empty);
            // ToShortDateString drops the time of day and uses the current culture's format.
            writer.WriteElementString("StartDate", StartDate.ToShortDateString());
            writer.WriteElementString("CompletionDate", CompletionDate.ToShortDateString());
            writer.WriteElementString("MasterScheduleID", MasterScheduleID.ToString());
            writer.WriteEndElement();
            // The text reaches the StringBuilder only once the writer is flushed, so this must
            // come before reading sb.
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }
    }
}
