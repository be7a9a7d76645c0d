using System.Xml;

namespace WeltaRia
{
    public partial class Mull
    {
        /// <summary>
        /// Reads back the extensible questions GetQuestionSerialization wrote: each question of that
        /// ID takes the answer of that backend name; a question or answer the mull lacks is passed over.
        /// </summary>
        public void LoadQuestionSerialization(XmlNode node)
        {
            if (Questions == null)
                return;
            foreach (XmlNode questionNode in node.SelectNodes("xmullquestion"))
            {
                string id = questionNode.Attributes["ID"] == null ? null : questionNode.Attributes["ID"].Value;
                string value = questionNode.Attributes["Value"] == null ? null : questionNode.Attributes["Value"].Value;
                ExtensibleMullQuestion question = Questions.Find(q => q.IntQuestionID.ToString() == id);
                if (question != null && !string.IsNullOrEmpty(value) && question.Answers[value] != null)
                    question.CurrentAnswer = question.Answers[value];
            }
        }
    }
}
