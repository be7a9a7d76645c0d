/*
 * Keeps a list of DiscountInfo objects on top of clsNamefValueList, with typed indexers by
 * position and name, a combined view of every item's buckets, and XML reading and writing under a
 * DiscountInfoList element. Binary handling is left to the base list, which gets a version number
 * and the child type from two overrides.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;

using TormeVex.NameValue;
using WeltaRia.WebCommon;

namespace TormeVex
{
    public class DiscountInfoList: clsNamefValueList
    {
        private const short m_iBinarySerializeVersion = 1;
        protected override short BinarySerializeVersion
        {
            get
            {
                return DiscountInfoList.m_iBinarySerializeVersion;
            }
        }
        protected override Type ChildObjectType
        {
            get
            {
                return typeof(DiscountInfo);
            }
        }

        /// <summary>
        /// Builds a new list on each read, holding every item's buckets in list order, so adding to
        /// or removing from the result changes no item. The foreach cast throws
        /// InvalidCastException if the list holds an entry that is not a DiscountInfo.
        /// </summary>
        public DiscountBucketList Buckets
        {
            get
            {
                DiscountBucketList buckets = new DiscountBucketList();

                foreach (DiscountInfo d in this)
                {
                    buckets.AddRange(d.Buckets);
                }

                return buckets;
            }
        }

        /// <summary>
        /// Hides the base indexer only to return DiscountInfo; the cast throws for an item of any
        /// other type.
        /// </summary>
        public new DiscountInfo this[int indexin]
        {
            get
            {
                return (DiscountInfo)base[indexin];
            }
            set
            {
                base[indexin] = value;
            }
        }

        /// <summary>
        /// The same typed access for lookup by name; how names are matched is left to the base
        /// list.
        /// </summary>
        public new DiscountInfo this[string name]
        {
            get
            {
                return (DiscountInfo)base[name];
            }
            set
            {
                base[name] = value;
            }
        }

        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("DiscountInfoList");
            
            foreach (DiscountInfo di in this)
            {
                di.GetSerialization(myXmlTextWriter);
            }
                
            myXmlTextWriter.WriteEndElement();
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter myXmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            
            this.GetSerialization(myXmlTextWriter);

            myXmlTextWriter.Flush();
            myXmlTextWriter.Close();

            return sb.ToString();
        }

        public void LoadSerialization(string sXML)
        {
            XmlDocument oDoc = new XmlDocument();
            oDoc.LoadXml(sXML);
            LoadSerialization(oDoc.DocumentElement);
        }
        /// <summary>
        /// Appends to the existing items; a null root adds nothing, and only direct DiscountInfo
        /// children are read, each into a fresh default instance.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            if (rootNode != null)
            {
                DiscountInfo Discount;
                XmlNodeList nodes = rootNode.SelectNodes("DiscountInfo");
                foreach (XmlNode node in nodes)
                {
                    Discount = new DiscountInfo();
                    Discount.LoadSerialization(node);
                    this.Add(Discount);
                }
            }
        }
    }
}
