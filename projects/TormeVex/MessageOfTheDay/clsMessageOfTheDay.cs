using System;
using System.Collections.Generic;
using System.Text;
using WeltaRia.WebCommon;
using System.Xml;
using System.IO;
using System.Globalization;
using TormeVex.NameValue;

namespace TormeVex.MessageOfTheDay
{

    /// <summary>
    /// Serializable class for storing MessageOfTheDay objects and internally providing serialization function and
    /// deserialization constructors.
    /// </summary>
    [Serializable]
    public class clsMessageOfTheDay : AWTSBinarySerialization
    {
        #region Variables

        /// <summary>
        /// This is a constant that is used in our binary serialization and deserialization.  If it is incremented, then binary serializations
        /// across all applications and saved documents will be invalid.
        /// </summary>
        const short m_iBinarySerializeVersion = 1;
        
        /// <summary>
        /// The datetime format used to serialize and deserialize the datetimes
        /// </summary>
        /// <remarks>
        /// There is a caveat for parsing this as well as how it is being parsed for potentially the client's local time.  It should be come back
        /// as UTC if possible.
        /// </remarks>
        private const string DATE_TIME_FORMAT = "yyyy-MM-dd HH:mm:ss";

        #endregion
        
        #region Public Functions
        
        /// <summary>
        /// The constructor for this class.
        /// </summary>
        /// <param name="id">See the ID property.</param>
        /// <param name="priority">See the Priority property.</param>
        /// <param name="title">See the Title property.</param>
        /// <param name="contents">See the Contents property.</param>
        /// <param name="dateCreated">See the DateCreated property.</param>
        /// <param name="lastUpdated">See the LastUpdated property.</param>
        /// <param name="associatedBrands">The list of brands this message is associated with.</param>
        /// <param name="associatedApplications">The list of applications the message is to display within.</param>
        public clsMessageOfTheDay(Guid id, int priority, string title,
            string contents, DateTime dateCreated, DateTime lastUpdated, 
            MessageFormat Format, List<int> associatedBrands, 
            bool acknowledgeable, Dictionary<Guid, Dictionary<Guid, string>> associatedApplications)
        {
            // The arguments are stored as given, not copied, so the Brands list and application
            // dictionary stay shared with the caller.
            this.ID = id;
            this.Priority = priority;
            this.Title = title;
            this.Contents = contents;
            this.DateCreated = dateCreated;
            this.LastUpdated = lastUpdated;
            this.Format = Format;
            this.Brands = associatedBrands;
            this.Acknowledgeable = acknowledgeable;
            this.MessagesToApplications = associatedApplications;
        }

        /// <summary>
        /// The constructor for this class.
        /// </summary>
        public clsMessageOfTheDay()
            :this(Guid.Empty, -1, String.Empty, 
            String.Empty, DateTime.MinValue, DateTime.MinValue, MessageFormat.Text, new List<int>(), false, new Dictionary<Guid,Dictionary<Guid,string>>())
        {}
        
        /// <summary>
        /// Gets or sets the guid identifier of the message.
        /// </summary>
        public Guid ID{get;set;}

        /// <summary>
        /// Gets or sets the relative priority of the message.  A 100 will generally be higher than a 50.
        /// </summary>
        public int Priority{get;set;}
        
        /// <summary>
        /// Gets or sets the title of the message, which will be the first part displayed in the TITLE/Subject part of the message display.
        /// </summary>
        public string Title{get;set;}

        /// <summary>
        /// Gets or sets the contents of the message, which will be the second part of the message display.
        /// </summary>
        public string Contents{get;set;}
        
        /// <summary>
        /// Gets or sets the datetime the message was originally created.
        /// </summary>
        public DateTime DateCreated{get;set;}

        /// <summary>
        /// Gets or sets the last time the message was updated.
        /// </summary>
        public DateTime LastUpdated{get;set;}

        /// <summary>
        /// Gets or sets how the message should be formatted.
        /// </summary>
        public MessageFormat Format { get; set; }

