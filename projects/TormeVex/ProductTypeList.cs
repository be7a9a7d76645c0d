/*
 * Keeps a list of ProductType items that always starts with a placeholder whose ID is 0 and whose
 * name is "Not Specified". The XML output leaves out items with an ID of zero or less. Loading
 * from a node clears the list and re-adds the placeholder before reading the children, so a round
 * trip ends with one placeholder at index 0 followed by the saved items. Binary serialization is
 * left to the base list, which gets the version and child type from the two overridden properties.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Web ;
using System.Net.Mail;
using System.Text;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Security.Cryptography;
using System.Runtime.Serialization.Formatters;
using System.Runtime.Serialization.Formatters.Binary;
using WeltaRia.WebCommon;

namespace TormeVex
{
    public class ProductTypeList : AWTSBinarySerializationList<ProductType>
    {
        #region private constants
        /// <summary>
        ///   Version number used by our custom serialization routines
        /// </summary>
        const short m_iBinarySerializeVersion = 0x001;

        #endregion

        #region constructor
        /// <summary>
        /// The parameterless ProductType constructor supplies ID 0 and the default name, so even a
        /// list that is never loaded has one entry.
        /// </summary>
        public ProductTypeList () :base ()
        {
            this.Add(new ProductType ());
        }
        #endregion


        #region Serialize
        /// <summary>
        /// Function to serialize this object.
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();

            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("ProductTypeList");

            // An item with ID 0 or a negative ID is never written. For example, a list holding IDs
            // 0, 3 and 7 produces two ProductType elements.
            foreach (ProductType item in this)
            {
                // do not try to serialize the "Not Specified" type
                if (item.ID > 0)
                {
                    writer.WriteRaw(item.GetSerialization());
                }
            }

            writer.WriteEndElement();

            writer.Flush();
            writer.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Function to deserialize this object.
        /// </summary>
        /// <param name="sXML"></param>
        public void LoadSerialization(string sXML)
        {
            // Null or empty input returns at once and leaves the list as it was, including the
            // placeholder added by the constructor.
            if(string.IsNullOrEmpty (sXML))
            {
                return;
            }
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);

            this.LoadSerialization(doc.DocumentElement);
        }

        /// <summary>
        /// Function to deserialize this object given an xml node with its serialized data.
        /// </summary>
        /// <param name="DataNode"></param>
        public void LoadSerialization(System.Xml.XmlNode DataNode)
        {
            if (DataNode == null)
            {
                return;
            }
            // Clearing first stops repeated loads from stacking items. The placeholder has to be
            // added back because GetSerialization left it out.
            this.Clear();
            this.Add(new ProductType());
            // Each child of the node is read as one ProductType, and each must contain ID and Name
            // elements.
            foreach (System.Xml.XmlNode node in DataNode.ChildNodes)
            {
                ProductType newItem = new ProductType();
                newItem.LoadSerialization(node);
                this.Add(newItem);
            }
        }
        #endregion

        #region Binary Serialization
        #region Properties
        protected override short BinarySerializeVersion
        {
            get
            {
                return m_iBinarySerializeVersion;
            }
        }

        protected override Type ChildObjectType
        {
            get
            {
                return typeof(ProductType);
            }
        }
        #endregion
        #endregion
    }
}
