/*
 * Describes one discount coming from a quote, client, shipping address or promotion. To the name,
 * value and ID from clsNamefValue it adds a source, a bucket list, a token and a promotion number.
 * XML writing and loading first hand off to the base class for its part, then handle the extra
 * fields, with the token and promotion number written only when set. Binary serialization also
 * writes the base part first and then appends source, token, promotion number and buckets in a
 * fixed order that the reader mirrors.
 */
using System;
using System.Text;
using System.Xml;
using System.IO;

using TormeVex.NameValue;
using WeltaRia.WebCommon;

namespace TormeVex
{
    public class DiscountInfo: clsNamefValue
    {
        /// <summary>
        /// The values are Quote 0, Client 1, ClientShipAddress 2 and Promotion 3. ShippingAddress
        /// is another name for 2, so both names parse to the same value, and the binary form stores
        /// only the number.
        /// </summary>
        public enum DiscountSourceEnum
        {
            Quote,
            Client,
            ClientShipAddress,
            Promotion,
            ShippingAddress = ClientShipAddress
        }

        public DiscountSourceEnum Source;
        public DiscountBucketList Buckets;
        public string Token;
        public int PromotionID;
        /// <summary>
        /// The text form of Source used by XML loading. An empty string means Quote; other text
        /// goes to Enum.Parse, which is case-sensitive, also accepts a number such as "3", and
        /// throws ArgumentException for an unknown name.
        /// </summary>
        public string SourceStr
        {
            get
            {
                return Source.ToString();
            }
            set
            {
                if (value.Length == 0)
                    Source = DiscountSourceEnum.Quote;
                else
                    Source = (DiscountSourceEnum)Enum.Parse(typeof(DiscountSourceEnum), value);
            }
        }

        /// <summary>
        /// Gives an empty instance with a non-null bucket list, which binary loading then fills in
        /// place.
        /// </summary>
        public DiscountInfo()
        {
            Source = DiscountSourceEnum.Quote;
            Buckets = new DiscountBucketList();
            Token = string.Empty;
            PromotionID = 0;
        }

        public DiscountInfo(
            clsNamefValue NameVal, 
            DiscountSourceEnum Source): 
            this(NameVal.Name, NameVal.Value, NameVal.ID, Source, new DiscountBucketList())
        {
        }

        /// <summary>
        /// On this path Token stays null, PromotionID stays 0, and Buckets is stored exactly as
        /// passed.
        /// </summary>
        public DiscountInfo(
            string Name,
            float Value,
            Guid DiscountID,
            DiscountSourceEnum Source,
            DiscountBucketList Buckets):
            base(Name, Value, DiscountID)
        {
            this.Source = Source;
            this.Buckets = Buckets;
        }

        public DiscountInfo(
            string Name,
            float Value,
            Guid DiscountID,
            DiscountSourceEnum Source,
            DiscountBucketList Buckets,
            string Token):
            this(Name, Value, DiscountID, Source, Buckets)
        {
            this.Token = Token;
        }

        public DiscountInfo(
            string Name,
            float Value,
            Guid DiscountID,
            DiscountSourceEnum Source,
            DiscountBucketList Buckets,
            string Token,
            int PromotionID):
            this(Name, Value, DiscountID, Source, Buckets, Token)
        {
            this.PromotionID = PromotionID;
        }

        /// <summary>
        /// The clone is a new DiscountInfo but shares the same Buckets list object, so bucket
        /// changes made through either one are seen by both.
        /// </summary>
        public object Clone()
        {
            return new DiscountInfo(this.Name, this.Value, 
                this.ID, this.Source, this.Buckets, this.Token, 
                this.PromotionID);
        }

        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter myXmlTextWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            myXmlTextWriter.WriteStartElement("DiscountInfo");

            WriteSerializedPropertiesPrivate(myXmlTextWriter);

             myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.Flush();
            myXmlTextWriter.Close();

            return sb.ToString();
        }

        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("DiscountInfo");

