/*
 * Holds a company name, a Hashtable of string name/value settings and a list of IntegrationObject
 * entries. The XmlNode constructor parses a configuration-file node: CompanyName, the Name/Value
 * pairs under Settings, and each IntegrationObjects/IntegrationObject element. Each object's
 * required fields are checked and the object is kept or dropped according to the PlatformOptions
 * value. GetSerialization writes a different shape (ConfigSettings/ConfigSetting/Key/Value, then
 * the object list's own serialization), which LoadSerialization reads. The file format and the
 * serialized format therefore cannot be swapped for one another. The parameterless constructor
 * plus LoadSerialization is the path used when rebuilding from serialized XML.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Text;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// This configuration class is based off of the IA Configuration class laid out for Integration Agents
    /// </summary>
    [Serializable]
    public class IntegrationConfiguration
    {
        #region properties

        /// <summary>
        /// Root element name. Company.LoadSerialization matches this same literal to find a nested
        /// configuration.
        /// </summary>
        public const string SerializationName = "IntegrationConfiguration";

        #endregion
        #region attributes

        private string m_sCompanyName = null;
        /// <summary>
        /// Both load paths store string keys and string values; GetSerialization casts both back to
        /// string.
        /// </summary>
        private Hashtable m_alConfigSettings = null;
        private IntegrationObjectList m_alIntegrationObjects = null;

        #endregion
        #region constructors

        /// <summary>
        /// Creates empty collections so LoadConfigFile can add to them directly and
        /// LoadSerialization starts from empty state.
        /// </summary>
        public IntegrationConfiguration() : base()
        {
            m_alConfigSettings = new Hashtable();
            m_alIntegrationObjects = new IntegrationObjectList();
        }

        /// <summary>
        /// Loads a configuration file into the class
        /// </summary>
        /// <param name="node"></param>
        /// <param name="Platform"></param>
        /// <param name="IntegrationObjectsDefaultEnable64Bit"></param>
        public IntegrationConfiguration(XmlNode node, PlatformOptions Platform, bool IntegrationObjectsDefaultEnable64Bit)
            : this()
        {
            // The chained this() call runs first, so both collections exist before any entries are
            // added.
            LoadConfigFile(node, Platform, IntegrationObjectsDefaultEnable64Bit);
        }

        #endregion
        #region methods

        /// <summary>
        /// This is a collection of setting names accessible by a string index
        /// used for reporting debugging, database connections and other
        /// things that you might want to get nujmy with
        /// </summary>
        public System.Collections.Hashtable ConfigSettings
        {
            get
            {
                return this.m_alConfigSettings;
            }
            // Only LoadSerialization swaps in a new table; outside code can change the entries but
            // not replace the table.
            private set
            {
                m_alConfigSettings = value;
            }
        }

        /// <summary>
        /// This store the list of IntegrationObjects
        /// </summary>
        public IntegrationObjectList IntegrationObjects
        {
            get
            {
                return m_alIntegrationObjects;
            }
            // Accepts null; GetSerialization checks for null before writing the list.
            set
            {
                m_alIntegrationObjects = value;
            }

        }

        /// <summary>
        /// This is the company for whom the Client is being thunk for
        /// </summary>
        public string CompanyName
        {
            get
            {
                return m_sCompanyName;
            }
            set
            {
                m_sCompanyName = value;
            }

        }

        /// <summary>
        /// This loads the config settings and the list of agents from config settings
        /// </summary>
        /// <param name="node">This is the node of the XML document where the settings are</param>
        /// <param name="Platform">Determines what DLLs to load</param>
        /// <param name="IntegrationObjectsDefaultEnable64Bit">The initial value of Enable64Bit for all Integration Objects</param>
        /// <exception cref="Exception">"No integration object *blah*" - indicates that loading an integration object was not specified correctly in the config settings or not specified at all</exception>
        private void LoadConfigFile(XmlNode node, PlatformOptions Platform, bool IntegrationObjectsDefaultEnable64Bit)
        {
            // get all settings from the XML config file
            XmlNode xmlSetting = node.SelectSingleNode("CompanyName");
            // CompanyName is optional here, unlike the Settings element below.
            if (xmlSetting != null)
                m_sCompanyName = xmlSetting.InnerText;

            // get all the config settings
            XmlNode settings = node.SelectSingleNode("Settings");
            // Precondition: the Settings element must be present. Each element child of it must
            // contain Name and Value elements.
            foreach (XmlNode n in settings.ChildNodes)
            {
                if (n.NodeType == XmlNodeType.Element)
                {
                    // Hashtable.Add throws ArgumentException on a repeated Name, which aborts the
                    // whole load.
                    m_alConfigSettings.Add(n.SelectSingleNode("Name").InnerText, n.SelectSingleNode("Value").InnerText);
                }
            }

            //Get program running configurations
            foreach (XmlNode xmlSetting2 in node.SelectNodes("IntegrationObjects/IntegrationObject"))
            {
                IntegrationObject oIntegrationObject = new IntegrationObject();

                // These flags record the required fields. Assembly, Class, Name and
                // AssemblyLocation count only when their text is non-empty; ObjectType counts
                // whenever the element is present.
                bool bAssemblySpecified = false;
                bool bClassSpecified = false;
                bool bNameSpecified = false;
                bool bAssemblyLocation = false;
                bool bObjectTypeSpecified = false;
                // Nullable so that an absent element can be told apart from an explicit false;
                // absence falls back to the caller's default.
                bool? bEnable64Bit = null;

                foreach (XmlNode setting in xmlSetting2.ChildNodes)
                {
                    if (setting.NodeType == XmlNodeType.Element)
                    {
                        string sValue = setting.InnerText;

                        // Unknown element names are ignored. If an element appears twice, the
                        // later value overwrites the earlier one.
                        switch (setting.Name)
                        {
                            case "Assembly":
                                oIntegrationObject.Assembly = sValue;
                                bAssemblySpecified = !string.IsNullOrEmpty(sValue);
                                break;
                            case "Class":
                                oIntegrationObject.Class = sValue;
                                bClassSpecified = !string.IsNullOrEmpty(sValue);
                                break;
                            case "Name":
                                oIntegrationObject.Name = sValue;
                                bNameSpecified = !string.IsNullOrEmpty(sValue);
                                break;
                            case "AssemblyLocation":
                                oIntegrationObject.AssemblyLocation = sValue;
                                bAssemblyLocation = !string.IsNullOrEmpty(sValue);
                                break;
                            case "ObjectType":
                                // ObjectType is given as a number. int.Parse throws
                                // FormatException on other text, and the cast accepts any integer,
                                // even one that matches no named ObjectTypes member.
                                oIntegrationObject.ObjectType = (ObjectTypes)int.Parse(sValue);
                                bObjectTypeSpecified = true;
                                break;
                            case "Time":
                                oIntegrationObject.Time = int.Parse(sValue);
                                break;
                            case "ScheduledTime":
                                // Parsed with the current culture; for example 01:30:00 gives one
                                // hour thirty minutes.
                                oIntegrationObject.ScheduledTime = TimeSpan.Parse(sValue);
                                break;
                            case "RemotingServerName":
                                oIntegrationObject.RemotingServerName = sValue;
                                break;
                            case "RemotingTCPPort":
                                oIntegrationObject.RemotingTCPPort = int.Parse(sValue);
                                break;
                            case "WorkingPath":
                                oIntegrationObject.WorkingPath = sValue;
                                break;
                            case "UseAppDomain":
                                oIntegrationObject.UseAppDomain = bool.Parse(sValue);
                                break;
                            case "LockID":
                                oIntegrationObject.LockID = int.Parse(sValue);
                                break;
                            case "Enabled":
                                oIntegrationObject.Enabled = bool.Parse(sValue);
                                break;
                            case "ResetObjectAfterCycle":
                                oIntegrationObject.ResetObjectAfterCycle = bool.Parse(sValue);
                                break;
                            case "ResetObjectEveryXDays":
                                oIntegrationObject.ResetObjectEveryXDays = int.Parse(sValue);
                                break;
                            case "ResetObjectAtHHMM":
                                // Expects four digits in 24-hour form; for example 0730 parses to
                                // 07:30, and the date part of the result is discarded on the next
                                // step.
                                DateTime dt = DateTime.ParseExact(sValue, "HHmm", CultureInfo.InvariantCulture);
                                oIntegrationObject.ResetObjectAtHHMM = new TimeSpan(dt.Hour, dt.Minute, 0);
                                break;
                            case "ApartmentState":
                                // Enum.Parse matches the member name case-sensitively, for example
                                // STA or MTA, and also accepts a numeric string.
                                oIntegrationObject.ApartmentState = (System.Threading.ApartmentState)Enum.Parse(typeof(System.Threading.ApartmentState), sValue);
                                break;
                            case "VerboseDebugging":
                                oIntegrationObject.VerboseDebugging = bool.Parse(sValue);
                                break;
                            case "Enable64Bit":
                                bEnable64Bit = bool.Parse(sValue);
                                break;
                        }
                    }
                }

                // Validation runs only after all children are read, so element order inside
                // IntegrationObject is free. The checks run in sequence, so only the first missing
                // field is reported, with the offending element's XML in the message.
                if (!bAssemblySpecified)
                    throw new Exception("No integration object assembly specified in configuration file." + Environment.NewLine + xmlSetting2.OuterXml);

                if (!bClassSpecified)
                    throw new Exception("No integration object class specified in configuration file." + Environment.NewLine + xmlSetting2.OuterXml);

                if (!bNameSpecified)
                    throw new Exception("No integration object name specified in configuration file." + Environment.NewLine + xmlSetting2.OuterXml);

                if (!bAssemblyLocation)
                    throw new Exception("No integration object assembly location specified in configuration file." + Environment.NewLine + xmlSetting2.OuterXml);

                if (!bObjectTypeSpecified)
                    throw new Exception("No integration object type specified in configuration file." + Environment.NewLine + xmlSetting2.OuterXml);

                // For example, with no Enable64Bit element and a default of true, the object gets
                // true; an explicit false always wins.
                oIntegrationObject.Enable64Bit = bEnable64Bit == null ? IntegrationObjectsDefaultEnable64Bit : (bool)bEnable64Bit;

                //add agent to load into AppDomain
                var blnLoadIO = false;
                // Load32BitOnly and LoadEverything keep every object, while Load64BitOnly keeps
                // only objects with Enable64Bit true. Any other value leaves the flag false and
                // drops the object. Dropped objects have still passed validation, so a malformed
                // one throws even when it would be skipped.
                switch (Platform)
                {
                    case PlatformOptions.Load32BitOnly:
                        blnLoadIO = true;
                        break;
                    case PlatformOptions.Load64BitOnly:
                        blnLoadIO = oIntegrationObject.Enable64Bit;
                        break;
                    case PlatformOptions.LoadEverything:
                        blnLoadIO = true;
                        break;
                }

                if (blnLoadIO)
                {
                    // The list keeps document order among the objects that pass the filter.
                    m_alIntegrationObjects.Add(oIntegrationObject);
                }

            }
        }

        /// <summary>
        /// Returns true if the setting is not null in the ConfigSettings dictionary
        /// and not an empty value
        /// </summary>
        /// <param name="ConfigToCheck">The config name to verify exists</param>
        /// <returns>true or false</returns>
        public bool ContainsConfigSetting(string ConfigToCheck)
        {
            // True only when the name is non-empty, the key exists and the stored value's string
            // form is non-empty. For example, a key mapped to an empty value gives false.
            bool bContainsConfig = false;

            // The Hashtable indexer returns null for a missing key instead of throwing, so a
            // missing key simply fails this test.
            if (!string.IsNullOrEmpty(ConfigToCheck) &&
                this.ConfigSettings != null &&
                this.ConfigSettings[ConfigToCheck] != null &&
                !string.IsNullOrEmpty(this.ConfigSettings[ConfigToCheck].ToString()))
                bContainsConfig = true;

            return bContainsConfig;
        }

        /// <summary>
        /// This returns the serialized version of the IntegrationConfiguration entity in the 
        /// PDP IA Configuration System
        /// </summary>
        /// <returns>string XML</returns>
        public string GetSerialization()
        {
            // Same settings as the company serializer: a bare element with no declaration or
            // indentation, suitable for embedding.
            XmlWriterSettings oSettings = new XmlWriterSettings();
            oSettings.Indent = false;
            oSettings.OmitXmlDeclaration = true;
            oSettings.ConformanceLevel = ConformanceLevel.Auto;

            StringBuilder oSb = new StringBuilder();

            // Disposing the writer flushes it into the StringBuilder before the text is read.
            using (XmlWriter oWriter = XmlWriter.Create(oSb, oSettings))
            {
                this.GetSerialization(oWriter);
            }

            return oSb.ToString();
        }

        /// <summary>
        /// This returns the serialized version of the IntegrationConfiguration 
        /// in the PDP IA Configuration System
        /// </summary>
        /// <param name="writer">The writer to populate</param>
        public void GetSerialization(XmlWriter writer)
        {
            CultureInfo culture = CultureInfo.InvariantCulture;

            // Writes CompanyName if set, then ConfigSettings if any exist, then the object list if
            // it has entries.
            writer.WriteStartElement(SerializationName);

            if (!string.IsNullOrEmpty(this.CompanyName))
            {
                writer.WriteStartElement("CompanyName");
                writer.WriteString(this.CompanyName);
                writer.WriteEndElement();
            }

            if (this.ConfigSettings != null && this.ConfigSettings.Count > 0)
            {
                writer.WriteStartElement("ConfigSettings");
                // Hashtable enumeration order is unspecified, so the order of ConfigSetting
                // elements can differ between runs.
                foreach (string sKey in this.ConfigSettings.Keys)
                {
                    writer.WriteStartElement("ConfigSetting");
                    writer.WriteStartElement("Key");
                    writer.WriteString(sKey);
                    writer.WriteEndElement();
                    writer.WriteStartElement("Value");
                    writer.WriteString((string)this.ConfigSettings[sKey]);
                    writer.WriteEndElement();
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }

            // An empty list writes nothing; on reload the empty list from the parameterless
            // constructor remains.
            if (this.IntegrationObjects != null && this.IntegrationObjects.Count > 0)
            {
                // LoadSerialization reads the list back from an element named
                // IntegrationObjectList.
                this.IntegrationObjects.GetSerialization(writer);
            }

            writer.WriteEndElement();
        }

        /// <summary>
        /// This loads the values of the XML into the classes member variables
        /// </summary>
        /// <param name="rootNode">The XmlNode representing the IntegrationConfiguration</param>
        public void LoadSerialization(XmlNode rootNode)
        {
            // A null node is a no-op.
            if (rootNode == null) return;

            CultureInfo culture = CultureInfo.InvariantCulture;

            foreach (XmlNode node in rootNode.ChildNodes)
            {
                if (node.NodeType == XmlNodeType.Element)
                {
                    switch (node.Name)
                    {
                        case "CompanyName":
                            this.CompanyName = node.InnerText;
                            break;
                        case "ConfigSettings":
                            // Replaces the whole table, so settings present before the load are
                            // discarded rather than merged.
                            this.ConfigSettings = new Hashtable();
                            // Each child is read as an entry and must hold Key and Value elements,
                            // as GetSerialization writes them.
                            foreach (XmlNode child in node.ChildNodes)
                            {
                                string sKey = child.SelectSingleNode("Key").InnerText;
                                string sValue = child.SelectSingleNode("Value").InnerText;

                                // A repeated Key makes Hashtable.Add throw ArgumentException,
                                // ending the load part-way.
                                this.ConfigSettings.Add(sKey, sValue);
                            }
                            break;
                        default:
                            if (node.Name == "IntegrationObjectList")
                            {
                                // Replaces the current list with a new one filled by the list's
                                // own loader.
                                this.IntegrationObjects = new IntegrationObjectList();
                                this.IntegrationObjects.LoadSerialization(node);
                            }
                            break;
                    }
                }
            }
        }

        #endregion
    }
}
