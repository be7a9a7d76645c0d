using System.Xml;
using TormeVex;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public partial class Mull
    {
        public AnsweredBy MullMirrorAnsweredBy { get; set; } = AnsweredBy.UnAnswered;

        public AnsweredBy MullOptionAnsweredBy { get; set; } = AnsweredBy.UnAnswered;

        /// <summary>Whether the mull's width was typed rather than chosen from its answers.</summary>
        public bool IsCustom { get; set; }

        /// <summary>Whether the mull's chosen answer is a custom one.</summary>
        public bool MullCustomAnswer { get; set; }

        /// <summary>Writes the mull's extensible questions for a window set's standard.</summary>
        public void GetQuestionSerialization(ref XmlWriter writer)
        {
            GetQuestionSerialization(writer, new PKSerializationParams());
        }

        /// <summary>Writes the mull's extensible questions: each one's ID and current answer.</summary>
        public void GetQuestionSerialization(XmlWriter writer, PKSerializationParams SerParams)
        {
            if (Questions == null)
                return;
            foreach (ExtensibleMullQuestion q in Questions)
            {
                writer.WriteStartElement("xmullquestion");
                writer.WriteAttributeString("ID", q.IntQuestionID.ToString());
                writer.WriteAttributeString("Value", q.CurrentAnswerBackendName ?? string.Empty);
                writer.WriteEndElement();
            }
        }
    }
}
