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
            GetQuestionSerialization(writer, new PKSerializationParams { ForHashCode = true });
        }

        /// <summary>
        /// Writes the mull's extensible questions as the line item options read them: under questions,
        /// each one's display name, ID and backend name, then its answer's ID and name, or its text value.
        /// A hash code's (or a standard's) form leaves out the names and the question's ID, which is
        /// made anew each time the question is loaded.
        /// </summary>
        public void GetQuestionSerialization(XmlWriter writer, PKSerializationParams SerParams)
        {
            if (Questions == null)
                return;
            writer.WriteStartElement("questions");
            foreach (ExtensibleMullQuestion q in Questions)
            {
                writer.WriteStartElement("question");
                if (!SerParams.ForHashCode)
                {
                    Glass.WriteValue(writer, "displayname", q.DisplayName ?? string.Empty);
                    Glass.WriteValue(writer, "questionid", q.QuestionID.ToString());
                }
                Glass.WriteValue(writer, "backendname", q.BackendName ?? string.Empty);
                ExtensibleMullAnswer answer = q.CurrentAnswer as ExtensibleMullAnswer;
                if (answer != null)
                {
                    Glass.WriteValue(writer, "currentanswer", answer.IntID.ToString());
                    if (!SerParams.ForHashCode)
                        Glass.WriteValue(writer, "currentanswername", answer.DisplayName ?? string.Empty);
                }
                else
                    Glass.WriteValue(writer, "currentstringvalue", q.CurrentStringValue ?? string.Empty);
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }
    }
}
