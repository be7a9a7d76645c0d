/*
 * Holds one client discount with its percent, preset link and effective date range, and converts
 * it to and from an XML fragment and a binary stream. The XML form puts each field in its own
 * child element with a Value attribute. Both XML and binary loading write back through the public
 * properties, so the date rules in the StartDate and EndDate setters also apply to loaded values.
 * Percent, StartDate, EndDate, PresetDiscount and IsSelected raise PropertyChanged; the three Guid
 * properties and LastUpdated do not. The PresetDiscount object and IsSelected are never
 * serialized, so they come back as null and false after loading.
 */
using System;
using System.Text;
using System.Globalization;
using System.Xml;
using System.ComponentModel;

using WeltaRia.WebCommon;

namespace TormeVex
{
    public class ClientDiscountEffectiveDate : AWTSBinarySerialization, INotifyPropertyChanged
    {
        private Guid m_gDiscountID;
        private Guid m_gClientID;
        private float m_fPercent;
        private Guid m_gPresetDiscountID;
        private DateTime m_oStartDate;
        private DateTime m_oEndDate;
        private DateTime m_oLastUpdated;
        /// <summary>
        /// Set only through the PresetDiscount property and kept in memory only, since neither
        /// serialization path writes it.
        /// </summary>
        private PresetDiscount m_oPresetDiscount;
        private bool m_bIsSelected;

        /// <summary>
        /// Leaves both dates at DateTime.MinValue and stamps LastUpdated with the local current
        /// time.
        /// </summary>
        public ClientDiscountEffectiveDate() :
            this(Guid.Empty, Guid.Empty, 0.0f, Guid.Empty, DateTime.MinValue, DateTime.MinValue, DateTime.Now)
        {
        }

        /// <summary>
        /// Assigns the fields directly, so the setters' rules are skipped: startDate keeps its time
        /// of day, endDate is not moved to 23:59, and no PropertyChanged is raised.
        /// </summary>
        public ClientDiscountEffectiveDate(
            Guid discountID,
            Guid clientID,
            float percent,
            Guid presetDiscountID,
            DateTime startDate,
            DateTime endDate,
            DateTime lastUpdated)
        {
            m_gDiscountID = discountID;
            m_gClientID = clientID;
            m_fPercent = percent;
            m_gPresetDiscountID = presetDiscountID;
            m_oStartDate = startDate;
            m_oEndDate = endDate;                                    
            m_oLastUpdated = lastUpdated;

            m_bIsSelected = false;
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter xmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            this.GetSerialization(xmlTextWriter);
            // Flush and Close must run before the builder is read, or text still buffered in the
            // writer would be missing from the returned string.
            xmlTextWriter.Flush();
            xmlTextWriter.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Writes one ClientDiscountEffectiveDate element into a writer the caller owns and leaves
        /// that writer open, which lets the list class write many entries under one parent element.
        /// </summary>
        public void GetSerialization(XmlWriter xmlTextWriter)
        {
            xmlTextWriter.WriteStartElement("ClientDiscountEffectiveDate");
            xmlTextWriter.WriteStartElement("DiscountID");
            xmlTextWriter.WriteAttributeString("Value", DiscountID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("ClientID");
            xmlTextWriter.WriteAttributeString("Value", ClientID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("Percent");
            // The invariant culture keeps a dot as the decimal separator, so 12.5 is written as
            // "12.5" whatever the machine's culture, matching the invariant parse on load.
            xmlTextWriter.WriteAttributeString("Value", Percent.ToString(CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("PresetDiscountID");
            xmlTextWriter.WriteAttributeString("Value", PresetDiscountID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("StartDate");
            // This format keeps whole seconds only, so fractions of a second and the DateTime kind
            // are lost on a round trip.
            xmlTextWriter.WriteAttributeString("Value", StartDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("EndDate");
            xmlTextWriter.WriteAttributeString("Value", EndDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("LastUpdated");
            xmlTextWriter.WriteAttributeString("Value", LastUpdated.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument oDoc = new XmlDocument();
            oDoc.LoadXml(serialization);
            LoadSerialization(oDoc.DocumentElement);
        }

        /// <summary>
        /// Each element is optional: a missing element or Value attribute leaves the current value,
        /// so an empty root changes nothing. A malformed Guid, number or date throws
        /// FormatException, and any fields read before it have already been updated.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            XmlNode node;
            XmlNode internalNode;

            // DiscountID
            internalNode = rootNode.SelectSingleNode("DiscountID");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    DiscountID = new Guid(node.Value);
                }
            }

            // ClientID
            internalNode = rootNode.SelectSingleNode("ClientID");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    ClientID = new Guid(node.Value);
                }
            }

            // Percent
            internalNode = rootNode.SelectSingleNode("Percent");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    Percent = float.Parse(node.Value, CultureInfo.InvariantCulture);
                }
            }

            // PresetDiscountID
            internalNode = rootNode.SelectSingleNode("PresetDiscountID");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    PresetDiscountID = new Guid(node.Value);
                }
            }

            // StartDate
            internalNode = rootNode.SelectSingleNode("StartDate");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    // Goes through the StartDate setter, so the parsed time is dropped, and if the
                    // loaded day equals the current day nothing is assigned.
                    StartDate = DateTime.ParseExact(node.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }

            // LastUpdated
            internalNode = rootNode.SelectSingleNode("LastUpdated");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    LastUpdated = DateTime.ParseExact(node.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }

            // EndDate
            internalNode = rootNode.SelectSingleNode("EndDate");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    // Read last but independent of the other fields; the EndDate setter turns the
                    // parsed day into 23:59:00 of that day.
                    EndDate = DateTime.ParseExact(node.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }
        }

