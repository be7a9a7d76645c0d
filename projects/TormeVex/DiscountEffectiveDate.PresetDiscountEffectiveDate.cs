/*
 * Stores one dated percentage for a preset discount and converts it to and from XML and a binary
 * stream. Every saved value goes through a property setter when loaded, so StartDate is always
 * trimmed to midnight and EndDate pushed to 23:59:59 unless it is MinValue or MaxValue. The list
 * class wraps many such records in one XML element and rebuilds them one by one. It relies on its
 * base class for binary handling and supplies only a version number and the child type.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;
using System.Globalization;


namespace TormeVex
{
    public partial class PresetDiscountEffectiveDate : AWTSBinarySerialization
    {
        //Class members
        private float m_fPercent;
        private Guid m_gPresetDiscountID;
        private DateTime m_oStartDate;
        private DateTime m_oEndDate;
        private DateTime m_oLastUpdated;

        //This member is just used by client applcation
        private bool m_bIsSelected;

        //Constructors
        public PresetDiscountEffectiveDate()
            : this(Guid.Empty, 0, DateTime.MinValue, DateTime.MinValue, DateTime.Now)
        {

        }

        /// <summary>
        /// Fields are assigned directly rather than through the properties. Dates passed here
        /// therefore keep their time of day; only the StartDate and EndDate setters trim or extend
        /// the time.
        /// </summary>
        public PresetDiscountEffectiveDate(Guid presetDiscountID, float percent, DateTime startDate, DateTime endDate, DateTime lastUpdated)
        {
            m_fPercent = percent;
            m_gPresetDiscountID = presetDiscountID;
            m_oStartDate = startDate;
            m_oEndDate = endDate;
            m_oLastUpdated = lastUpdated;
            m_bIsSelected = false;
        }

        #region serialization

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter tw = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            GetSerialization(tw);
            tw.Flush();
            tw.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Each value goes in a Value attribute on its own child element. Percent uses the
        /// invariant culture, so 12.5 is written as "12.5" even under a culture with a decimal
        /// comma. Dates are written to the whole second, so fractional seconds and the DateTime
        /// kind are lost. IsSelected is not written.
        /// </summary>
        public void GetSerialization(XmlWriter xmlTextWriter)
        {
            //<Start PresetDiscountEffectiveDate>
            xmlTextWriter.WriteStartElement("PresetDiscountEffectiveDate");

            //Write PresetDiscountID
            xmlTextWriter.WriteStartElement("PresetDiscountID");
            xmlTextWriter.WriteAttributeString("Value", PresetDiscountID.ToString());
            xmlTextWriter.WriteEndElement();

            //Write Percent
            xmlTextWriter.WriteStartElement("Percent");
            xmlTextWriter.WriteAttributeString("Value", Percent.ToString(CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();

            //Write StartDate
            xmlTextWriter.WriteStartElement("StartDate");
            xmlTextWriter.WriteAttributeString("Value", StartDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();

            //Write EndDate
            xmlTextWriter.WriteStartElement("EndDate");
            xmlTextWriter.WriteAttributeString("Value", EndDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();

            //Write LastUpdated
            xmlTextWriter.WriteStartElement("LastUpdated");
            xmlTextWriter.WriteAttributeString("Value", LastUpdated.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();

            //</Start PresetDiscountEffectiveDate>
            xmlTextWriter.WriteEndElement();
        }


        public void LoadSerialization(String serialization)
        {
            XmlDocument xdoc = new XmlDocument();
            xdoc.LoadXml(serialization);
            LoadSerialization(xdoc.DocumentElement);
        }


        /// <summary>
        /// Each child element is looked up by name, and a missing element or Value attribute leaves
        /// the current value unchanged. Malformed text makes the Guid constructor, float.Parse or
        /// ParseExact throw FormatException, and any fields read before that point stay assigned.
        /// The read order does not matter because each value is found by name.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            // Load PresetDiscountID
            XmlNode node = rootNode.SelectSingleNode("PresetDiscountID");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    PresetDiscountID = new Guid(valueNode.Value);
                }
            }

            // Load Percent
            node = rootNode.SelectSingleNode("Percent");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    Percent = float.Parse(valueNode.Value, CultureInfo.InvariantCulture);
                }
            }

            // Load StartDate
            node = rootNode.SelectSingleNode("StartDate");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    // Because this goes through the StartDate setter, a stored time other than
                    // midnight is reset to 00:00:00 on load.
                    StartDate = DateTime.ParseExact(valueNode.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }

            // Load LastUpdated
            node = rootNode.SelectSingleNode("LastUpdated");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    LastUpdated = DateTime.ParseExact(valueNode.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }

            // Load EndDate
            node = rootNode.SelectSingleNode("EndDate");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    EndDate = DateTime.ParseExact(valueNode.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }
        }

        /// <summary>
        /// The write order here must match the read order in LoadBinarySerialization, or every
        /// later field is misread. Percent is written through WriteObject rather than as a plain
        /// value, and the CalledFromParent flag is passed on to ReturnData.
        /// </summary>
        protected override byte[] GetBinarySerialization(WeltaRia.WebCommon.SerializationWriter writer, bool CalledFromParent)
        {
            writer.Write(PresetDiscountID);
            writer.WriteObject(Percent);
            writer.Write(StartDate);
            writer.Write(EndDate);
            writer.Write(LastUpdated);
            return WeltaRia.WebCommon.SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(WeltaRia.WebCommon.SerializationReader reader, bool CalledFromParent)
        {
            PresetDiscountID = reader.ReadGuid();
            // The cast unboxes, so it throws InvalidCastException if the stored object is anything
            // other than a float, even a double holding the same number.
            Percent = (float)reader.ReadObject();
            StartDate = reader.ReadDateTime();
            EndDate = reader.ReadDateTime();
            LastUpdated = reader.ReadDateTime();
            // The reader is closed only for a stand-alone load. When CalledFromParent is true it
            // stays open for the caller.
            if (!CalledFromParent)
            {
                ((BinaryReader)reader).Close();
            }
        }

        #endregion //#region serialization

        #region PROPERTIES

        public Guid PresetDiscountID
        {
            get
            {
                return m_gPresetDiscountID;
            }
            set
            {
                m_gPresetDiscountID = value;
            }
        }

        public float Percent
        {
            get
            {
                return m_fPercent;
            }
            set
            {
                m_fPercent = value;
            }
        }
        /// <summary>
        /// StartDate is stored at midnight, so 14:30:15 becomes 00:00:00 on the same day.
        /// </summary>
        public DateTime StartDate
        {
            get
            {
                return m_oStartDate;
            }
            set
            {
                m_oStartDate = value;
                //Remove time portion
                if (m_oStartDate != DateTime.MinValue && m_oStartDate != DateTime.MaxValue)
                {
                    m_oStartDate = new DateTime(m_oStartDate.Year, m_oStartDate.Month, m_oStartDate.Day, 0, 0, 0);
                }
            }
        }

        public DateTime EndDate
        {
            get
            {
                return m_oEndDate;
            }
            // EndDate is stored at the last whole second of its day, so 08:15:00 becomes 23:59:59.
            // Combined with StartDate at midnight, the range spans whole days inclusively.
            set
            {
                m_oEndDate = value;
                //Set time to the end of day
                if (m_oEndDate != DateTime.MinValue && m_oEndDate != DateTime.MaxValue)
                {
                    m_oEndDate = new DateTime(m_oEndDate.Year, m_oEndDate.Month, m_oEndDate.Day, 23, 59, 59);
                }
            }
        }

        public DateTime LastUpdated
        {
            get
            {
                return m_oLastUpdated;
            }
            set
            {
                m_oLastUpdated = value;
            }
        }

        /// <summary>
        /// IsSelected lives only in memory, since neither the XML nor the binary form writes it. A
        /// newly loaded object therefore starts with false.
        /// </summary>
        public bool IsSelected
        {
            get
            {
                return m_bIsSelected;
            }
            set
            {
                m_bIsSelected = value;
            }
        }
        #endregion
    }

    public partial class PresetDiscountEffectiveDateList : AWTSBinarySerializationList<PresetDiscountEffectiveDate>
    {
        /// <summary>
        /// Items are written in list order inside one wrapper element. An empty list still yields
        /// an empty wrapper element.
        /// </summary>
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {

            myXmlTextWriter.WriteStartElement("PresetDiscountEffectiveDates");

            foreach (PresetDiscountEffectiveDate xPresetDiscountEffectiveDate in this)
            {
                xPresetDiscountEffectiveDate.GetSerialization(myXmlTextWriter);
            }

            myXmlTextWriter.WriteEndElement();

        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter myXmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            GetSerialization(myXmlTextWriter);

            myXmlTextWriter.Flush();
            myXmlTextWriter.Close();

            return sb.ToString();
        }

        public void LoadSerialization(string sXML)
        {
            XmlDocument xdoc = new XmlDocument();
            xdoc.LoadXml(sXML);
            LoadSerialization(xdoc.DocumentElement);
        }

        /// <summary>
        /// Only direct children named PresetDiscountEffectiveDate are read, and other elements are
        /// skipped. Loaded items are appended, so entries already in the list remain, and loading
        /// the same XML twice duplicates every item. A null root adds nothing.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            if (rootNode != null)
            {
                XmlNodeList rootNodes = rootNode.SelectNodes("PresetDiscountEffectiveDate");
                foreach (XmlNode node in rootNodes)
                {
                    PresetDiscountEffectiveDate myPresetDiscountEffectiveDate = new PresetDiscountEffectiveDate();
                    myPresetDiscountEffectiveDate.LoadSerialization(node);
                    this.Add(myPresetDiscountEffectiveDate);
                }
            }
        }


        /// <summary>
        /// This value is the version the list reports through BinarySerializeVersion.
        /// </summary>
        private const Int16 m_iBinarySerializeVersion = 1;


        protected override Int16 BinarySerializeVersion
        {

            get
            {
                return m_iBinarySerializeVersion;
            }
        }

        /// <summary>
        /// Reports the element type of the list to the base class as PresetDiscountEffectiveDate.
        /// </summary>
        protected override System.Type ChildObjectType
        {
            get { return typeof(PresetDiscountEffectiveDate); }
        }
    }
}
