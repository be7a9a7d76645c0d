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
	/// Summary description for SalesTerritory.
	/// </summary>
	public class SalesTerritory : AWTSBinarySerialization
	{
        #region Data Members
        /// <summary>
        ///   Version number used by our custom serialization routines
        /// </summary>
        const short m_iBinarySerializeVersion = 0x001;

        #region private variables
        private int m_iID;
        private string m_sName;
        #endregion
        #endregion

        #region Constructor
        /// <summary>
        /// Name starts as an empty string, not null, so ToString and XML writing have a value
        /// before anything is loaded.
        /// </summary>
        public SalesTerritory()
		{
			m_iID = 0;
			m_sName = "";
		}
        #endregion

        #region ToString
        /// <summary>
        /// Allows us to return the name of the territory and have it work
        /// as expected in a combo box.
        /// </summary>
        /// <returns></returns>
        public override string ToString () 
        { 
            return m_sName;
        }
        #endregion

        #region Properties
        public int ID
		{
			get { return m_iID; }
			set { m_iID = value; }
		}
        public string Name
		{
			get { return m_sName; }
			set { m_sName = value; }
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
			writer.WriteStartElement("SalesTerritory");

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
		/// <param name="serialization"></param>
		public void LoadSerialization(string serialization)
		{
			XmlDocument xDoc = new XmlDocument();
			xDoc.LoadXml(serialization);

			this.LoadSerialization(xDoc.DocumentElement);
		}

		/// <summary>
		/// Function to deserialize this object given an xml node with its serialized data.
		/// </summary>
		/// <param name="node"></param>
		public void LoadSerialization(System.Xml.XmlNode node)
		{
            // The CultureInfo attribute is read but neither field below uses it; ID always parses
            // with the current culture.
            System.IFormatProvider cultureInfo = System.Globalization.CultureInfo.InvariantCulture;
            if (null != node.Attributes)
            {
                System.Xml.XmlNode cultureInfoNode = node.Attributes.GetNamedItem("CultureInfo");
                if (null != cultureInfoNode)
                {
                    cultureInfo = new System.Globalization.CultureInfo(cultureInfoNode.Value, true);
                }
            }
            // Both elements are required; a missing one gives a null node and the read throws.
            System.Xml.XmlNode valNode = node.SelectSingleNode("ID");
			this.ID = int.Parse(valNode.InnerText);

			valNode = node.SelectSingleNode("Name");
			this.Name = valNode.InnerText;           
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
        #endregion

        #region Methods

        #region Passed Structure Version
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

            // The field order must match LoadBinarySerialization: version, then ID optimized as
            // Int32, then Name.
            writer.WriteOptimized(m_iID);
            writer.Write(m_sName);                        

            // terminates the version and returns the data as a byte array.
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }
        #endregion

        #region Passed Structure Version
        /// <summary>
        /// This is called to load our data from the binary serialization.  The parent object
        /// is handing us its Reader class, which already has its data loaded.  This lets us
        /// make a nested structure call to load the binary structure as far as it need be
        /// based on the version of the structure that was saved in the first place.
        /// </summary>
        /// <param name="reader"></param>
        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // A version other than m_iBinarySerializeVersion throws, so a format change needs a
            // new version and a new read path.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw new Exception(SerializationReader.GetVersionMismatchMessage());
            }

            m_iID = reader.ReadOptimizedInt32();
            m_sName = reader.ReadString();

            // Nested reads share the parent's reader, so only a top-level call closes it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }
        #endregion
        #endregion
        #endregion
    }//End Class
}
