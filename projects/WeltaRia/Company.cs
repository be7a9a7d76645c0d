/*
 * Holds one company's settings (name, log directory, working path, private bin path, debug flag
 * and ID) plus its IntegrationConfiguration. There are two ways in. LoadConfg reads a
 * configuration-file node and builds the IntegrationConfiguration from that same node.
 * LoadSerialization reads the element that GetSerialization writes. The serialized form nests the
 * configuration's own element inside the Company element. LoadSerialization recognises that nested
 * element by name and rebuilds the configuration from it, so the two serialization methods
 * round-trip.
 */
using System;
using System.Globalization;
using System.Text;
using System.Xml;

namespace WeltaRia
{
    public class Company
    {
        #region attributes
        /// <summary>
        /// Name of the root element written by GetSerialization.
        /// </summary>
        public const string SerializationName = "Company";

        private IntegrationConfiguration m_oIntegrationConfiguration = null;
        private string m_sLogDirectory = null;
        private string m_sCompanyName = null;
        private string m_sWorkingPath = null;
        /// <summary>
        /// Starts empty rather than null; either way GetSerialization omits the element.
        /// </summary>
        private string m_sPrivateBinPath = string.Empty;

        private bool m_bDebug = false;
        /// <summary>
        /// The ID element is written even when this was never assigned.
        /// </summary>
        private Guid m_gID = Guid.Empty;
        #endregion
        #region attributes

        public IntegrationConfiguration config
        {
            get { return m_oIntegrationConfiguration; }
            set { m_oIntegrationConfiguration = value; }
        }

        public string CompanyName
        {
            get { return m_sCompanyName; }
            set { m_sCompanyName = value; }
        }

        public string LogDirectory
        {
            get { return m_sLogDirectory; }
            set { m_sLogDirectory = value; }
        }

        public string WorkingPath
        {
            get { return m_sWorkingPath; }
            set { m_sWorkingPath = value; }
        }

        public string PrivateBinPath
        {
            get { return m_sPrivateBinPath; }
            // Only the two load methods in this class assign it.
            private set { m_sPrivateBinPath = value; }
        }

        public bool Debug
        {
            get { return m_bDebug; }
            set { m_bDebug = value; }
        }

        public Guid ID
        {
            get { return m_gID; }
            set { m_gID = value; }
        }

        #endregion
        #region methods

        /// <summary>
        /// This method loads of a configure file and sets the required parameters 
        /// so that a client will know how to work within the Paradigm Plus world
        /// </summary>
        public void LoadConfg(XmlNode node, PlatformOptions Platform, bool IntegrationObjectsDefaultEnable64Bit)
        {
            // get all settings from the XML config file
            XmlNode xmlSetting = node.SelectSingleNode("CompanyName");
            // Each setting is optional; a missing element leaves the field's current value in
            // place.
            if (xmlSetting != null)
                m_sCompanyName = xmlSetting.InnerText;

            xmlSetting = node.SelectSingleNode("LogDirectory");
            if (xmlSetting != null)
                m_sLogDirectory = xmlSetting.InnerText;

            xmlSetting = node.SelectSingleNode("Debug");
            // bool.Parse accepts only true or false (any case) and throws FormatException
            // otherwise. LoadSerialization instead uses TryParse and ignores bad text.
            if (xmlSetting != null)
                m_bDebug = bool.Parse(xmlSetting.InnerText);

            xmlSetting = node.SelectSingleNode("WorkingPath");
            if (xmlSetting != null)
                m_sWorkingPath = xmlSetting.InnerText;

            xmlSetting = node.SelectSingleNode("PrivateBinPath");
            if (xmlSetting != null)
                m_sPrivateBinPath = xmlSetting.InnerText;

            //create configuration object
            this.config = new IntegrationConfiguration(node, Platform, IntegrationObjectsDefaultEnable64Bit);
        }


        /// <summary>
        /// This returns the serialized version of the Company entity in the 
        /// PDP IA Configuration System
        /// </summary>
        /// <returns>string XML</returns>
        public string GetSerialization()
        {
            // No declaration, no indentation and Auto conformance produce a bare element that can
            // be embedded in larger XML.
            XmlWriterSettings oSettings = new XmlWriterSettings();
            oSettings.Indent = false;
            oSettings.OmitXmlDeclaration = true;
            oSettings.ConformanceLevel = ConformanceLevel.Auto;

            StringBuilder oSb = new StringBuilder();

            // Disposing the writer flushes buffered output into the StringBuilder, so the text is
            // read only after the using block.
            using (XmlWriter oWriter = XmlWriter.Create(oSb, oSettings))
            {
                this.GetSerialization(oWriter);
            }

            return oSb.ToString();
        }

