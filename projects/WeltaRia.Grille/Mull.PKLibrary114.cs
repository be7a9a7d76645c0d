using System.Xml;

namespace WeltaRia
{
    public partial class Mull
    {
        /// <summary>
        /// Reads back the extensible questions GetQuestionSerialization wrote: each question of that
        /// backend name takes the answer of that ID, or the text value; a question or answer the mull lacks is passed over.
        /// </summary>
        public void LoadQuestionSerialization(XmlNode node)
        {
            if (Questions == null)
                return;
            foreach (XmlNode questionNode in node.SelectNodes("questions/question"))
            {
                XmlNode backendName = questionNode.SelectSingleNode("backendname");
                ExtensibleMullQuestion question = backendName == null ? null : Questions[backendName.Attributes[0].Value];
                if (question == null)
                    continue;
                XmlNode answerNode = questionNode.SelectSingleNode("currentanswer");
                XmlNode stringNode = questionNode.SelectSingleNode("currentstringvalue");
                if (answerNode != null && question.Answers.AnswerWithID(int.Parse(answerNode.Attributes[0].Value)) != null)
                    question.CurrentAnswer = question.Answers.AnswerWithID(int.Parse(answerNode.Attributes[0].Value));
                else if (stringNode != null)
                    question.CurrentStringValue = stringNode.Attributes[0].Value;
            }
        }
    }
}
