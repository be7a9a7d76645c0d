/*
 * Keeps a list of ClientTaxCode items and converts the whole list to and from XML, using a
 * ClientTaxCodeList root that holds one ClientTaxCode element per item. Binary serialization is
 * handled by the base list, which gets the version number and child type from the two overridden
 * properties.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Web;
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
	/// <summary>
	/// Summary description for ClientTaxCodeList.
	/// </summary>
	public class ClientTaxCodeList : AWTSBinarySerializationList<ClientTaxCode>
	{
		/// <summary>
		/// BinarySerializeVersion returns this number for the base list's binary format.
		/// </summary>
		const short m_iBinarySerializeVersion = 0x001;

        #region Binary Serialization Properties
        protected override short BinarySerializeVersion
        {
            get
            {
                return m_iBinarySerializeVersion;
            }
        }

        /// <summary>
        /// This tells the base list which type to create for each child when it reads binary data.
        /// </summary>
        protected override Type ChildObjectType
        {
            get
            {
                return typeof(ClientTaxCode);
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
			writer.WriteStartElement("ClientTaxCodeList");
					
			// Each item's complete fragment is copied in unchanged, in list order.
			foreach (ClientTaxCode item in this)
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

			// Every child of the root is loaded as a ClientTaxCode. Existing items are kept, so
			// loading into a non-empty list appends rather than replaces.
			foreach (XmlNode node in xDoc.DocumentElement.ChildNodes )
			{
				ClientTaxCode newItem = new ClientTaxCode ();
				newItem.LoadSerialization(node);
				this.Add(newItem);
			}
		}		
		#endregion
	}
}
