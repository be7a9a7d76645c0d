using System.Collections.Generic;
using System.Xml;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>The notes members BrataTec's delayed release calls: a user's note added to a quote.</summary>
    public static partial class NotesHelper
    {
        /// <summary>One note: its text, when and by whom it was written, and its kind.</summary>
        public class NoteData
        {
            public NoteData(string text, string time, string userName, NoteTypes noteType)
            {
                Text = text;
                Time = time;
                UserName = userName;
                NoteType = noteType;
            }

            public string Text { get; }
            public string Time { get; }
            public string UserName { get; }
            public NoteTypes NoteType { get; }
        }

        /// <summary>
        /// Adds the notes to the quote's notes field (notes/note1 .. note6; a kind past Note6 goes to
        /// note1, the general notes): in v1 the text is appended to the field, in v2 as a part with
        /// its text, time and user. An empty note is skipped.
        /// </summary>
        public static void UpdateQuoteNotes(clsQuotation quote, NoteStructureVersion noteStructure, string userName, List<NoteData> notes)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(string.IsNullOrEmpty(quote.Notes) ? "<notes/>" : quote.Notes);
            foreach (NoteData note in notes)
            {
                if (string.IsNullOrEmpty(note.Text))
                    continue;
                string name = "note" + (note.NoteType <= NoteTypes.Note6 ? (int)note.NoteType + 1 : 1);
                XmlNode field = doc.DocumentElement.SelectSingleNode(name) ?? doc.DocumentElement.AppendChild(doc.CreateElement(name));
                if (noteStructure == NoteStructureVersion.v1)
                {
                    field.InnerText = string.IsNullOrEmpty(field.InnerText) ? note.Text : field.InnerText + " " + note.Text;
                    continue;
                }
                XmlElement part = doc.CreateElement("part");
                part.AppendChild(doc.CreateElement("text")).InnerText = note.Text;
                part.AppendChild(doc.CreateElement("time")).InnerText = note.Time;
                part.AppendChild(doc.CreateElement("user")).InnerText = note.UserName ?? userName;
                field.AppendChild(part);
            }
            quote.Notes = doc.OuterXml;
        }
    }
}
