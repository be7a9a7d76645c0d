using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Net.Mail;
using System.Web;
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
    public class ProductType : AWTSBinarySerialization
    {
        #region private types
        const short m_iBinarySerializeVersion = 0x001;
        #endregion

        #region private const variables
        /// <summary>
        /// The placeholder entry that ProductTypeList keeps at index 0; with ID 0 it is never
        /// written to XML.
        /// </summary>
        private const string DEFAULT_NAME = "Not Specified";

        #endregion

        #region Constructor

        /// <summary>
        /// ID 0 marks the placeholder; the list uses ID &gt; 0 to tell real types from it.
        /// </summary>
        public ProductType () : this (0, DEFAULT_NAME)
        {
        }

        public ProductType(string Name):this(0,Name)
        {
        }

        public ProductType (int ID, string Name)
        {
            this.ID = ID;
            this.Name = Name;
        }
        #endregion

        #region properties
        public int ID
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }
        #endregion

        #region Public Implemented Methods
        public override string ToString()
        {
            return this.Name;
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
            writer.WriteStartElement("ProductType");

            writer.WriteStartElement("ID", null);
            writer.WriteString(ID.ToString());
            writer.WriteEndElement();

            writer.WriteStartElement("Name", null);
            writer.WriteString(Name);
            writer.WriteEndElement();

            writer.WriteEndElement();

            writer.Flush();
            writer.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Function to deserialize this object.
        /// </summary>
        /// <param name="xml"></param>
        public void LoadSerialization(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);

            this.LoadSerialization(doc.DocumentElement);
        }

        /// <summary>
        /// Function to deserialize this object given an xml node with its serialized data.
        /// </summary>
        /// <param name="DataNode"></param>
        public void LoadSerialization(System.Xml.XmlNode DataNode)
        {
            XmlNode valNode = DataNode.SelectSingleNode("ID");
            // Convert.ToInt32 gives 0 for a null string, but a missing ID element still throws
            // here, because valNode is null.
            this.ID = Convert.ToInt32(valNode.InnerText);

            valNode = DataNode.SelectSingleNode("Name");
            this.Name = valNode.InnerText;
        }

        #endregion

        #region Binary Serialization

        #region Methods
        /// <summary>
        /// This is called when we are serializing this object from a parent object as part of a bigger context.  In this
        /// case, we want to just return a restult that will then be serialized as part of a larger serialization byte
        /// array.  This function creates a structure version based on what fields are populated in this object and
        /// serializes up to the Writer buffer.
        /// </summary>
        /// <returns></returns>
        protected override Byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            // serialize the version of this code whenever we call the binary serialization.
            // this allows us to track backwards compatibility over time
            writer.WriteOptimized(m_iBinarySerializeVersion);
            // The read side takes the version, then ReadOptimizedInt32, then ReadString, so this
            // order and these types must stay.
            writer.WriteOptimized(ID);
            writer.Write(Name);

            // terminates the version and returns the data as a byte array.
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }

        /// <summary>
        /// This is called to load our data from the binary serialization.  The parent object
        /// is handing us its Reader class, which already has its data loaded.  This lets us
        /// make a nested structure call to load the binary structure as far as it need be
        /// based on the version of the structure that was saved in the first place.
        /// </summary>
        /// <param name="reader"></param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception (SerializationReader.GetVersionMismatchMessage());
            }

            ID = reader.ReadOptimizedInt32 ();
            Name = reader.ReadString();
            // When a parent passed the reader, it keeps reading after this object, so only a
            // standalone load closes the stream.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }

        #endregion
        #endregion
    }
}
