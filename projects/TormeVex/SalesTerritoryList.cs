using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Xml;
using System.Text;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// Summary description for SalesTerritoryList.
    /// </summary>
    public class SalesTerritoryList : AWTSBinarySerializationList<SalesTerritory>
    {
        #region Data Members
        /// <summary>
        ///   Version number used by our custom serialization routines
        /// </summary>
        const short m_iBinarySerializeVersion = 0x001;

        #endregion

        #region Properties
        /// <summary>
        /// This indexer hides the base indexer with a typed one and passes every read and write to
        /// the base.
        /// </summary>
        public SalesTerritory this[int indexin]
        {
            set
            {
                base[indexin] = value;
            }
            get
            {
                return base[indexin];
            }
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
            writer.WriteStartElement("SalesTerritoryList");

            foreach (SalesTerritory item in this)
            {
                writer.WriteRaw(item.GetSerialization());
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
            XmlDocument xDoc = new XmlDocument();
            xDoc.LoadXml(sXML);

            // Items are appended, not replaced: loading twice into the same list duplicates
            // entries.
            foreach (XmlNode node in xDoc.DocumentElement.ChildNodes)
            {
                SalesTerritory newItem = new SalesTerritory();
                newItem.LoadSerialization(node);
                this.Add(newItem);
            }
        }

        /// <summary>
        /// Function to deserialize this object given an xml node with its serialized data.
        /// </summary>
        /// <param name="rootNode"></param>
        public void LoadSerialization(System.Xml.XmlNode rootNode)
        {
            // This takes the list element itself, for callers that already hold a parsed document;
            // children are appended as in the string overload.
            foreach (System.Xml.XmlNode node in rootNode.ChildNodes)
            {
                SalesTerritory newItem = new SalesTerritory();

                newItem.LoadSerialization(node);

                this.Add(newItem);
            } // foreach (System.Xml.XmlNode node in rootNode.ChildNodes)
        } // public void LoadSerialization(System.Xml.XmlNode rootNode)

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
                return typeof(SalesTerritory);
            }
        }
        #endregion
        #endregion
    }//End Class
}