        /// <summary>
        /// Gets or sets the brands this message is to be associated with.
        /// </summary>
        public List<int> Brands{get;set;}

        /// <summary>
        /// Gets or sets the flag determining whether the user can acknowledge the message as viewed.
        /// </summary>
        public bool Acknowledgeable { get; set; }

        /// <summary>
        /// Gets or sets the dictionary containing each application this message can be shown in keyed by the message ID.
        /// </summary>
        /// <remarks>
        /// This is the dictionary of ApplicationIDs as keys and application names as values.
        /// This dictionary has a key of the MessageID and a value of the dictionary of ApplicationIDs and names
        /// </remarks>
        public Dictionary<Guid, Dictionary<Guid, string>> MessagesToApplications { get; set; }

        /// <summary>
        /// Serialize the object into the AWTS standard XML format.
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            // XML for a single message. Each field is written only if it differs from the default
            // constructor's value, so an element that is left out reads back as that default.
            StringBuilder sb = new StringBuilder();
            XmlWriter oWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            oWriter.WriteStartElement("messageoftheday");
            // Tells LoadSerialization that dates use DATE_TIME_FORMAT; only the attribute's
            // presence is tested, not its value.
            oWriter.WriteAttributeString("NewDateFormat", true.ToString());


            if (this.ID != Guid.Empty)
            {
                //Application ID
                oWriter.WriteStartElement("id", null);
                oWriter.WriteAttributeString("Value", this.ID.ToString());
                oWriter.WriteEndElement();
            }

            //priority
            if (this.Priority > -1)
            {
                oWriter.WriteStartElement("priority", null);
                oWriter.WriteAttributeString("Value", this.Priority.ToString());
                oWriter.WriteEndElement();
            }

            //title
            if (!string.IsNullOrEmpty(this.Title))
            {
                oWriter.WriteStartElement("title", null);
                oWriter.WriteAttributeString("Value", this.Title);
                oWriter.WriteEndElement();
            }

            //contents
            if (!string.IsNullOrEmpty(this.Contents))
            {
                oWriter.WriteStartElement("contents", null);
                oWriter.WriteAttributeString("Value", this.Contents);
                oWriter.WriteEndElement();
            }

            if (this.DateCreated != DateTime.MinValue)
            {
                //date created
                oWriter.WriteStartElement("datecreated", null);
                // The value is turned into a string and parsed again under the current culture
                // before being formatted in the fixed invariant pattern, which drops fractions of
                // a second and the Kind.
                oWriter.WriteAttributeString("Value", Convert.ToDateTime(this.DateCreated.ToString()).ToString(DATE_TIME_FORMAT, CultureInfo.InvariantCulture));
                oWriter.WriteEndElement();
            }

            if (this.LastUpdated != DateTime.MinValue)
            {
                //last updated
                oWriter.WriteStartElement("lastupdated", null);
                oWriter.WriteAttributeString("Value", Convert.ToDateTime(this.LastUpdated.ToString()).ToString(DATE_TIME_FORMAT, CultureInfo.InvariantCulture));
                oWriter.WriteEndElement();
            }

            // Text is the default and is left out; other formats are written as their integer
            // value.
            if (this.Format != MessageFormat.Text)
            {
                oWriter.WriteStartElement("format");
                oWriter.WriteAttributeString("Value", ((int)this.Format).ToString());
                oWriter.WriteEndElement();
            }

            if (this.Brands.Count > 0)
            {
                //message brands
                oWriter.WriteStartElement("brands");
                int i = 0;
                foreach (int brandID in this.Brands)
                {
                    // Element names carry an index, such as brand0 and brand1; the reader accepts
                    // any child whose name contains "brand".
                    oWriter.WriteStartElement("brand" + i.ToString());
                    oWriter.WriteAttributeString("ID", brandID.ToString());
                    oWriter.WriteEndElement();
                    i++;
                }
                oWriter.WriteEndElement();
            }

