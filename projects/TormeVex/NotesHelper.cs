using System.Xml;

namespace TormeVex
{
    /// <summary>Reads a quote's or line's notes field: &lt;notes&gt;&lt;note1&gt;..&lt;/note1&gt;..&lt;note6&gt;..&lt;/note6&gt;&lt;/notes&gt;.</summary>
    public static partial class NotesHelper
    {
        /// <summary>The text of note field noteNumber (notes/noteN); empty when the field is missing.</summary>
        public static string GetTextFromNotesField(string notesField, int noteNumber)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(notesField);
            XmlNode note = doc.SelectSingleNode("notes/note" + noteNumber.ToString());
            return note == null ? string.Empty : note.InnerText;
        }

        /// <summary>
        /// v2 when a note field holds parts (notes/noteN/part, each with its &lt;text&gt;), else v1
        /// (each note field is plain text).
        /// </summary>
        public static NoteStructureVersion GetDataStructure(XmlDocument notes)
        {
            return notes.SelectSingleNode("notes/*/*") != null ? NoteStructureVersion.v2 : NoteStructureVersion.v1;
        }
    }
}
