/*
 * Holds one discount tier and saves it in two forms: an XML element with invariant-culture
 * attributes, and the base class's binary writer with a leading version number. Each loader reads
 * the fields back in the same order and format its writer uses. XML dates keep only whole seconds.
 */
using System;
using System.Globalization;
using System.Xml;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// A tier of a discount: the percent that applies between a low and high threshold, in a
    /// tree node, between two dates, by priority.
    /// </summary>
    public class DiscountBucket : AWTSBinarySerialization
    {
        /// <summary>
        /// Written first in binary form and compared first on load, so any change to the binary
        /// fields or their order must change this number, and data with the old number is then
        /// rejected.
        /// </summary>
        private const short m_iBinarySerializeVersion = 1;

        public int DiscountBucketID;

        public string Name;

        public Guid DiscountID { get; set; }

        public int TreeID { get; set; }

        public float DiscountPercent;

        public float LowThreshold;

        public float HighThreshold;

        public byte Priority { get; set; }

        public DateTime StartDate;

        public DateTime EndDate;

        /// <summary>One DiscountBucket element with the fields as attributes, in invariant culture.</summary>
        public void GetSerialization(XmlWriter writer)
        {
            IFormatProvider ic = CultureInfo.InvariantCulture;
            writer.WriteStartElement("DiscountBucket");
            writer.WriteAttributeString("DiscountBucketID", DiscountBucketID.ToString(ic));
            // A null Name is written as an empty string, so it loads back as empty, not null.
            writer.WriteAttributeString("Name", Name ?? string.Empty);
            writer.WriteAttributeString("DiscountID", DiscountID.ToString());
            writer.WriteAttributeString("TreeID", TreeID.ToString(ic));
            writer.WriteAttributeString("DiscountPercent", DiscountPercent.ToString(ic));
            writer.WriteAttributeString("LowThreshold", LowThreshold.ToString(ic));
            writer.WriteAttributeString("HighThreshold", HighThreshold.ToString(ic));
            writer.WriteAttributeString("Priority", Priority.ToString(ic));
            // Seconds are the finest unit kept, so 10:15:30.750 loads back as 10:15:30.
            writer.WriteAttributeString("StartDate", StartDate.ToString("yyyy-MM-dd HH:mm:ss", ic));
            writer.WriteAttributeString("EndDate", EndDate.ToString("yyyy-MM-dd HH:mm:ss", ic));
            writer.WriteEndElement();
        }

        public void LoadSerialization(XmlNode node)
        {
            IFormatProvider ic = CultureInfo.InvariantCulture;
            XmlAttributeCollection a = node.Attributes;
            // Every attribute must be present: for a missing one the indexer returns null and the
            // Value access throws, leaving the fields read before it already set.
            DiscountBucketID = int.Parse(a["DiscountBucketID"].Value, ic);
            Name = a["Name"].Value;
            DiscountID = new Guid(a["DiscountID"].Value);
            TreeID = int.Parse(a["TreeID"].Value, ic);
            DiscountPercent = float.Parse(a["DiscountPercent"].Value, ic);
            LowThreshold = float.Parse(a["LowThreshold"].Value, ic);
            HighThreshold = float.Parse(a["HighThreshold"].Value, ic);
            Priority = byte.Parse(a["Priority"].Value, ic);
            StartDate = DateTime.ParseExact(a["StartDate"].Value, "yyyy-MM-dd HH:mm:ss", ic);
            EndDate = DateTime.ParseExact(a["EndDate"].Value, "yyyy-MM-dd HH:mm:ss", ic);
        }

        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // The version goes first so the loader can reject other layouts before it reads any
            // field; the rest must stay in the exact order LoadBinarySerialization reads them.
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.WriteOptimized(DiscountBucketID);
            writer.Write(Name);
            writer.Write(DiscountID);
            writer.WriteOptimized(TreeID);
            writer.Write(DiscountPercent);
            writer.Write(LowThreshold);
            writer.Write(HighThreshold);
            writer.Write(Priority);
            writer.Write(StartDate);
            writer.Write(EndDate);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // A version other than 1 throws before any field changes.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }
            DiscountBucketID = reader.ReadOptimizedInt32();
            Name = reader.ReadString();
            DiscountID = reader.ReadGuid();
            TreeID = reader.ReadOptimizedInt32();
            DiscountPercent = reader.ReadSingle();
            LowThreshold = reader.ReadSingle();
            HighThreshold = reader.ReadSingle();
            Priority = reader.ReadByte();
            StartDate = reader.ReadDateTime();
            EndDate = reader.ReadDateTime();
            // Only a standalone load closes the reader; a parent list keeps reading later items
            // from the same stream.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
