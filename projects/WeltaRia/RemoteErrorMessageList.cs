using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace WeltaRia
{
    /// <summary>The errors the remoting host keeps for the vendor system until it reads them (RemoteErrorMessages).</summary>
    public class RemoteErrorMessageList : List<string>
    {
        public void AddErrorMessage(string Message)
        {
            Add(Message);
        }

        /// <summary>An Errors element with an Error element for each message.</summary>
        public string GetSerialization()
        {
            StringWriter oText = new StringWriter();
            using (XmlWriter oWriter = XmlWriter.Create(oText, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                oWriter.WriteStartElement("Errors");
                foreach (string sMessage in this)
                {
                    oWriter.WriteElementString("Error", sMessage);
                }
                oWriter.WriteEndElement();
            }
            return oText.ToString();
        }
    }
}
