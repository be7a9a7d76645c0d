/*
 * Writes a group's headers as nested Header, Question and Answer elements for the preference XML.
 */
using System.Collections.Generic;
using System.Xml;

namespace WeltaRia
{
    /// <summary>The headers of a preference group.</summary>
    public class clsPrefHeaderList : List<clsPrefHeader>
    {
        /// <summary>
        /// Writes each header with its questions and their answers, as
        /// TormeVex.PreferenceGroupHelper.LoadAllDataFromXml reads them back.
        /// </summary>
        public void WriteXML(XmlWriter writer)
        {
            // Writes elements only, with no document start or end, so it runs inside an open
            // element, as PreferenceGroupList.WriteXML does within each Group.
            foreach (clsPrefHeader header in this)
            {
                writer.WriteStartElement("Header");
                // A null name is written as an empty string, and the reader gets it back as empty,
                // not null.
                writer.WriteAttributeString("Name", header.Name ?? string.Empty);
                foreach (clsPrefQuestion question in header.Questions)
                {
                    writer.WriteStartElement("Question");
                    writer.WriteAttributeString("Name", question.Name ?? string.Empty);
                    writer.WriteAttributeString("Type", question.QuestionType.ToString());
                    foreach (clsPrefAnswer answer in question.Answers)
                    {
                        writer.WriteStartElement("Answer");
                        writer.WriteAttributeString("Name", answer.Name ?? string.Empty);
                        writer.WriteAttributeString("Value", answer.Value ?? string.Empty);
                        // bool.ToString writes "True" or "False", and the reader treats only
                        // "False" as hidden.
                        writer.WriteAttributeString("Visible", answer.Visible.ToString());
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
        }
    }
}
