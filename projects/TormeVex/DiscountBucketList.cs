/*
 * Writes its buckets inside one DiscountBuckets root element and adds buckets back from such an
 * element. The binary form is left to the base list, which takes the version and item type from
 * the two overrides.
 */
using System;
using System.Text;
using System.Xml;

namespace TormeVex
{
    /// <summary>The buckets of a discount; its XML root is DiscountBuckets.</summary>
    public class DiscountBucketList : AWTSBinarySerializationList<DiscountBucket>
    {
        private const short m_iBinarySerializeVersion = 1;

        protected override short BinarySerializeVersion
        {
            get { return m_iBinarySerializeVersion; }
        }

        protected override Type ChildObjectType
        {
            get { return typeof(DiscountBucket); }
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            // An empty list yields just an empty DiscountBuckets element.
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("DiscountBuckets");
            foreach (DiscountBucket bucket in this)
            {
                bucket.GetSerialization(writer);
            }
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>Adds the DiscountBucket children of the node to the list.</summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            // Only direct DiscountBucket children are read, and they are appended, so loading into
            // a non-empty list keeps the old buckets as well.
            foreach (XmlNode node in rootNode.SelectNodes("DiscountBucket"))
            {
                DiscountBucket bucket = new DiscountBucket();
                bucket.LoadSerialization(node);
                Add(bucket);
            }
        }
    }
}
