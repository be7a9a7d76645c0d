using System.Collections.Generic;
using System.Xml.Linq;

namespace TormeVex
{
    public partial class EmailMessageGroup
    {
        private readonly List<EmailMessageList> m_oLists = new List<EmailMessageList>();

        /// <summary>Adds the messages of one mull window group.</summary>
        public void Add(EmailMessageList messages)
        {
            m_oLists.Add(messages);
        }

        /// <summary>The group as XML: one list a mull window group, one message element a message (its text).</summary>
        public string GetSerialization()
        {
            XElement group = new XElement("EmailMessageGroup");
            foreach (EmailMessageList list in m_oLists)
            {
                XElement listElement = new XElement("EmailMessageList");
                foreach (object message in list)
                    listElement.Add(new XElement("EmailMessage", message == null ? string.Empty : message.ToString()));
                group.Add(listElement);
            }
            return group.ToString(SaveOptions.DisableFormatting);
        }
    }
}