            if (this.Acknowledgeable)
            {
                //Is the message acknowledgeable
                oWriter.WriteStartElement("acknowledgeable");
                oWriter.WriteAttributeString("Value", true.ToString());
                oWriter.WriteEndElement();
            }

            // Throws NullReferenceException if MessagesToApplications was set to null.
            if (this.MessagesToApplications.Count > 0)
            {
                //message application dictionary
                oWriter.WriteStartElement("messages");

                foreach (KeyValuePair<Guid, Dictionary<Guid, string>> kvpMsgToApp in this.MessagesToApplications)
                {
                    //write the messageID for this dictionary
                    oWriter.WriteStartElement("message");
                    oWriter.WriteAttributeString("MessageID", kvpMsgToApp.Key.ToString());

                    //write the application sub dictionary
                    oWriter.WriteStartElement("applications");
                    foreach (KeyValuePair<Guid, string> kvpAppIDAndName in this.MessagesToApplications[kvpMsgToApp.Key])
                    {
                        oWriter.WriteStartElement("application");
                        oWriter.WriteAttributeString("ApplicationID", kvpAppIDAndName.Key.ToString());
                        //application names can potentially change, but this isn't needed for our purposes
                        oWriter.WriteAttributeString("Name", kvpAppIDAndName.Value.ToString());
                        oWriter.WriteEndElement();
                    }
                    oWriter.WriteEndElement();

                    oWriter.WriteEndElement();
                }
                oWriter.WriteEndElement();
            }


