using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Represents all the new quote questions in a coherent, human-readable format
    /// that doesn't require decyphering by all business layer classes.
    /// </summary>
    public class NewQuoteQuestionsConfig
    {
        /// <summary>
        /// The root element that child nodes existing beneath in the config XML
        /// </summary>
        public const string NEW_QUOTE_QUES_ROOT = "NewQuoteQuestions";

        /// <summary>
        /// The child node beneath the ROOT
        /// </summary>
        public const string QUESTION_NODE = "Question";

        /// <summary>
        /// The root element that child nodes existing beneath in the client/user XML
        /// </summary>
        public const string NEW_QUOTE_ANS_ROOT = "NewQuoteQuestionValues";

        /// <summary>
        /// Available new quote questions
        /// </summary>
        private List<NewQuoteQuestion> m_lstQuestions;

        /// <summary>
        /// Read Only access to all the questions
        /// </summary>
        public IReadOnlyList<NewQuoteQuestion> Questions
        {
            get { return m_lstQuestions; }
        }

        /// <summary>
        /// Instantiates the new quote questions from the client/user XML
        /// </summary>
        /// <param name="XML">Client/user XML blob</param>
        public NewQuoteQuestionsConfig(string XML)
        {
            m_lstQuestions = new List<NewQuoteQuestion>();
            LoadXML(XML);
        }

        /// <summary>
        /// Parses the new quote questions from the client/user XMl
        /// </summary>
        /// <param name="XML"></param>
        private void LoadXML(string XML)
        {
            XmlDocument node = new XmlDocument();
            // With no resolver, external DTDs and entities are never fetched while parsing.
            // Malformed XML throws XmlException out of the constructor.
            node.XmlResolver = null;
            node.LoadXml(XML);
            NewQuoteQuestion ques;

            if (node.DocumentElement != null)
            {
                foreach (XmlNode oneNode in node.DocumentElement.ChildNodes)
                {
                    // Only children named exactly "Question" become questions; everything else
                    // under the root is ignored. Each question receives its own node's outer XML
                    // to parse.
                    switch (oneNode.Name)
                    {
                        case QUESTION_NODE:
                            ques = new NewQuoteQuestion(oneNode.OuterXml);
                            m_lstQuestions.Add(ques);
                            break;
                    }
                }
            }
        }
    }
}
