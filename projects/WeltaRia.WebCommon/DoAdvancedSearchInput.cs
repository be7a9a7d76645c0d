/*
 * Carries the inputs for an advanced quote search (a pre-serialized field collection, the user ID,
 * an archive flag and a search context) and converts them to and from a small XML document.
 * GetSerialization embeds the field collection as raw XML and LoadSerialization reads it back
 * through InnerXml, so the two methods round-trip the same element names. The string constructor
 * loads a serialization, while the other constructor sets the properties directly.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;

namespace WeltaRia.WebCommon
{
    public class DoAdvancedSearchInput
    {
        public DoAdvancedSearchInput(String serializedInput)
        {
            // A null, empty or whitespace-only string leaves every property at its default instead
            // of reaching the XML parser.
            if (!String.IsNullOrWhiteSpace(serializedInput))
            {
                this.LoadSerialization(serializedInput);
            }
        }

        public DoAdvancedSearchInput(String serializedFieldCollection, Guid userID, Boolean searchArchive, QuoteSearchContext searchContext)
        {
            this.SerializedFieldCollection = serializedFieldCollection;
            this.UserID = userID;
            this.SearchArchive = searchArchive;
            this.SearchContext = searchContext;
        }

        #region Properties

            public String SerializedFieldCollection { get; set; }
            public Guid UserID { get; set; }
            public Boolean SearchArchive { get; set; }
            public QuoteSearchContext SearchContext { get; set; }

        #endregion

        public String GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;

            using (XmlWriter xmlWriter = XmlWriter.Create(sb, settings))
            {
                xmlWriter.WriteStartElement("DoAdvancedSearchInput");

                xmlWriter.WriteStartElement("SerializedFieldCollection");
                // Written raw, not escaped, so SerializedFieldCollection must already be
                // well-formed XML for the result to parse.
                xmlWriter.WriteRaw(this.SerializedFieldCollection);
                xmlWriter.WriteEndElement();

                xmlWriter.WriteElementString("UserID", this.UserID.ToString());
                // Boolean.ToString gives True or False, which Convert.ToBoolean accepts on load.
                xmlWriter.WriteElementString("SearchArchive", this.SearchArchive.ToString());
                // The context is stored as its integer value and cast back on load.
                xmlWriter.WriteElementString("SearchContext", Convert.ToInt32(this.SearchContext).ToString());

                xmlWriter.WriteEndElement();

                // Flush the XML
                xmlWriter.Flush();
                xmlWriter.Close();
            }

            // Return our serialization string
            return sb.ToString();
        }

        public void LoadSerialization(string serializedInput)
        {
            XmlDocument myXML = new XmlDocument();
            // A null resolver keeps the document from fetching external DTDs or entities.
            myXML.XmlResolver = null;
            myXML.LoadXml(serializedInput);

            // Non-element children are skipped and unknown element names ignored; a missing
            // element leaves its property unchanged.
            foreach (XmlNode node in myXML.DocumentElement)
            {
                if (node.NodeType != XmlNodeType.Element)
                {
                    continue;
                }

                switch (node.Name)
                {
                    case "SerializedFieldCollection":
                        this.SerializedFieldCollection = node.InnerXml;
                        break;
                    case "UserID":
                        this.UserID = new Guid(node.InnerText);
                        break;
                    case "SearchArchive":
                        this.SearchArchive = Convert.ToBoolean(node.InnerText);
                        break;
                    case "SearchContext":
                        this.SearchContext = (QuoteSearchContext)Convert.ToInt32(node.InnerText);
                        break;
                }
            }
        }
    }
}
