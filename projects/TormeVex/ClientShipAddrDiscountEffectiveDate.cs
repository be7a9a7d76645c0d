/*
 * Holds one discount for a client shipping address with its percent, preset link and date range,
 * and converts it to and from XML and a binary stream. It uses the same element layout and field
 * order as ClientDiscountEffectiveDate, with ClientShipAddrID in place of ClientID. Unlike that
 * class, every property here is a plain field accessor: there are no change events and no trimming
 * of dates, and setting PresetDiscount copies nothing into PresetDiscountID or Percent. The
 * PresetDiscount reference and IsSelected are never serialized.
 */
using System;
using System.Text;
using System.Globalization;
using System.Xml;

using WeltaRia.WebCommon;

namespace TormeVex
{
    public class ClientShipAddrDiscountEffectiveDate : AWTSBinarySerialization
    {
        private Guid m_gDiscountID;
        private Guid m_gClientShipAddrID;
        private float m_fPercent;
        private Guid m_gPresetDiscountID;
        private DateTime m_oStartDate;
        private DateTime m_oEndDate;
        private DateTime m_oLastUpdated;
        /// <summary>
        /// Kept in memory only; neither serialization path writes it, so it is null after any load.
        /// </summary>
        private PresetDiscount m_oPresetDiscount;
        private bool m_bIsSelected;

        /// <summary>
        /// Both dates start at DateTime.MinValue, and LastUpdated starts at the local current time.
        /// </summary>
        public ClientShipAddrDiscountEffectiveDate() :
            this(Guid.Empty, Guid.Empty, 0.0f, Guid.Empty, DateTime.MinValue, DateTime.MinValue, DateTime.Now)
        {
        }

        /// <summary>
        /// Every argument is stored unchanged, including the time of day on both dates.
        /// </summary>
        public ClientShipAddrDiscountEffectiveDate(
            Guid discountID,
            Guid clientShipAddrID,
            float percent,
            Guid presetDiscountID,
            DateTime startDate,
            DateTime endDate,
            DateTime lastUpdated)
        {
            m_gDiscountID = discountID;
            m_gClientShipAddrID = clientShipAddrID;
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
            // Flush and Close must run before ToString, or buffered output would be missing from
            // the string.
            xmlTextWriter.Flush();
            xmlTextWriter.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Writes into the caller's writer without closing it, so
        /// ClientShipAddrDiscountEffectiveDateList can put many entries under one parent element.
        /// </summary>
        public void GetSerialization(XmlWriter xmlTextWriter)
        {
            xmlTextWriter.WriteStartElement("ClientShipAddrDiscountEffectiveDate");
            xmlTextWriter.WriteStartElement("DiscountID");
            xmlTextWriter.WriteAttributeString("Value", DiscountID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("ClientShipAddrID");
            xmlTextWriter.WriteAttributeString("Value", ClientShipAddrID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("Percent");
            // The invariant culture writes a dot separator, for example 7.5 as "7.5", to match the
            // invariant parse when loading.
            xmlTextWriter.WriteAttributeString("Value", Percent.ToString(CultureInfo.InvariantCulture));
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("PresetDiscountID");
            xmlTextWriter.WriteAttributeString("Value", PresetDiscountID.ToString());
            xmlTextWriter.WriteEndElement();
            xmlTextWriter.WriteStartElement("StartDate");
            // Only whole seconds survive; because the setters here keep the time, a start of
            // 09:00:00.750 reloads as 09:00:00.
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
        /// A missing element or Value attribute leaves that property unchanged. Bad Guid, number or
        /// date text throws FormatException after the earlier fields have been set.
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

            // ClientShipAddrID
            internalNode = rootNode.SelectSingleNode("ClientShipAddrID");
            if (internalNode != null)
            {
                node = internalNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    ClientShipAddrID = new Guid(node.Value);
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
                    // Stored exactly as parsed, time included, because this StartDate setter does
                    // no date trimming.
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
                    // Loaded as written with no 23:59 adjustment, so an EndDate saved at midnight
                    // stays at midnight.
                    EndDate = DateTime.ParseExact(node.Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                }
            }
        }

        /// <summary>
        /// This order is the binary layout and must stay identical to the reads in
        /// LoadBinarySerialization.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.Write(this.DiscountID);
            writer.Write(this.ClientShipAddrID);
            // Written as an object, so the reader must unbox it back to float.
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
            this.ClientShipAddrID = reader.ReadGuid();
            // Throws InvalidCastException unless the object read is a boxed float.
            this.Percent = (float)reader.ReadObject();
            this.PresetDiscountID = reader.ReadGuid();
            this.StartDate = reader.ReadDateTime();
            this.EndDate = reader.ReadDateTime();
            this.LastUpdated = reader.ReadDateTime();

            // A parent list shares the reader across entries, so only a standalone load closes it.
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

        /// <summary>
        /// Takes the place ClientID has in ClientDiscountEffectiveDate, both as the XML element
        /// name and as the second binary value.
        /// </summary>
        public Guid ClientShipAddrID
        {
            get { return m_gClientShipAddrID; }
            set { m_gClientShipAddrID = value; }
        }

        public float Percent
        {
            get { return m_fPercent; }
            set { m_fPercent = value; }
        }

        public Guid PresetDiscountID
        {
            get { return m_gPresetDiscountID; }
            set { m_gPresetDiscountID = value; }
        }

        public DateTime StartDate
        {
            get { return m_oStartDate; }
            set { m_oStartDate = value; }
        }

        public DateTime EndDate
        {
            get { return m_oEndDate; }
            set { m_oEndDate = value; }
        }

        public DateTime LastUpdated
        {
            get { return m_oLastUpdated; }
            set { m_oLastUpdated = value; }
        }

        /// <summary>
        /// Only keeps the reference; PresetDiscountID and Percent have to be set separately.
        /// </summary>
        public PresetDiscount PresetDiscount
        {
            get { return m_oPresetDiscount; }
            set { m_oPresetDiscount = value; }
        }

        /// <summary>
        /// A plain flag with no change notification; it is not serialized, so it resets to false on
        /// load.
        /// </summary>
        public bool IsSelected
        {
            get { return m_bIsSelected; }
            set { m_bIsSelected = value; }
        }
    }
}
