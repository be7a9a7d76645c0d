/*
 * Builds the list of remote service panels once, from an encrypted config file beside this
 * assembly. The constructor decrypts the file to XML and, for each child of the Services element,
 * reads its settings, loads the named assembly, creates the class and copies the settings onto it.
 * The form reads the list, and HasVisibleControls checks it against the user's security. Load
 * failures are appended to RemoteS.log instead of being thrown.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Xml;
using System.IO;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.RemoteServicesManager
{
	public class RemoteServicesClient
	{
		private string sAppPath;
		private clsApplicationObject appObject;
		private ArrayList alControls;
		public RemoteServicesClient(clsApplicationObject AppObject)
		{
			appObject = AppObject;
			alControls = new System.Collections.ArrayList();
			LoadConfig();
		}


        /// <summary>
        /// Stops at the first control the user may see; an empty list, or one where no setting
        /// passes, gives false.
        /// </summary>
        public bool HasVisibleControls
        {
            get
            {
                bool b = false;
                foreach (IRemoteServiceClientControl oControl in alControls)
                {
                    if(appObject.User.ValidateSecurity(oControl.VisibleSecuritySetting))
                    {
                        b = true;
                        break;
                    }
                }
                return b;
            }
        }


		/// <summary>
		/// Returns the internal list itself, holding every loaded control whatever the user's
		/// security.
		/// </summary>
		public ArrayList RemoteServiceObjects
		{
			get{return alControls;}
		}

		private void LoadConfig()
		{
			try
			{
				string sTmpAppPath;
				string sXML = null;
				TormeVex.Security.Encryption oEncrypt = new TormeVex.Security.Encryption();
				// This assembly's location finds the config beside the DLL whatever the working
				// directory is.
				sTmpAppPath = typeof(RemoteServicesClient).Assembly.Location;
				sTmpAppPath = Path.GetDirectoryName(sTmpAppPath);
				sAppPath = sTmpAppPath;


				string sFileName = Path.Combine(sTmpAppPath, "RemoteServices.config.enc");
				// A missing file leaves sXML null, so the list stays empty and nothing is logged.
				if(File.Exists(sFileName))
				{
					sXML = oEncrypt.Decrypt(sFileName);
				}

				if(sXML != null)
				{
					XmlDocument oXMLDoc = new XmlDocument();
					// With no resolver, external DTDs and entities are not fetched while parsing.
					oXMLDoc.XmlResolver = null;
					oXMLDoc.LoadXml(sXML);

					XmlNode rootNode = oXMLDoc.DocumentElement;
					XmlNode xmlNodeServices = rootNode.SelectSingleNode("Services");
					foreach(XmlNode xmlChildNode in xmlNodeServices.ChildNodes)
					{
						IRemoteServiceClientControl oControl = null;

						// Every child of Services is read as an entry; a missing element or a
						// non-numeric TCPPort throws outside the inner try, ending the loop while
						// keeping entries already added.
						string sDisplayName = xmlChildNode.SelectSingleNode("DisplayName").InnerText;
						string sAssembly = xmlChildNode.SelectSingleNode("Assembly").InnerText;
						string sAssemblyLocation = xmlChildNode.SelectSingleNode("AssemblyLocation").InnerText;
						string sClass = xmlChildNode.SelectSingleNode("Class").InnerText;
						string sIPAddress = xmlChildNode.SelectSingleNode("IPAddress").InnerText;
						int iPort = int.Parse(xmlChildNode.SelectSingleNode("TCPPort").InnerText);
						string sServiceName = xmlChildNode.SelectSingleNode("ServerName").InnerText;
						string sVisibleSetting = xmlChildNode.SelectSingleNode("VisibleSecuritySetting").InnerText;

						// A panel that fails to load is logged and skipped, so the other services
						// still appear.
						try
						{
							oControl = CreateCustomControl(sAssembly, sClass, sAssemblyLocation);
						}
						catch(Exception exLoad)
						{
							WriteErrorFile(Path.Combine(sAppPath, "RemoteS.log"), exLoad.Message + exLoad.Source + exLoad.StackTrace);
						}

						if(oControl != null)
						{
							oControl.AppObject = appObject;
							oControl.DisplayName = sDisplayName;
							oControl.IPAddress = sIPAddress;
							oControl.ServerName = sServiceName;
							oControl.TCPPort = iPort;
							oControl.VisibleSecuritySetting = sVisibleSetting;
							alControls.Add(oControl);
						}

					}
				}
			}
			catch(Exception ex)
			{
				WriteErrorFile(Path.Combine(sAppPath, "RemoteS.log"), ex.Message + ex.Source + ex.StackTrace);
			}
		}


		/// <summary>
		/// Appends to the file, creating it if absent; any write failure is swallowed so logging
		/// never throws.
		/// </summary>
		private void WriteErrorFile(string FileName, string Message)
		{
			try
			{
				StreamWriter w = new StreamWriter(FileName, true);
				w.Write(Message);
				w.Close();
			}
			catch
			{

			}
		}

		/// <summary>
		/// A non-blank AssemblyLocation is loaded as a file path; an empty or whitespace-only one
		/// falls back to loading by assembly name. CreateInstance matches ClassName ignoring case
		/// and returns null for an unknown type, turned into an ApplicationException; a type
		/// lacking the interface fails the cast.
		/// </summary>
		private IRemoteServiceClientControl CreateCustomControl(string AssemblyName, string ClassName, string AssemblyLocation)
		{
			IRemoteServiceClientControl oControl = null;
            Assembly dynamicAssembly;

			if(AssemblyLocation.Trim().Length > 0)
			{
                dynamicAssembly = Assembly.LoadFrom(AssemblyLocation);
			}
			else
			{
                dynamicAssembly = Assembly.Load(AssemblyName);
			}

            if (dynamicAssembly != null)
			{
                oControl = (IRemoteServiceClientControl)dynamicAssembly.CreateInstance(ClassName, true);
				if(oControl == null)
				{
					throw new ApplicationException("Could not create object " + AssemblyName + "." + ClassName);
				}
			}
			return oControl;
		}
	}
}