        /// <summary>
        /// This field order is the binary layout: LoadBinarySerialization must read the same seven
        /// values in the same order, so a field added or moved has to change both methods together.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.Write(this.DiscountID);
            writer.Write(this.ClientID);
            // Percent goes through WriteObject, so the reader gets it back as a boxed object and
            // must unbox it as float.
            writer.WriteObject(this.Percent);
            writer.Write(this.PresetDiscountID);
            writer.Write(this.StartDate);
            writer.Write(this.EndDate);
            writer.Write(this.LastUpdated);

            return WeltaRia.WebCommon.SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            this.DiscountID = reader.ReadGuid();
            this.ClientID = reader.ReadGuid();
            // The unboxing cast throws InvalidCastException unless the stored object is a boxed
            // float.
            this.Percent = (float)reader.ReadObject();
            this.PresetDiscountID = reader.ReadGuid();
            this.StartDate = reader.ReadDateTime();
            this.EndDate = reader.ReadDateTime();
            this.LastUpdated = reader.ReadDateTime();

            // When a parent list drives the read, it shares this reader across its children, so
            // only a standalone load closes it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }

        public Guid DiscountID
        {
            get { return m_gDiscountID; }
            set { m_gDiscountID = value; }
        }

        public Guid ClientID
        {
            get { return m_gClientID; }
            set { m_gClientID = value; }
        }

        /// <summary>
        /// Raises PropertyChanged only when the value actually changes.
        /// </summary>
        public float Percent
        {
            get { return m_fPercent; }
            set
            {
                if (m_fPercent != value)
                {
                    m_fPercent = value;
                    OnPropertyChanged("Percent");
                }                  
            }
        }

        public Guid PresetDiscountID
        {
            get { return m_gPresetDiscountID; }
            set { m_gPresetDiscountID = value; }
        }

        /// <summary>
        /// Keeps only the date: setting a value at 14:30 stores midnight of that day. A new time on
        /// the same stored day is ignored and raises no event.
        /// </summary>
        public DateTime StartDate
        {
            get { return m_oStartDate; }
            set 
            {
                if (m_oStartDate.Date != value.Date) 
                {
                    m_oStartDate = value.Date;
                    OnPropertyChanged("StartDate");
                }
            }
        }

        public DateTime EndDate
        {
            get { return m_oEndDate; }
            //trim to date only, then add 23:59:00 so that user will not have to worry about 
            //time aspect when checking date.
            set
            {
                // The comparison is by day, so assigning another time on the stored day does
                // nothing.
                if (m_oEndDate.Date != value.Date)
                {
                    // Any time on a day becomes 23:59:00 of that day; for example, 08:15 gives
                    // 23:59:00. On the last day DateTime supports, AddDays(1) throws
                    // ArgumentOutOfRangeException.
                    m_oEndDate = value.Date.AddDays(1).AddMinutes(-1);
                    OnPropertyChanged("EndDate");
                }
            }
        }

        public DateTime LastUpdated
        {
            get { return m_oLastUpdated; }
            set { m_oLastUpdated = value; }
        }

        /// <summary>
        /// Assigning a preset copies its ID and percent into PresetDiscountID and Percent, so
        /// Percent may raise its own event before PresetDiscount does. Assigning null clears only
        /// the reference, keeps the copied ID and percent, and raises nothing.
        /// </summary>
        public PresetDiscount PresetDiscount
        {
            get { return m_oPresetDiscount; }
            set 
            {
                m_oPresetDiscount = value;

                if (m_oPresetDiscount != null)
                {
                    this.PresetDiscountID = m_oPresetDiscount.PresetDiscountID;
                    this.Percent = m_oPresetDiscount.DiscountPercent;
                    OnPropertyChanged("PresetDiscount");
                }
            }
        }

        /// <summary>
        /// Raises PropertyChanged on every assignment, even when the value is unchanged.
        /// </summary>
        public bool IsSelected
        {
            get { return m_bIsSelected; }
            set 
            {
                m_bIsSelected = value;
                OnPropertyChanged("IsSelected");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Does nothing when no handler is attached.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
