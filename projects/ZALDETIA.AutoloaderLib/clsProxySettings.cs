using System;
using System.IO;
using System.Xml;
using System.Windows.Forms;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Proxy options are kept in ProxySetting.xml under the current working directory, not the
	/// application folder, and the password is saved as plain text.
	/// </summary>
	public class clsProxySettings
	{
		public const string PROXY_SETTING_FILE = "ProxySetting.xml";
		private	string  m_sUsername;
		private	string	m_sPassword;
		private	string	m_sAddress;
		private	string	m_sDomain;
		private string  m_sPort;
		private bool	m_bUseProxy;

		public clsProxySettings()
		{
			m_sUsername = "";
			m_sPassword = "";
			m_sPort = "";
			m_sAddress = "";
			m_sDomain = "";
			m_bUseProxy = false;
		}

		/// <summary>
		/// A missing file leaves the defaults in place, and each absent element leaves its field as
		/// it was. A malformed file or a non-boolean UseProxySettings value throws, and the reader
		/// is closed either way.
		/// </summary>
		public void LoadSettings()
		{
			FileInfo fi = new FileInfo(PROXY_SETTING_FILE);
			if (!fi.Exists)
				return;

			XmlDocument settingsDoc;
			XmlNode settingsNode;
			XmlNode rootNode;

			XmlTextReader myReader = new XmlTextReader(PROXY_SETTING_FILE);
			try
			{
			myReader.XmlResolver = null;
			settingsDoc = new XmlDocument();
			settingsDoc.Load(myReader);
			
			//GetRootNode
			rootNode = settingsDoc.DocumentElement;
			
			//Proxy Settings
			settingsNode = rootNode.SelectSingleNode("UseProxySettings");
			if(settingsNode != null)
				m_bUseProxy = System.Convert.ToBoolean(settingsNode.InnerText);

			//Username
			settingsNode = rootNode.SelectSingleNode("Username");
			if(settingsNode != null)
				m_sUsername = settingsNode.InnerText;

			//Password
			settingsNode = rootNode.SelectSingleNode("Password");
			if(settingsNode != null)
				m_sPassword = settingsNode.InnerText;
			
			//Domain
			settingsNode = rootNode.SelectSingleNode("Domain");
			if(settingsNode != null)
				m_sDomain = settingsNode.InnerText;

			//Address
			settingsNode = rootNode.SelectSingleNode("Address");
			if(settingsNode != null)
				m_sAddress = settingsNode.InnerText;

			//Port
			settingsNode = rootNode.SelectSingleNode("Port");
			if(settingsNode != null)
				m_sPort = settingsNode.InnerText;

			}
			finally
			{
				myReader.Close();
			}

		}

		public void SaveSettings()
		{
			// UTF-8 encoding keeps every character in the values, so they come back the same
			// from LoadSettings. The writer overwrites the file
			// each time.
			XmlTextWriter tw = new XmlTextWriter(PROXY_SETTING_FILE, System.Text.Encoding.UTF8);

			tw.Formatting = System.Xml.Formatting.Indented;

			// Start writing the document
			tw.WriteStartDocument();
			tw.WriteStartElement("ProxySettings");
			
			//Write UseProxy
			tw.WriteStartElement("UseProxySettings");
			tw.WriteString(this.m_bUseProxy.ToString());
			tw.WriteEndElement();

			//Write Username
			tw.WriteStartElement("Username");
			tw.WriteString(m_sUsername);
			tw.WriteEndElement();
			
			//Write Password
			tw.WriteStartElement("Password");
			tw.WriteString(m_sPassword);
			tw.WriteEndElement();
			
			//Write Domain
			tw.WriteStartElement("Domain");
			tw.WriteString(m_sDomain);
			tw.WriteEndElement();
			
			//Write Address
			tw.WriteStartElement("Address");
			tw.WriteString(this.m_sAddress);
			tw.WriteEndElement();
			
			//Write Port
			tw.WriteStartElement("Port");
			tw.WriteString(m_sPort);
			tw.WriteEndElement();

			tw.WriteEndElement();
			
			// WriteEndDocument will close any open elements for you.
			tw.WriteEndDocument();
			tw.Close();
		}

		public bool UseProxy
		{
			get{return m_bUseProxy;}
			set{m_bUseProxy = value;}
		}

		public string Username
		{
			get{return m_sUsername;}
			set{m_sUsername = value;}
		}

		public string Password
		{
			get{return m_sPassword;}
			set{m_sPassword = value;}
		}
			
		public string Address
		{
			get{return m_sAddress;}
			set{m_sAddress = value;}
		}			

		public string Domain
		{
			get{return m_sDomain;}
			set{m_sDomain = value;}
		}

		public string Port
		{
			get{return m_sPort;}
			set{m_sPort = value;}
		}
	}
	
}
