/*
 * Stores a dated discount percentage, tied to a discount and optionally to a preset discount by
 * their Guid identifiers, and converts it to and from XML and a binary stream. Unlike
 * PresetDiscountEffectiveDate, its date setters store values unchanged, so times of day survive a
 * round trip, to the second in XML. The linked PresetDiscount object and the IsSelected flag exist
 * only in memory and are never serialized. The list class writes many records under one wrapper
 * element and appends them back one by one when reading. For binary handling it supplies only a
 * version and the child type to its base class.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;
using System.Globalization;


namespace TormeVex
{
    public partial class DiscountEffectiveDate : AWTSBinarySerialization
    {
        //Class members
        private Guid m_gDiscountID;
        private float m_fPercent;
        private Guid m_gPresetDiscountID;
        private DateTime m_oStartDate;
        private DateTime m_oEndDate;
        private DateTime m_oLastUpdated;
        /// <summary>
        /// The loaded preset discount object is held beside its identifier, but only
        /// PresetDiscountID is serialized. After any load this reference is whatever it was before,
        /// null for a new object.
        /// </summary>
        private PresetDiscount m_oPresetDiscount;

        //This member is just used by client applcation
        private bool m_bIsSelected;

        //Constructors
        public DiscountEffectiveDate()
            : this(Guid.Empty, 0, Guid.Empty, DateTime.MinValue, DateTime.MinValue, DateTime.Now)
        {

        }

        /// <summary>
        /// All six values are stored as given, and the selection flag always starts false. The
        /// default constructor passes Guid.Empty for both identifiers and MinValue for both dates.
        /// </summary>
        public DiscountEffectiveDate(Guid discountID, float percent, Guid presetDiscountID, DateTime startDate, DateTime endDate, DateTime lastUpdated)
        {
            m_gDiscountID = discountID;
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
        /// Six child elements are written, each with a Value attribute. Percent uses the invariant
        /// culture, and dates use a fixed pattern that keeps whole seconds only. The linked
        /// PresetDiscount object and IsSelected are not written.
        /// </summary>
        public void GetSerialization(XmlWriter xmlTextWriter)
        {
            //<Start DiscountEffectiveDate>
            xmlTextWriter.WriteStartElement("DiscountEffectiveDate");

            //Write DiscountID
            xmlTextWriter.WriteStartElement("DiscountID");
            xmlTextWriter.WriteAttributeString("Value", DiscountID.ToString());
            xmlTextWriter.WriteEndElement();

            //Write Percent
            xmlTextWriter.WriteStartElement("Percent");
            xmlTextWriter.WriteAttributeString("Value", Percent.ToString(CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();

            //Write PresetDiscountID
            xmlTextWriter.WriteStartElement("PresetDiscountID");
            xmlTextWriter.WriteAttributeString("Value", PresetDiscountID.ToString());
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

            //</Start DiscountEffectiveDate>
            xmlTextWriter.WriteEndElement();
        }


        public void LoadSerialization(String serialization)
        {
            XmlDocument xdoc = new XmlDocument();
            xdoc.LoadXml(serialization);
            LoadSerialization(xdoc.DocumentElement);
        }


        /// <summary>
        /// Each value is found by element name, and a missing element or Value attribute leaves the
        /// current value unchanged. Malformed Guid, number or date text throws FormatException, and
        /// any fields already read stay assigned. Dates are stored exactly as parsed because these
        /// setters do not adjust the time.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {

            //Load discountID
            XmlNode node = rootNode.SelectSingleNode("DiscountID");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    DiscountID = new Guid(valueNode.Value);
                }
            }

            // Load Percent
            node = rootNode.SelectSingleNode("Percent");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    // With the invariant culture, "12.5" parses to 12.5 whatever the current
                    // culture is.
                    Percent = float.Parse(valueNode.Value, CultureInfo.InvariantCulture);
                }
            }

            // Load PresetDiscountID
            node = rootNode.SelectSingleNode("PresetDiscountID");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
                    PresetDiscountID = new Guid(valueNode.Value);
                }
            }

            // Load StartDate
            node = rootNode.SelectSingleNode("StartDate");

            if (node != null)
            {
                XmlNode valueNode = node.Attributes.GetNamedItem("Value");
                if (valueNode != null)
                {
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
        /// The write order must match the read order in LoadBinarySerialization, or later fields
        /// are misread. It is DiscountID, Percent, PresetDiscountID, StartDate, EndDate,
        /// LastUpdated. Adding a field means changing both methods together.
        /// </summary>
        protected override byte[] GetBinarySerialization(WeltaRia.WebCommon.SerializationWriter writer, bool CalledFromParent)
        {
            writer.Write(DiscountID);
            writer.WriteObject(Percent);
            writer.Write(PresetDiscountID);
            writer.Write(StartDate);
            writer.Write(EndDate);
            writer.Write(LastUpdated);
            return WeltaRia.WebCommon.SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(WeltaRia.WebCommon.SerializationReader reader, bool CalledFromParent)
        {
            DiscountID = reader.ReadGuid();
            // Percent is read back as an object and unboxed, so the stored value must be a float.
            // A double would make the cast throw InvalidCastException.
            Percent = (float)reader.ReadObject();
            PresetDiscountID = reader.ReadGuid();
            StartDate = reader.ReadDateTime();
            EndDate = reader.ReadDateTime();
            LastUpdated = reader.ReadDateTime();
            // The reader is closed only when this object was loaded on its own. When
            // CalledFromParent is true it stays open for the caller to keep using.
            if (!CalledFromParent)
            {
                ((BinaryReader)reader).Close();
            }
        }

        #endregion //#region serialization

        #region PROPERTIES

        public Guid DiscountID
        {
            get
            {
                return m_gDiscountID;
            }
            set
            {
                m_gDiscountID = value;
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

        /// <summary>
        /// No trimming happens here, unlike PresetDiscountEffectiveDate.StartDate. A value of
        /// 14:30:15 stays 14:30:15 and is written that way to XML.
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
            }
        }

        public DateTime EndDate
        {
            get
            {
                return m_oEndDate;
            }
            set
            {
                m_oEndDate = value;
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
        /// This property is only a holder. Setting it does not update PresetDiscountID, and setting
        /// PresetDiscountID does not change it.
        /// </summary>
        public PresetDiscount PresetDiscount
        {
            get
            {
                return m_oPresetDiscount;
            }
            set
            {
                m_oPresetDiscount = value;
            }
        }

        /// <summary>
        /// IsSelected is not serialized in either format, so a record built by the list loaders
        /// starts with false.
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

    public partial class DiscountEffectiveDateList : AWTSBinarySerializationList<DiscountEffectiveDate>
    {
        /// <summary>
        /// Records are written in list order under one wrapper element. An empty list writes an
        /// empty wrapper.
        /// </summary>
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {

            myXmlTextWriter.WriteStartElement("DiscountEffectiveDates");

            foreach (DiscountEffectiveDate xDiscountEffectiveDate in this)
            {
                xDiscountEffectiveDate.GetSerialization(myXmlTextWriter);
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
        /// Only direct DiscountEffectiveDate children are read. Each one becomes a new record
        /// appended to the list, so existing entries are kept and loading twice duplicates them. A
        /// null root adds nothing.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            if (rootNode != null)
            {
                XmlNodeList rootNodes = rootNode.SelectNodes("DiscountEffectiveDate");
                foreach (XmlNode node in rootNodes)
                {
                    DiscountEffectiveDate myDiscountEffectiveDate = new DiscountEffectiveDate();
                    myDiscountEffectiveDate.LoadSerialization(node);
                    this.Add(myDiscountEffectiveDate);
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
        /// Names DiscountEffectiveDate as the element type of the list for the base class.
        /// </summary>
        protected override System.Type ChildObjectType
        {
            get { return typeof(DiscountEffectiveDate); }
        }
    }
}