            WriteSerializedPropertiesPrivate(myXmlTextWriter);

            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Base fields come first, then source, buckets, token and promotion number.
        /// LoadSerialization finds the last four by element name, so their order among themselves
        /// does not matter to it.
        /// </summary>
        private void WriteSerializedPropertiesPrivate(XmlWriter myXmlTextWriter)
        {
            base.WriteSerializedProperties(myXmlTextWriter);

            myXmlTextWriter.WriteStartElement("source");
            myXmlTextWriter.WriteAttributeString("Value", Source.ToString());
            myXmlTextWriter.WriteEndElement();

            if (Buckets != null && Buckets.Count > 0)
            {
                // The bucket XML is inserted unescaped as ready-made markup. A null or empty list
                // writes nothing, and on load that leaves Buckets untouched.
                myXmlTextWriter.WriteRaw(Buckets.GetSerialization());
            }

            if (Token != null && Token.Length > 0)
            {
                myXmlTextWriter.WriteStartElement("token");
                myXmlTextWriter.WriteAttributeString("Value", Token);
                myXmlTextWriter.WriteEndElement();
            }

            // Zero and negative numbers are not written, so on load PromotionID keeps whatever it
            // already held, which is 0 for a default instance.
            if (PromotionID > 0)
            {
                myXmlTextWriter.WriteStartElement("PromotionID");
                myXmlTextWriter.WriteAttributeString("Value", PromotionID.ToString());
                myXmlTextWriter.WriteEndElement();
            }
        }

        protected void WriteSerializedProperties(XmlTextWriter myXmlTextWriter)
        {
            this.WriteSerializedPropertiesPrivate(myXmlTextWriter);
        }

        public void LoadSerialization(string serialization)
        {
            XmlDocument oDoc = new XmlDocument();
            oDoc.LoadXml(serialization);
            LoadSerialization(oDoc.DocumentElement);
        }

        /// <summary>
        /// Each extra element is optional, and missing ones keep the current values. A
        /// DiscountBuckets child replaces Buckets with a new list rather than adding to the old
        /// one.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            base.LoadSerialization(rootNode);

            XmlNode SourceNode = rootNode.SelectSingleNode("source");
            if (SourceNode != null)
            {
                XmlNode node = SourceNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    this.SourceStr = node.Value;
                }
            }

            XmlNode BucketNode = rootNode.SelectSingleNode("DiscountBuckets");
            if (BucketNode != null)
            {
                this.Buckets = new DiscountBucketList();
                this.Buckets.LoadSerialization(BucketNode);
            }

            XmlNode TokenNode = rootNode.SelectSingleNode("token");
            if (TokenNode != null)
            {
                XmlNode node = TokenNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    this.Token = node.Value;
                }
            }

            XmlNode PromoIDNode = rootNode.SelectSingleNode("PromotionID");
            if (PromoIDNode != null)
            {
                XmlNode node = PromoIDNode.Attributes.GetNamedItem("Value");
                if (node != null)
                {
                    // Convert.ToInt32 throws FormatException for non-numeric text.
                    this.PromotionID = Convert.ToInt32(node.Value);
                }
            }
        }

        /// <summary>
        /// The base part is written with CalledFromParent true, and the caller's flag goes only to
        /// ReturnData at the end. The field order here must match LoadBinarySerialization.
        /// </summary>
        protected override byte[] GetBinarySerialization(WeltaRia.WebCommon.SerializationWriter writer, bool CalledFromParent)
        {
            base.GetBinarySerialization(writer, true);
            writer.WriteOptimized(Convert.ToInt32(this.Source));
            writer.Write(this.Token);
            writer.WriteOptimized(this.PromotionID);
            this.Buckets.GetBinarySerialization(writer);
            return WeltaRia.WebCommon.SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        protected override void LoadBinarySerialization(WeltaRia.WebCommon.SerializationReader reader, bool CalledFromParent)
        {
            base.LoadBinarySerialization(reader, true);
            this.Source = (DiscountSourceEnum)reader.ReadOptimizedInt32();
            this.Token = reader.ReadString();
            this.PromotionID = (int)reader.ReadOptimizedInt32();
            // Loads into the existing Buckets instance, which therefore must be non-null before
            // reading.
            this.Buckets.LoadBinarySerialization(reader);
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
    }
}
