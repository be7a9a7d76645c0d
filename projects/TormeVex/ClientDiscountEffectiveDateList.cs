/*
 * Keeps an ordered collection of ClientDiscountEffectiveDate entries. In XML it writes one
 * ClientDiscountEffectiveDates element holding each entry's own XML; binary handling is left to
 * the base list, which gets a version number and the child type through two overrides.
 */
using System;
using System.Text;
using System.Xml;

using WeltaRia.WebCommon;

namespace TormeVex
{
    public class ClientDiscountEffectiveDateList : AWTSBinarySerializationList<ClientDiscountEffectiveDate>
    {
        private const short m_iBinarySerializeVersion = 1;

        protected override short BinarySerializeVersion
        {
            get
            {
                return ClientDiscountEffectiveDateList.m_iBinarySerializeVersion;
            }
        }

        protected override Type ChildObjectType
        {
            get
            {
                return typeof(ClientDiscountEffectiveDate);
            }
        }

        /// <summary>
        /// An empty list still writes an empty ClientDiscountEffectiveDates element.
        /// </summary>
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("ClientDiscountEffectiveDates");

            foreach (ClientDiscountEffectiveDate di in this)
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

            // Flush and Close come before ToString so that no buffered text is lost.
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
        /// Appends to any entries already present rather than replacing them, and a null root adds
        /// nothing. Only direct children named ClientDiscountEffectiveDate are read, each into a
        /// fresh default entry, so any field missing from the XML keeps the constructor default.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            if (rootNode != null)
            {
                ClientDiscountEffectiveDate cliDiscount;
                XmlNodeList nodes = rootNode.SelectNodes("ClientDiscountEffectiveDate");
                foreach (XmlNode node in nodes)
                {
                    cliDiscount = new ClientDiscountEffectiveDate();
                    cliDiscount.LoadSerialization(node);
                    this.Add(cliDiscount);
                }
            }
        }
    }
}