            oWriter.WriteEndElement();
            oWriter.Flush();
            oWriter.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Initialize the object from a XML serialization, this will be only the one MessageOfTheDay element
        /// </summary>
        /// <param name="serialization"></param>
        public void LoadSerialization(string serialization)
        {
            XmlDocument xmlDoc=new XmlDocument();
            xmlDoc.LoadXml(serialization);
            this.LoadSerialization(xmlDoc.DocumentElement);
        }

        
        /// <summary>
        /// Loads the MessageOfTheDay from the given xml node
        /// </summary>
        /// <param name="node"></param>
        public void LoadSerialization(XmlNode node)
        {
            XmlNode tempNode;
            // Documents without the NewDateFormat attribute parse their dates loosely, using the
            // culture they name.
            bool NewDateFormat=false;

            IFormatProvider ic=CultureInfo.InvariantCulture;
            if (node.Attributes != null)
            {
                tempNode = node.Attributes.GetNamedItem("CultureInfo");
                if(tempNode !=null)
                    ic=new CultureInfo(tempNode.Value, true);

                tempNode = node.Attributes.GetNamedItem("NewDateFormat");
                if (tempNode != null)
                    NewDateFormat = true;
            }

            //app ID
            tempNode = node.SelectSingleNode("id");
            if (tempNode != null)
                this.ID = new Guid(XmlUtilities.GetAttrValue(tempNode, 0));

            //priority
            tempNode = node.SelectSingleNode("priority");
            if (tempNode != null)
                this.Priority = int.Parse(XmlUtilities.GetAttrValue(tempNode, 0));

            //title
            tempNode = node.SelectSingleNode("title");
            if (tempNode != null)
                this.Title = XmlUtilities.GetAttrValue(tempNode, 0);

            //contents            
            tempNode = node.SelectSingleNode("contents");
            if (tempNode != null)
                this.Contents = XmlUtilities.GetAttrValue(tempNode, 0);

            //format
            tempNode = node.SelectSingleNode("format");
            if (tempNode != null)
                this.Format = (MessageFormat)Convert.ToInt32(XmlUtilities.GetAttrValue(tempNode, 0));

            //brands
            tempNode = node.SelectSingleNode("brands");
            // An empty brands element leaves the current list in place; duplicate IDs are dropped.
            if (tempNode != null && tempNode.HasChildNodes)
            {
                this.Brands = new List<int>();
                foreach (XmlNode node2 in tempNode.ChildNodes)
                {
                    if (node2.Name.Contains("brand"))
                    {
                        int temp = Int32.Parse(XmlUtilities.GetAttrValue(node2, 0));
                        if (!this.Brands.Contains(temp))
                        {
                            this.Brands.Add(temp);
                        }
                    }
                }
            }

            //Acknowledgeable
            tempNode = node.SelectSingleNode("acknowledgeable");
            if (tempNode != null)
                this.Acknowledgeable = Boolean.Parse(XmlUtilities.GetAttrValue(tempNode, 0));


            //messages
            tempNode = node.SelectSingleNode("messages");
            if (tempNode != null)
            {
                // This replaces the whole dictionary. A message with an empty Guid, or whose first
                // child is not an "applications" element, is skipped.
                this.MessagesToApplications = new Dictionary<Guid, Dictionary<Guid, string>>();
                Guid messageID = Guid.Empty;
                foreach (XmlNode messageNode in tempNode.ChildNodes)
                {
                    //get the message ID
                    messageID = new Guid(XmlUtilities.GetAttrValue(messageNode, 0));
                    //process the applications sub dictionary within the message's contents
                    if (messageID != Guid.Empty && messageNode.ChildNodes.Count > 0 &&
                        messageNode.ChildNodes[0] != null && messageNode.ChildNodes[0].Name == "applications")
                    {
                        foreach (XmlNode applicationNode in messageNode.ChildNodes[0].ChildNodes)
                        {
                            if (applicationNode.Name.Contains("application"))
                            {
                                Guid applicationID = new Guid(XmlUtilities.GetAttrValue(applicationNode, 0));
                                string applicationName = XmlUtilities.GetAttrValue(applicationNode, 1);
                                if (!MessagesToApplications.ContainsKey(messageID))
                                    MessagesToApplications.Add(messageID, new Dictionary<Guid, string>());
                                // The first name for a given application ID wins; later duplicates
                                // are ignored.
                                if (!MessagesToApplications[messageID].ContainsKey(applicationID))
                                    MessagesToApplications[messageID].Add(applicationID, applicationName);
                            }
                        }
                    }
                }
            }


            //DateCreated
            tempNode = node.SelectSingleNode("datecreated");
            if (tempNode != null)
            {
                // Dates are read last and depend on the NewDateFormat flag found above; ParseExact
                // throws unless the text matches DATE_TIME_FORMAT exactly.
                if (NewDateFormat)
                    this.DateCreated = DateTime.ParseExact(XmlUtilities.GetAttrValue(tempNode, 0), DATE_TIME_FORMAT, ic);
                else
                    this.DateCreated = DateTime.Parse(XmlUtilities.GetAttrValue(tempNode, 0), ic);
            }

            //LastUpdated
            tempNode = node.SelectSingleNode("lastupdated");
            if (tempNode != null)
            {
                if (NewDateFormat)
                    this.LastUpdated = DateTime.ParseExact(XmlUtilities.GetAttrValue(tempNode, 0), DATE_TIME_FORMAT, ic);
                else
                    this.LastUpdated = DateTime.Parse(XmlUtilities.GetAttrValue(tempNode, 0), ic);
            }
        }
        
        #endregion
        
        #region Serialization functions
        