        /// <summary>
        /// This returns the serialized version of the Company entity 
        /// in the PDP IA Configuration System
        /// </summary>
        /// <param name="writer">The writer to populate</param>
        public void GetSerialization(XmlWriter writer)
        {
            CultureInfo culture = CultureInfo.InvariantCulture;

            // Children are written in a fixed order, but LoadSerialization matches them by name,
            // so order does not matter when reading.
            writer.WriteStartElement(SerializationName);

            if (!string.IsNullOrEmpty(this.CompanyName))
            {
                writer.WriteStartElement("CompanyName");
                writer.WriteString(this.CompanyName);
                writer.WriteEndElement();
            }

            if (this.config != null)
            {
                this.config.GetSerialization(writer);
            }

            // Debug is written only when true. A fresh Company loaded from this output therefore
            // keeps its default of false.
            if (this.Debug)
            {
                writer.WriteStartElement("Debug");
                writer.WriteString(this.Debug.ToString());
                writer.WriteEndElement();
            }

            writer.WriteStartElement("ID");
            // Uses the default hyphenated Guid format, which the Guid string constructor in
            // LoadSerialization parses back.
            writer.WriteString(this.ID.ToString());
            writer.WriteEndElement();

            if (!string.IsNullOrEmpty(this.LogDirectory))
            {
                writer.WriteStartElement("LogDirectory");
                writer.WriteString(this.LogDirectory);
                writer.WriteEndElement();
            }

            if (!string.IsNullOrEmpty(this.PrivateBinPath))
            {
                writer.WriteStartElement("PrivateBinPath");
                writer.WriteString(this.PrivateBinPath);
                writer.WriteEndElement();
            }

            if (!string.IsNullOrEmpty(this.WorkingPath))
            {
                writer.WriteStartElement("WorkingPath");
                writer.WriteString(this.WorkingPath);
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// This loads the values of the XML into the classes member variables
        /// </summary>
        /// <param name="xml">The XML to load</param>
        public void LoadSerialization(string xml)
        {
            // A null or empty string leaves the object unchanged; malformed XML makes LoadXml
            // throw XmlException.
            if (string.IsNullOrEmpty(xml)) return;

            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            // The document root is expected to be the Company element; its name is not checked.
            this.LoadSerialization(doc.DocumentElement);
        }

        /// <summary>
        /// This loads the values of the XML into the classes member variables
        /// </summary>
        /// <param name="rootNode">The XmlNode representing the Company</param>
        public void LoadSerialization(XmlNode rootNode)
        {
            // A null node is a no-op, so callers may pass the result of a failed lookup.
            if (rootNode == null) return;

            CultureInfo culture = CultureInfo.InvariantCulture;

            // Only direct element children are read. Text, whitespace and comment nodes and
            // unknown element names are skipped, and a repeated element overwrites the earlier
            // value.
            foreach (XmlNode node in rootNode.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element)
                {
                    switch (node.Name)
                    {
                        case "CompanyName":
                            this.CompanyName = node.InnerText;
                            break;
                        case "Debug":
                            bool bValue;
                            // Unparsable text leaves Debug at its previous value instead of
                            // throwing.
                            if (!bool.TryParse(node.InnerText, out bValue)) break;
                            this.Debug = bValue;
                            break;
                        case "ID":
                            // The Guid constructor throws FormatException if the text is not a
                            // valid Guid, which ends the load part-way.
                            this.ID = new Guid(node.InnerText);
                            break;
                        case "LogDirectory":
                            this.LogDirectory = node.InnerText;
                            break;
                        case "PrivateBinPath":
                            this.PrivateBinPath = node.InnerText;
                            break;
                        case "WorkingPath":
                            this.WorkingPath = node.InnerText;
                            break;
                        default:
                            // The nested configuration replaces any existing one rather than
                            // merging with it. A new instance is built with the parameterless
                            // constructor and filled from this element.
                            if (node.Name == "IntegrationConfiguration")
                            {
                                this.config = new IntegrationConfiguration();
                                this.config.LoadSerialization(node);
                            }
                            break;
                    }
                }
            }
        }
        #endregion
    }
}
