/*
 * Holds the settings of one application and turns them into an XML string and back.
 * GetSerialization writes a root application element with a Version attribute, then one child
 * element per field, each holding its value in a Value attribute. LoadSerilization parses such a
 * string and passes the root element on to LoadSerialization. GetAttrValue reads an attribute by
 * its position.
 */
using System;
using System.Xml;
using System.Text;
using System.IO;

namespace ZALDETIA.AutoloaderLib	
{
	/// <summary>
	/// Class for an application.
	/// </summary>
	public partial class clsApplication
	{
		/// <summary>
		/// Written as the Version attribute of the root element, so a reader can tell which layout
		/// it is parsing.
		/// </summary>
		private const int SerializationVersion = 1;
		private Guid m_gID;
		private string m_sName;
		private string m_sInstallName;
		private string m_sBasePath;
		private string m_sManifestFile;
		private bool m_bAllUsers;

		#region constructor
		/// <summary>
		/// Every field starts as Guid.Empty, an empty string or false, so a fresh instance has no
		/// null fields.
		/// </summary>
		public clsApplication()
		{
			m_gID = Guid.Empty;
			m_sName = "";
			m_sBasePath = "";
			m_sInstallName = "";
			m_sManifestFile = "";
			m_bAllUsers = false;
		}
		#endregion

		#region Properties
		public System.Guid ID
		{
			get{return m_gID;}
			set{m_gID = value;}
		}

		public string Name
		{
			get{return m_sName;}
			set{m_sName = value;}
		}

		public string BasePath
		{
			get{return m_sBasePath;}
			set{m_sBasePath = value;}
		}

		public string InstallName
		{
			get{return m_sInstallName;}
			set{m_sInstallName = value;}
		}

		public string ManifestFile
		{
			get{return m_sManifestFile;}
			set{m_sManifestFile = value;}
		}

		public bool AllUsers
		{
			get{return m_bAllUsers;}
			set{m_bAllUsers = value;}
		}
		#endregion

		public string GetSerialization()
		{
			string sRet="";
			byte[] data = null;
			
			// write the xml data to a memory stream
			MemoryStream ms = new MemoryStream();
			XmlTextWriter xmlWriter = new XmlTextWriter(ms, null);
			xmlWriter.Formatting = Formatting.Indented;

			// WriteStartDocument is never called, so the output has no XML declaration and begins
			// with the application element.
			xmlWriter.WriteStartElement("application");
			xmlWriter.WriteAttributeString("Version", SerializationVersion.ToString());
			
			xmlWriter.WriteStartElement("id");
			xmlWriter.WriteAttributeString("Value", m_gID.ToString());
			xmlWriter.WriteEndElement();

			xmlWriter.WriteStartElement("name");
			xmlWriter.WriteAttributeString("Value", m_sName);
			xmlWriter.WriteEndElement();

			xmlWriter.WriteStartElement("installname");
			xmlWriter.WriteAttributeString("Value", m_sInstallName);
			xmlWriter.WriteEndElement();
			
			xmlWriter.WriteStartElement("basepath");
			xmlWriter.WriteAttributeString("Value", m_sBasePath);
			xmlWriter.WriteEndElement();

			xmlWriter.WriteStartElement("manifestfile");
			xmlWriter.WriteAttributeString("Value", m_sManifestFile);
			xmlWriter.WriteEndElement();

			xmlWriter.WriteStartElement("allusers");
			// bool.ToString writes "True" or "False".
			xmlWriter.WriteAttributeString("Value", m_bAllUsers.ToString());
			xmlWriter.WriteEndElement();

			xmlWriter.WriteEndElement();
			// Flushing before ToArray pushes buffered output into the stream; without it the bytes
			// could be incomplete.
			xmlWriter.Flush();
			data = ms.ToArray();

			// create a string from the xml data written to the memory stream
			// The writer emits UTF-8, so the bytes are decoded as UTF-8.
			sRet = Encoding.UTF8.GetString(data);

			// clean-up
			xmlWriter.Close();
			xmlWriter = null;
			ms.Close();
			ms = null;

			return(sRet);
		}

		public void LoadSerilization(string serializedData)
		{
			XmlDocument xmlDoc = new XmlDocument();
			// A null resolver stops the parser from fetching external resources, such as DTDs,
			// that the input refers to.
			xmlDoc.XmlResolver = null;
			xmlDoc.LoadXml(serializedData);

			XmlNode node = xmlDoc.DocumentElement;
			LoadSerialization(node);
		}
		
		private string GetAttrValue(XmlNode node, int Count)
		{
			XmlNamedNodeMap m = node.Attributes;			
			// Item returns null for an index past the last attribute, so reading Value then
			// throws.
			return m.Item(Count).Value;
		}
	}
}