        /// <summary>
        /// Serialize the object to an efficient byte array.
        /// </summary>
        /// <param name="CalledFromParent">
        /// <c>True</c> if being called from another BinarySerialization writer to serialize itself. <c>False</c> if not being called from another BinarySerialization writer..
        /// </param>
        /// <returns>Returns a byte array containing the serialized data.</returns>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            /// IMPORTANT: this should be retained for the class version number.
            writer.WriteOptimized(m_iBinarySerializeVersion);
            // LoadBinarySerialization reads the fields in this same order and with the same types;
            // reordering, adding or removing a field needs a new version number.
            writer.Write(this.Contents);
            writer.Write(this.DateCreated);
            writer.Write(this.ID);
            writer.Write(this.LastUpdated);
            writer.WriteOptimized(this.Priority);
            writer.Write(this.Title);
            // The format is stored as an int, so reordering the MessageFormat enum values would
            // change saved data.
            writer.WriteOptimized(Convert.ToInt32(this.Format));
            writer.Write<int>(this.Brands);
            writer.Write(this.Acknowledgeable);
            writer.Write<Guid, Dictionary<Guid, string>>(this.MessagesToApplications);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// Load the object from an efficient byte array.
        /// </summary>
        /// <param name="CalledFromParent">
        /// <c>True</c> if being called from another BinarySerialization writer to serialize itself. <c>False</c> if not being called from another BinarySerialization writer..
        /// </param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            /// IMPORTANT: Read the version, and if it doesn't match, throw.  This way old
            ///  data will be discarded instead of serialized improperly.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion) throw new Exception(SerializationReader.GetVersionMismatchMessage());

            // Must mirror the write order in GetBinarySerialization exactly.
            this.Contents = reader.ReadString();
            this.DateCreated = reader.ReadDateTime();
            this.ID = reader.ReadGuid();
            this.LastUpdated = reader.ReadDateTime();
            this.Priority = reader.ReadOptimizedInt32();
            this.Title = reader.ReadString();
            this.Format = (MessageFormat) reader.ReadOptimizedInt32();
            this.Brands = reader.ReadList<int>();
            this.Acknowledgeable = reader.ReadBoolean();
            this.MessagesToApplications = reader.ReadDictionary<Guid, Dictionary<Guid, string>>();

            // A nested read leaves the shared reader open for the parent to finish.
            if (!CalledFromParent) reader.Close();
        }
        
        #endregion
    }
    
    /// <summary>
    /// Serializable clsMessageOfTheDayList.  See the generic AWTSBinarySerializationList for more details.
    /// </summary>
    [Serializable]
    public class clsMessageOfTheDayList : AWTSBinarySerializationList<clsMessageOfTheDay>
    {
        /// <summary>
        /// This is a constant that is used in our binary serialization and deserialization.  If it is incremented, then binary serializations
        /// across all applications and saved documents will be invalid.
        /// </summary>
        const short m_iBinarySerializeVersion = 1;
        /// <summary>
        /// <para>See the base method for more information</para>
        /// See the base method for more information
        /// </summary>
        protected override short BinarySerializeVersion
        {
            get
            {
                return m_iBinarySerializeVersion;
            }
        }
        /// <summary>
        /// <para>See the base method for more information</para>
        /// See the base method for more information
        /// </summary>
        protected override Type ChildObjectType
        {
            get
            {
                return typeof(clsMessageOfTheDay);
            }
        }

        /// <summary>
        /// Return XML serialization of all the messages.
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter oWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            oWriter.WriteStartElement("messagesoftheday");

            for (int i = 0; i < Count; i++)
            {
                // The cast matches the list's item type.
                clsMessageOfTheDay messageOfTheDay = (clsMessageOfTheDay)this[i];
                // Each message's XML is inserted raw as written, with no further escaping.
                oWriter.WriteRaw(messageOfTheDay.GetSerialization());
            }
            oWriter.WriteEndElement();
            oWriter.Flush();
            oWriter.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Parse all the messages.
        /// </summary>
        /// <param name="sXML"></param>
        public void LoadSerialization(string sXML)
        {
            XmlDocument xmlDoc=new XmlDocument();
            xmlDoc.LoadXml(sXML);
            XmlNode parentNode = xmlDoc.DocumentElement;

            // Every child node is loaded as a message; whitespace or comment nodes under the root
            // would each add an empty message.
            for (int i = 0; i < parentNode.ChildNodes.Count; i++)
            {
                XmlNode messageNode = (XmlNode)parentNode.ChildNodes[i];
                clsMessageOfTheDay item = new clsMessageOfTheDay();
                item.LoadSerialization(messageNode);
                this.Add(item);
            }
        }
    }
}
