/*
 * Holds up to four parts of configurator data (a client record, a discount list, a promotion list
 * and an applied-promotion list) and converts them to and from XML. Writing opens one wrapper
 * element and asks each non-null part to write itself inside it. Reading walks the wrapper's child
 * elements and rebuilds each part from the element whose name matches.
 */
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using Ionic.Zip;

namespace TormeVex
{
    public class ConfiguratorInfoByPKVendor
    {
        public ConfiguratorInfoByPKVendor()
        {
        }

        public ConfiguratorInfoByPKVendor(ClientInfo ClientInfo, DiscountInfoList Discounts, PromotionList Promotions, AppliedPromotionList AppliedPromotions)
        {
            this.ClientInfo = ClientInfo;
            this.Discounts = Discounts;
            this.Promotions = Promotions;
            this.AppliedPromotions = AppliedPromotions;
        }

        public ClientInfo ClientInfo { get; set; }
        public DiscountInfoList Discounts { get; set; }
        public PromotionList Promotions { get; set; }
        public AppliedPromotionList AppliedPromotions { get; set; }
        #region serialization
        /// <summary>
        /// Parts are written in a fixed order, and a null part produces no element at all. When the
        /// XML is read back, that property is left as it was, not set to an empty object.
        /// </summary>
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("configuratorinfobypkvendor");

            if (this.ClientInfo != null)
            {
                this.ClientInfo.GetSerialization(myXmlTextWriter);
            }
            if (this.Discounts != null)
            {
                this.Discounts.GetSerialization(myXmlTextWriter);
            }
            if (Promotions != null)
            {
                Promotions.GetSerialization(myXmlTextWriter);
            }

            if (AppliedPromotions != null)
            {
                AppliedPromotions.GetSerialization(myXmlTextWriter);
            }
            myXmlTextWriter.WriteEndElement();
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter myXmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            GetSerialization(myXmlTextWriter);

            // The writer buffers its output, so it must be flushed and closed before the builder
            // is read. Otherwise the returned string can be cut short.
            myXmlTextWriter.Flush();
            myXmlTextWriter.Close();

            return sb.ToString();
        }

        public void LoadSerialization(string SerializationData)
        {

            XmlDocument myXmlDoc = new XmlDocument();
            myXmlDoc.LoadXml(SerializationData);

            LoadSerialization(myXmlDoc.DocumentElement);

        }
        /// <summary>
        /// The root element's own name is not checked, and only element children are examined.
        /// Unknown names are ignored, and a repeated name replaces the part built from the earlier
        /// element. A part with no matching element keeps whatever value it had before the call.
        /// </summary>
        public void LoadSerialization(XmlNode RootNode)
        {
            foreach (XmlNode thischildNode in RootNode.ChildNodes)
            {
                if (thischildNode.NodeType == XmlNodeType.Element)
                    switch (thischildNode.Name)
                    {
                        // Names are matched case-sensitively, and this label is all lowercase
                        // while the other three are PascalCase.
                        case "clientinfo":
                            ClientInfo = new ClientInfo();
                            this.ClientInfo.LoadSerialization(thischildNode);
                            break;

                        case "DiscountInfoList":
                            //<Start DiscountInfo>
                            this.Discounts = new DiscountInfoList();
                            this.Discounts.LoadSerialization(thischildNode);
                            break;

                        case "PromotionList":
                            //<Start PromotionList>
                            this.Promotions = new PromotionList();
                            this.Promotions.LoadSerialization(thischildNode);
                            break;

                        case "AppliedPromotionList":
                            //<Start AppliedPromotionList>
                            this.AppliedPromotions = new AppliedPromotionList();
                            this.AppliedPromotions.LoadSerialization(thischildNode);
                            break;
                    }

            }

        }

        #endregion //#region serialization
    }
}
