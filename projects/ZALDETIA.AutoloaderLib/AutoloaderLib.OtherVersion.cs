/*
 * Keeps a client installation in step with an update web service. It builds an MD5 manifest of the
 * local files, fetches the server's manifests and version numbers, compares the two sides, and
 * writes an XML update plan listing everything that must be downloaded or patched. Nearly every
 * server call first runs IsSessionIdValid, which may sign in again with the stored username and
 * password and replace SessionID, then builds a fresh service proxy carrying that SessionID in its
 * SOAP header. Local version numbers are read from and written to OleDb databases. Downloaded
 * base64 chunk files are joined by UnZip into one zip, which is checked and then extracted.
 */
using System;
using System.Net;
using System.IO;
using System.Text;
using System.Data;
using System.Data.OleDb;
using System.Xml;
using System.Collections;
using System.Management;
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using System.Text.RegularExpressions;
using System.Security.Cryptography;

using Xceed.Zip;
using Xceed.Compression;
using Xceed.FileSystem;

namespace ZALDETIA.AutoloaderLib
{
	/// <summary>
	/// Summary description for AutoloaderLib.
	/// </summary>
	public partial class AutoloaderLib
	{
        /// <summary>
        /// Timeout in milliseconds given to the service proxies before chunk downloads and liveness
        /// probes, so 90000 allows 90 seconds per call.
        /// </summary>
        public const int TIMEOUT_LENGTH = 90000;
        /// <summary>
        /// Default download chunk in bytes, 92160 = 90 × 1024. GetFileChunked requests this many
        /// bytes per call and shortens only the final request.
        /// </summary>
        public const int CHUNK_SIZE = 92160;
        /// <summary>
        /// Upper bound in bytes for files entered in the local manifest.
        /// RecurseThroughAllDirectories leaves out any file of this size or larger, which also
        /// keeps the (int) cast of a file length in range.
        /// </summary>
        public const int MAX_SIZE = 51200000;
        /// <summary>
        /// Batch size for GetAllBase64Chunk. Its counter starts at 1 and is pre-incremented, so the
        /// collected text is decoded and written after every 59 chunk files, not 60.
        /// </summary>
        public const int CHUNK_COUNT = 60;
        private const string XCEED_LICENSE = "YOUR-XCEED-LICENSE-KEY";
        /// <summary>
        /// These path constants start with a backslash because they are appended straight onto a
        /// directory path. For example, DB_INTEGRATION_PATH + "\\" + file name forms the server
        /// path of a patch file.
        /// </summary>
        public const string DB_INTEGRATION_PATH = "\\DBIntegration";
        public const string BRABEREN_DB = "\\Braberen.mdb";
        private const string BRABEREN_BASE_PATH = "\\Braberen";
        /// <summary>
        /// Compared with upper-cased application names in CompareAllManifests, so it must stay all
        /// upper case.
        /// </summary>
        private const string BRABEREN_APP = "BRABEREN";
        public const string CONFIGURATOR_ID = "201891C3-47B7-4B32-926F-68FA57E4834F";
        public const string DOTNET_TEMP_FOLDER = "\\ZALDETIA_dotnet_temp";		//This folder will be created under leased directory
        /// <summary>
        /// Appended to the directory passed to NewConfigFileExist, so that directory is expected
        /// without a trailing backslash.
        /// </summary>
        public const string AutoloaderConfig = "\\autoloader.config";
        public const string AutoloaderIPConfig = "\\autoloaderIP.config";
        public const string AutoloaderEncryptedConfig = "\\autoloader.config.enc";

		#region Private Members
		/// <summary>
		/// Kept as GUID text. CreateAutolaoderManifest turns it back with new Guid(UserID), so it
		/// must always hold a value in GUID format. IsSessionIdValid overwrites it after each
		/// sign-in attempt.
		/// </summary>
		private string UserID;
		/// <summary>
		/// Sent in the SOAP header of nearly every call. IsSessionIdValid replaces it through its
		/// out argument when it signs in again.
		/// </summary>
		private string SessionID;
		/// <summary>
		/// Filled from the authentication ticket in the constructor or through the Username and
		/// Password setters. Read only when IsSessionIdValid has to sign in again.
		/// </summary>
		private string sUsername, sPassword;
		private string UpdateServer;
        /// <summary>
        /// Must be set through Authenticate_Server before IsSessionIdValid reaches its sign-in
        /// branch, because that branch searches this string for its host part.
        /// </summary>
        private string AuthenticateServer;
		private string RootDirectory;
		private Guid ConfiguratorID;
        // Created on first use: OleDb (the local Access database) is Windows-only, and the
        // start reads no database.
        private OleDbConnection m_oleConnection;
        /// <summary>
        /// One connection object is shared by all local database methods that use it: each sets
        /// ConnectionString, opens, and closes in turn. OleDbConnection refuses a new
        /// ConnectionString while it is open, so one method leaving it open makes the next one
        /// fail, and calls must not overlap.
        /// </summary>
        private OleDbConnection oleConnection
        {
            get { return m_oleConnection ?? (m_oleConnection = new OleDbConnection()); }
        }
		/// <summary>
		/// Filled by GetAutoloaderFiles and read by CreateAutolaoderManifest. It stays null until
		/// the first fetch, so that fetch must come first.
		/// </summary>
		private ArrayList AutoloaderFiles;
        /// <summary>
        /// Receives the raw array from the service by ref in GetAutoloaderFiles before being copied
        /// into AutoloaderFiles.
        /// </summary>
        private string[] arAutoloaderFiles;

        private string RemoteServer1;
        private string SecureService;
        private string AutoloaderService;
        private string ConnectionString;
        private bool SkipAutoloader;
        private bool SetConnString = false;
        private bool m_bInternalUser = false;
        private string m_sApplicationName = "Paradigm+";
        private string m_sApplicationLogo = "application.jpg";
        private string m_sApplicationIcon = "application.ico";
        /// <summary>
        /// Candidate hosts in configuration order. ProcessNode appends one for each
        /// WebHostingServer attribute, and PickBestServerForPK tries them in this order.
        /// </summary>
        private ArrayList m_alWebHostingServers = new ArrayList();

        private CRC oCRC;
        private LogUtility oLogUtil;

		#endregion //  Private Members

		#region Constructor and Public properties

		/// <summary>
		/// Passes empty session and server strings, so the main constructor makes no network call
		/// and marks the connection string as unset.
		/// </summary>
		public AutoloaderLib(string rootDirectory)
			: this("", "", Guid.Empty, "", rootDirectory)
		{}

		/// <summary>
		/// Parameterized constructor
		/// </summary>
		/// <param name="sessionID">Autheticated SessionID from SecureServices</param>
		/// <param name="updateServer">Update Server URI</param>
		/// <param name="rootDirectory">The Root Directory of Braberen</param>
		/// <param name="configuratorID">The ID of Propular configurator</param>
		/// <param name="sConnectionString">Our database's connection string</param>
		public AutoloaderLib(string sessionID, string updateServer, Guid configuratorID, 
			string connectionString, string rootDirectory)
		{
			//default user id
			UserID = Guid.Empty.ToString();

			SessionID = sessionID;
			UpdateServer = updateServer;
			ConfiguratorID = configuratorID;
			RootDirectory = rootDirectory;
			ConnectionString = connectionString;

            // Only the empty or non-empty state is recorded here. ProcessNode sets the same flag
            // again after a configuration file is read.
            if (ConnectionString.Length > 0)
            {
                SetConnString = false;
            }
            else
            {
                SetConnString = true;
            }

            oCRC = new CRC();
            oLogUtil = new LogUtility(rootDirectory);

            // Both Xceed libraries need their key before any zip or compression call, so the key
            // is set on every construction, before UnZip can be used.
            Xceed.Zip.Licenser.LicenseKey = XCEED_LICENSE;
            Xceed.Compression.Licenser.LicenseKey = XCEED_LICENSE;

            // get the username and password of the current session's user
            if (SessionID.Length > 0 && updateServer.Length > 0)
            {
                string strTicket = "";

                // The ticket call uses the SessionID and UpdateServer just stored, so it is made
                // only when both are non-empty.
                if (GetAutheticationTicket(ref strTicket))
                {
                    // The ticket is split on single spaces: "name secret" gives name as the
                    // username and secret as the password. A ticket with no space leaves both
                    // unset.
                    string[] strArray = strTicket.Split(new Char[] { ' ' });

                    if (strArray != null && strArray.Length > 1)
                    {
                        this.sUsername = strArray[0];
                        this.sPassword = strArray[1];
                    }
                }
            }
		}

		/// <summary>
		/// This properties allow setting and getting the Autheticated Session ID of the current UserID
		/// </summary>
		public string User_ID
		{
			get
			{
				return UserID;
			}
			set
			{
				UserID = value;
			}
		}
		/// <summary>
		/// This properties allow setting and getting the Autheticated Session ID
		/// </summary>
		public string Session_ID
		{
			// Write-only. IsSessionIdValid replaces the value whenever it signs in again.
			set
			{
				SessionID = value;
			}
		}
        public string Username
        {
            set
            {
                sUsername = value;
            }
        }
        public string Password
        {
            set
            {
                sPassword = value;
            }
        }
		/// <summary>
		/// This property allows setting the UpdateServer URI
		/// </summary>
		public string Update_Server
		{
			set
			{
				UpdateServer = value;
			}
		}
        /// <summary>
        /// Read only by IsSessionIdValid, when it has to build the sign-in URL.
        /// </summary>
        public string Authenticate_Server
        {
            set
            {
                AuthenticateServer = value;
            }
        }
        /// <summary>
		/// This property allows setting Configurator ID
		/// </summary>
		public Guid Configurator_ID
		{
			set
			{
				ConfiguratorID = value;
			}
		}
        /// <summary>
        /// GetLocalConfigurators reads the connection string through this property; the other
        /// database methods use the field directly. ProcessNode may replace the value with
        /// AccessConnectionString from the configuration.
        /// </summary>
        public string Connection_String
		{
			get
			{
				return ConnectionString;
			}
            set
            {
                ConnectionString = value;
            }
		}
        /// <summary>
        /// This property allows getting+setting RemoteServer1 URI
        /// </summary>
        public string Remote_Server1
        {
            get
            {
                return RemoteServer1;
            }
            set
            {
                RemoteServer1 = value;
            }
        }
        public string Secure_Service
        {
            get
            {
                return SecureService;
            }
        }
        public string Autoloader_Service
        {
            get
            {
                return AutoloaderService;
            }
            set
            {
                AutoloaderService = value;
            }
        }
        /// <summary>
        /// Read-only here; the value comes from the SkipAutoloader attribute parsed in ProcessNode.
        /// </summary>
        public bool Skip_Autoloader
        {
            get
            {
                return SkipAutoloader;
            }
        }
        public bool InternalUser
        {
            get
            {
                return m_bInternalUser;
            }
            set
            {
                m_bInternalUser = value;
            }
        }
        public string ApplicationName
        {
            get
            {
                return m_sApplicationName;
            }
            set
            {
                m_sApplicationName = value;
            }
        }
        public string ApplicationLogo
        {
            get
            {
                return m_sApplicationLogo;
            }
            set
            {
                m_sApplicationLogo = value;
            }
        }
        public string ApplicationIcon
        {
            get
            {
                return m_sApplicationIcon;
            }
            set
            {
                m_sApplicationIcon = value;
            }
        }
        /// <summary>
        /// Setting replaces the list that ProcessNode appends to, so assigning after parsing drops
        /// the hosts already parsed.
        /// </summary>
        public ArrayList WebHostingServers
        {
            get
            {
                return m_alWebHostingServers;
            }
            set
            {
                m_alWebHostingServers = value;
            }
        }

		#endregion //  Constructor and Public properties

		#region Class Implementation
        /// <summary>
        /// Checks the session against UpdateServer. IsSessionIdValid calls the overload below with
        /// a chosen server instead.
        /// </summary>
        public bool LoggedInRemotely()
        {
            return LoggedInRemotely(this.UpdateServer);
        }
		/// <summary>
		/// Execute this method to see if a user is logged in remotely
		/// </summary>
		/// <returns>return a boolean value of true if the person is logged in remotely</returns>
		public bool LoggedInRemotely(string bestServer)
		{
			// Asks the given service URL whether the session in the header is still signed in. A
			// WebException is logged and reported as false; any other exception reaches the
			// caller.
			bool bReturn = false;
			try
			{  
				sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
                autoloaderServices.Url = bestServer;
                autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
				autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
				bReturn = autoloaderServices.IsLoggedInRemotely();
			}
			catch(System.Net.WebException ex)
			{
                oLogUtil.PostMessage("Failed verification of remote login", "AutoloaderLib.LoggedInRemotely");
				if (ex.Response!=null)
				{
					switch(((System.Net.HttpWebResponse)ex.Response).StatusCode)
					{
						case HttpStatusCode.NotFound:
							break;
						case HttpStatusCode.MethodNotAllowed :
						 break;
					}
				}
				return false;
			}
            return bReturn;
		}
		
		/// <summary>
		/// This method will generate the Local Manifest
		/// </summary>
		/// <param name="rootPath">Path of the directory that the Manifest will be generated</param>
		/// <returns>Returns the Xml representation of the manifest</returns>
		public string GenerateLocalManifest(string rootPath)
		{
			// Builds an XML listing of every eligible file under rootPath. Each entry looks like a
			// file element with name "\bin\a.dll", version set to the 32-character MD5 hex string
			// and filesize "4096", all inside a ZALDETIAManifest root with version 1.0. Names are
			// full paths with rootPath cut out, so a rootPath without a trailing backslash leaves
			// a leading one.
			string manifestXml = null;
			
			//read the "text" from memory stream
			MemoryStream ms = new MemoryStream();

            //create instance of xmltextwriter to populate the Manifest file
			XmlTextWriter w = new XmlTextWriter(ms, System.Text.Encoding.ASCII);
			w.Formatting = Formatting.Indented;
			w.WriteStartElement("ZALDETIAManifest");
			w.WriteAttributeString("version", "1.0");
            
			//create instance of DirectoryInfo to point to the directory that passed in
            DirectoryInfo directory = new DirectoryInfo(rootPath);

			//check to see whether the directory exist in dir parameter
			if(directory.Exists)
			{
                //recursively loop through all the directories and sub-directories
				RecurseThroughAllDirectories(directory, w, rootPath);
			}
			else //otherwise, create directory with name dir parameter
			{
				// The missing folder is created, and the manifest returned for it has no file
				// entries. CompareIndividualManifest then treats every versioned remote file as
				// missing.
				directory.Create();
			}

			//write the end tag
			w.WriteEndElement();

            //to write the page
			w.Flush();
			// The writer has flushed into the stream, so the stream is rewound before everything
			// is read back as one buffer.
			ms.Seek(0, System.IO.SeekOrigin.Begin);

			byte[] buffer = new byte[ms.Length];
			ms.Read(buffer,0,(int)ms.Length);
			// Decoded with the same ASCII encoding the writer used.
			manifestXml = System.Text.Encoding.ASCII.GetString(buffer);
			ms.Close();

            //return the xml string to caller
            return manifestXml;
		}

		/// <summary>
		/// This method gets the Server's Manifest from the Update Server
		/// </summary>
		/// <param name="serverManifest">Holds the Xml representation of the Server's Manifest</param>
		/// <returns>True, if we were able to get the Server's Manifest</returns>
		public bool GetServerManifest(ref string serverManifest)
		{
			// The service's integer result is cast to AutoloaderReturnCode, and only Success
			// counts. The SystemClosed preset is replaced by the call's result; a failure is
			// logged and returned as false.
			bool bReturn = false;
			if (!IsSessionIdValid())
				return bReturn; //the session id is expired

			AutoloaderReturnCode eReturn= new AutoloaderReturnCode();
			eReturn = AutoloaderReturnCode.SystemClosed;

			sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
			autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
			eReturn = (AutoloaderReturnCode)autoloaderServices.GetServerManifest(ref serverManifest);
			if (eReturn != AutoloaderReturnCode.Success)
			{
                // serverManifest is not cleared here on failure.
                oLogUtil.PostMessage("Failed to get server's manifest", "AutoloaderLib.GetServerManifest");
			}
			else
			{
                bReturn = true;
			}

			return bReturn;
		}
        /// <summary>
        /// Same pattern, but calls GetServerManifestForUser with userID and returns the result in
        /// xmlApplications.
        /// </summary>
        public bool GetServerManifest(ref string xmlApplications, Guid userID)
        {
            bool bReturn = false;
            if (!IsSessionIdValid()) return bReturn; //the session id is expired

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = this.UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetServerManifestForUser(ref xmlApplications, userID);
            if (eReturn != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get server's manifest", "AutoloaderLib.GetServerManifest");
            }
            else
            {
                bReturn = true;
            }

            return bReturn;
        }

		/// <summary>
		/// This method will get the latest Configuratior manifest from the Update server
		/// </summary>
		/// <param name="manifest">The Xml representation of the Configurator Manifest</param>
		/// <param name="configuratorPath">The path of the generated Configurator manifest xml file</param>
		/// <param name="configuratorVersionID">ConfiguratorVersionID from the parent method</param>
		/// <param name="configuratorID">Configurator ID</param>
		/// <param name="configuratorVersion">Version number of the requested configurator</param>
		/// <returns>return true if successfully get the Configurator manifest from the update server</returns>
        public bool GetConfiguratorManifest(ref string manifest, ref string configuratorPath, ref Guid configuratorVersionID, string configuratorID, int configuratorVersion, int pkVersion)
        {
            // The service fills three ref values for the requested configurator, configurator
            // version and PK version: the manifest text, the path of the generated manifest file,
            // and the configurator version ID.
            if (!IsSessionIdValid())
                return false;

            AutoloaderReturnCode autoloaderEnum = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = this.SessionID;
            autoloaderEnum = (AutoloaderReturnCode)autoloaderServices.GetServerConfiguratorManifest(ref manifest, ref configuratorPath, ref configuratorVersionID, configuratorID, configuratorVersion, pkVersion);

            if (autoloaderEnum != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get configurator manifest from server " + UpdateServer, "AutoloaderLib.GetConfiguratorManifest");
                return false;
            }

            return true;
        }
        /// <summary>
        /// Sends this instance's ConfiguratorID, not a parameter, along with the two version
        /// numbers.
        /// </summary>
        public bool GetPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion)
        {
            if (!IsSessionIdValid()) 
                return false;

            AutoloaderReturnCode autoloaderEnum = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            autoloaderEnum = (AutoloaderReturnCode)autoloaderServices.GetServerPKManifest(ref pkManifest, configuratorVersion, this.ConfiguratorID.ToString(), pkVersion);

            if (autoloaderEnum != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get product knowledge manifest from server " + UpdateServer, "AutoloaderLib.GetPKManifest");
                return false;
            }

            return true;
        }
        /// <summary>
        /// Same request as GetPKManifest through the service's zipped variant. The returned text is
        /// passed through unchanged.
        /// </summary>
        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion)
        {
            if (!IsSessionIdValid())
                return false;

            AutoloaderReturnCode autoloaderEnum = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            autoloaderEnum = (AutoloaderReturnCode)autoloaderServices.GetServerZippedPKManifest(ref pkManifest, configuratorVersion, this.ConfiguratorID.ToString(), pkVersion);

            if (autoloaderEnum != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get product knowledge manifest from server " + UpdateServer, "AutoloaderLib.GetZippedPKManifest");
                return false;
            }

            return true;
        }
        /// <summary>
		/// This method gets the file size from the Update Server
		/// </summary>
		/// <param name="fileSize">Holds the size of the requested file</param>
		/// <param name="fileName">Name of the requested file</param>
		/// <returns>True, if we were able to get the requested file size informaiton</returns>
		public bool GetFileSize(ref int fileSize, string fileName)
		{
			// Unlike most queries here, a failure is not logged. fileSize is zeroed only after the
			// session check passes. ValidateDBIntegrationPatch reads false as "this file cannot be
			// fetched".
			if (!IsSessionIdValid())
				return false; //the session id is expired

			fileSize = 0;
			AutoloaderReturnCode eReturn= new AutoloaderReturnCode();
			eReturn = AutoloaderReturnCode.SystemClosed;

			sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
			autoloaderServices.Url = UpdateServer;
			autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
			autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
			eReturn = (AutoloaderReturnCode)autoloaderServices.GetFileSize(ref fileSize,fileName);
			if (eReturn != AutoloaderReturnCode.Success)
			{
				return false;
			}

			return true;
		}
       

        /// <summary>
        /// This method gets the file size from the Update Server
        /// </summary>
        /// <param name="totalChunk">Holds the total number of chunks for fileName</param>
        /// <param name="fileName">Name of the requested file</param>
        /// <returns>True, if we were able to get the requested file size informaiton</returns>
        public bool GetTotalFileChunk(ref int totalChunk, string filename)
        {
            // Asks how many chunks the server splits filename into. totalChunk is zeroed after the
            // session check, and failures are not logged.
            if (!IsSessionIdValid())
                return false; //the session id is expired

            totalChunk = 0;
            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetTotalFileChunk(ref totalChunk, filename);
            if (eReturn != AutoloaderReturnCode.Success)
            {
                return false;
            }

            return true;
        }
        /// <summary>
        /// Same count for a specific version, through the service's GetTotalFileChunk2.
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, string filename, long version)
        {
            if (!IsSessionIdValid())
                return false; //the session id is expired

            totalChunk = 0;
            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetTotalFileChunk2(ref totalChunk, filename, version);
            if (eReturn != AutoloaderReturnCode.Success)
            {
                return false;
            }

            return true;
        }
		
		/// <summary>
		/// This method gets the chunked file (in base64 encoded) from the Update Server
		/// </summary>
		/// <param name="fileStream">holds the temporary file stream for specific file</param>
		/// <param name="fileName">Name of the requested file</param>
		/// <param name="offset">The new_Offset of the chunked file</param>
		/// <param name="chunkSize">Specifies the size of the chunk</param>
		/// <returns>True, if we were able to get the requested file information</returns>
		public bool GetChunked(ref FileStream fileStream, string fileName, int offset, int chunkSize)
		{  
			// Downloads one chunk starting at offset and writes it at the stream's current
			// position. offset only tells the server where to read, so chunks must be requested in
			// order. The stream is left open for the next chunk.
			string strReturn=null;
			/* downloaded chunk is set to get chunk size */
			byte[] byteReturn = new byte[CHUNK_SIZE];

			if (!IsSessionIdValid()) 
				return false; //the session id is expired

			sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
			autoloaderServices.Url = UpdateServer;
			autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
			autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
			autoloaderServices.Timeout = TIMEOUT_LENGTH;
			strReturn = autoloaderServices.GetFileChunk(fileName,offset,chunkSize);
			if (strReturn != null)
			{
				//turn string into byteReturn in the same size as CHUNK_SIZE
				byteReturn = System.Convert.FromBase64String(strReturn);

				// The decoded bytes must number exactly chunkSize. For example, asking for 92160
				// bytes and receiving base64 that decodes to 92100 bytes fails here, and nothing
				// is written.
				if (byteReturn.Length != chunkSize)
				{
					oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
					return false;
				}

				//Write the data to the chunk
				fileStream.Write(byteReturn,0,chunkSize);
			}
			else
			{                
				oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
				return false;
			}
			return true;
		}

        /// <summary>
        /// This method gets the chunked & unzipped file (in base64 encoded) from the Update Server
        /// </summary>
        /// <param name="fileChunkNZip">Holds the temporary string buffer for specific file</param>
        /// <param name="fileName">Name of the requested file</param>
        /// <param name="chunkSize">Specifies the expected size of the chunk</param>
        /// <returns>True, if we were able to get the requested file information</returns>
        public bool GetChunkedNZipped(ref string fileChunkNZip, string fileName, int chunkSize)
        {
            // Uses UpdateServer and always checks the session first.
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, this.UpdateServer, true);
        }
        /// <summary>
        /// Asks bestServer for a whole file as zipped, chunked text. Validate false skips the
        /// session check and its possible re-sign-in. The length test compares the characters of
        /// the returned text with chunkSize, so chunkSize here is the expected text length, not a
        /// byte count.
        /// </summary>
        public bool GetChunkedNZipped(ref string fileChunkNZip, string fileName, int chunkSize, string bestServer, bool Validate)
        {
            if (Validate && !IsSessionIdValid(bestServer))
                return false; //the session id is expired  

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = bestServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            autoloaderServices.Timeout = TIMEOUT_LENGTH;

            string strReturn = autoloaderServices.GetFileChunkNZip(fileName);

            if (strReturn != null)
            {
                if (strReturn.Length != chunkSize)
                {
                    oLogUtil.PostMessage("Failed getting zip and chunk for file " + fileName + " coz size unmatched [" + bestServer + "]!", "AutoloaderLib.GetChunkedNZipped");
                    return false;
                }

                fileChunkNZip = strReturn;
                return true;
            }

            oLogUtil.PostMessage("Failed getting zip and chunk for file " + fileName + " [" + bestServer + "]!", "AutoloaderLib.GetChunkedNZipped");
            return false;
        }
        /// <summary>
        /// Same request against UpdateServer with no length check: any non-null text is accepted.
        /// </summary>
        public bool GetChunkedNZipped(ref string fileChunkNZip, string fileName)
        {
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            autoloaderServices.Timeout = TIMEOUT_LENGTH;

            string strReturn = autoloaderServices.GetFileChunkNZip(fileName);

            if (strReturn != null)
            {
                fileChunkNZip = strReturn;
                return true;
            }

            oLogUtil.PostMessage("Failed getting zip and chunk for file " + fileName, "AutoloaderLib.GetChunkedNZipped");
            return false;
        }
        /// <summary>
        /// This method gets the chunked & unzipped file (in base64 encoded) from the Update Server
        /// </summary>
        /// <param name="fileChunkNCompress">Holds the temporary string buffer for specific file</param>
        /// <param name="fileName">Name of the requested file</param>
        /// <param name="chunkSize">Specifies the expected size of the chunk</param>
        /// <returns>True, if we were able to get the requested file information</returns>
        public bool GetChunkedNCompressed(ref string fileChunkNCompress, string fileName, int index)
        {
            // Fetches the compressed text of chunk index of fileName. The ref argument receives
            // the service result directly, so it is null when false is returned, and nothing is
            // logged.
            if (!IsSessionIdValid())
                return false; //the session id is expired  

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            autoloaderServices.Timeout = TIMEOUT_LENGTH;

            fileChunkNCompress = autoloaderServices.GetFileChunkNCompress(fileName,index);
            if (fileChunkNCompress != null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// This method gets the whole file from the Update Server and put it into one single file
        /// </summary>
        /// <param name="fileStream">holds the temporary file stream for specific file</param>
        /// <param name="fileName">Name of the requested file</param>
        /// <returns>True, if we were able to get the file successfully</returns>
        public bool GetFileChunked(ref FileStream fileStream, string fileName)
        {
            // Downloads a whole file: it gets the file's size, then requests consecutive ranges of
            // CHUNK_SIZE bytes and writes them in order. On success the stream is flushed and
            // closed here, so the caller must not reuse it; on failure it is left open.
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;
            int fileSize = 0;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;

            eReturn = (AutoloaderReturnCode)autoloaderServices.GetFileSize(ref fileSize, fileName);
            if (eReturn != AutoloaderReturnCode.Success)
            {
                return false;
            }

            /* set the byte array equal to CHUNK_SIZE */
            byte[] chunkReturn = new byte[CHUNK_SIZE];
            string strReturn = null;

            // offset holds the length of the current request, not a position; i is the position.
            int offset = CHUNK_SIZE;

            autoloaderServices.Timeout = TIMEOUT_LENGTH;
            for (int i = 0; i < fileSize; i += offset)
            {
                // Trims the last request. With fileSize 200000, the loop asks for 92160 bytes at 0
                // and at 92160, then 200000 − 184320 = 15680 bytes at 184320. A size of 0 skips
                // the loop and yields an empty file.
                if (i + offset > fileSize)
                    offset = fileSize - i;

                strReturn = autoloaderServices.GetFileChunk(fileName, i, offset);
                if (strReturn != null)
                {
                    //turn string into byteReturn in the same size as CHUNK_SIZE
                    chunkReturn = System.Convert.FromBase64String(strReturn);

                    // A chunk of the wrong length aborts the whole download, with the bytes
                    // received so far already written to the stream.
                    if (chunkReturn.Length != offset)
                    {
                        oLogUtil.PostMessage("Failed getting chunk " + i + " for file " + fileName, "AutoloaderLib.GetFileChunked");
                        return false;
                    }

                    //Write the data to the chunk
                    fileStream.Write(chunkReturn, 0, offset);
                }
                else
                {
                    oLogUtil.PostMessage("Failed getting chunk " + i + " for file " + fileName, "AutoloaderLib.GetFileChunked");
                    return false;
                }
            }

            //flush it...flush it good...sweep those chunks into a nice zip file
            fileStream.Flush();
            fileStream.Close();

            return true;
        }

        /// <summary>
        /// This method gets the current Braberen database version locally
        /// </summary>
        /// <returns>Returns the version of the braberen.mdb that is on the client machine</returns>
        public int GetCurrentBraberenDBVersion()
        {
            // Reads the version from the database that ConnectionString points at; "Braberen.mdb"
            // only names it in log text.
            return GetCurrentDBVersion("Braberen.mdb", ConnectionString);
        }
        public int GetCurrentReportingDBVersion()
        {
            string strReportingDB = "\\Reporting.mdb";

            // Swaps the file path of the main connection string for the Reporting database.
            // Everything up to and including the last '=' is kept, so "...;Data
            // Source=x\\main.mdb" becomes "...;Data Source=" + RootDirectory + "\\Reporting.mdb".
            // This needs the data source to be the last key in the string.
            string newConnString = ConnectionString.Substring(0, ConnectionString.LastIndexOf('=') + 1);
            newConnString = newConnString + RootDirectory + strReportingDB;

            return GetCurrentDBVersion(strReportingDB, newConnString);
        }
        /// <summary>
        /// This method updates the local database's DBVersion table to the passed-in value (current version)
        /// </summary>
        /// <param name="newVersion">The current version to update the table with</param>
        public void UpdateLocalDBTableVersion(string dbName, string dbPath, string tableName, int newVersion)
        {
            // Sets the table's version column in row ID 1 of DBVersions, in the database at
            // RootDirectory + dbPath, built as in GetCurrentReportingDBVersion. Errors are logged,
            // not thrown, so the caller cannot tell success from failure.
            try
            {
                string newConnString = ConnectionString.Substring(0, ConnectionString.LastIndexOf('=') + 1);
                newConnString = newConnString + RootDirectory + dbPath;
                
                oleConnection.ConnectionString = newConnString;
                oleConnection.Open();

                string colVersion = tableName + "_Version";
                // ID is selected with the version column so that OleDbCommandBuilder has a key to
                // build the UPDATE from. The column name is tableName + "_Version", e.g.
                // "Items_Version".
                string sqlString = "SELECT ID, " + colVersion + " FROM DBVersions WHERE ID = 1";

                OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);

                //Get the database table data
                DataSet dsTables = new DataSet();
                adapter.Fill(dsTables);

                // Only a single row with a non-null current value is changed. Otherwise Update
                // below finds no changes and writes nothing.
                if (dsTables.Tables[0].Rows.Count == 1 && dsTables.Tables[0].Rows[0][1] != System.DBNull.Value)
                {
                    dsTables.Tables[0].Rows[0][1] = newVersion;
                }

                adapter.Update(dsTables);

                oleConnection.Close();
            }
            catch (Exception e)
            {
                // The shared connection is closed on failure too, so the next database method can
                // set its own connection string.
                oleConnection.Close();

                oLogUtil.PostMessage("Failed to read DBVersions table from " + dbName + ": " + e.Message, "AutoloaderLib.GetLocalTableVersion");
            }
        }

		/// <summary>
		/// This method will get the local configurator version from the client machine databases
		/// </summary>
		/// <returns>The local Configurator Version</returns>
		public int GetCurrentConfiguratorVer()
		{
			return GetCurrentConfiguratorVer(ConfiguratorID);
		}
		public int GetCurrentConfiguratorVer(Guid configuratorID)
		{
			// Returns the highest Version in the Versions table for configuratorID, or 0 when the
			// reader returns no row.
			int version = 0;

			//establish the connection with OleDB
			oleConnection.ConnectionString = ConnectionString;
			oleConnection.Open();

			string sqlString = "select max(Version) from Versions where " + 
				"ConfiguratorID = '" + configuratorID.ToString() + "'";
			OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
			sqlCommand.CommandType = CommandType.Text;
			OleDbDataReader dataReader = sqlCommand.ExecuteReader();
			
			if (dataReader.Read())
			{
				version = dataReader.GetInt32(0);
			}
			else
			{
				oLogUtil.PostMessage("Failed to get local configurator version", "AutoloaderLib.GetCurrentConfiguratorVer");
				version = 0;
			}

			dataReader.Close();
			oleConnection.Close();
			return version;
		}
        public int GetCurrentPKVer()
        {
            return GetCurrentPKVer(ConfiguratorID);
        }
        public int GetCurrentPKVer(Guid configuratorID)
        {
            // Same query over PKVersion, giving the highest product knowledge number stored for
            // configuratorID.
            int version = 0;

            //establish the connection with OleDB
            oleConnection.ConnectionString = ConnectionString;
            oleConnection.Open();

            string sqlString = "select max(PKVersion) from Versions where " +
                "ConfiguratorID = '" + configuratorID.ToString() + "'";
            OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
            sqlCommand.CommandType = CommandType.Text;
            OleDbDataReader dataReader = sqlCommand.ExecuteReader();

            if (dataReader.Read())
            {
                version = dataReader.GetInt32(0);
            }
            else
            {
                oLogUtil.PostMessage("Failed to get local product knowledge version", "AutoloaderLib.GetCurrentPKVer");
                version = 0;
            }

            dataReader.Close();
            oleConnection.Close();
            return version;
        }
        public Guid IsCurrentPKVerExist(Guid configuratorID, int pkNumber)
        {
            // Returns the VersionID of the first local Versions row with this configurator and PK
            // number, or Guid.Empty when there is none.
            // UpdateConfiguratorPKVersion(ConfiguratorStruct) treats Guid.Empty as "not
            // installed".
            Guid pkVersionID = Guid.Empty;

            //establish the connection with OleDB
            oleConnection.ConnectionString = ConnectionString;
            oleConnection.Open();

            string sqlString = "SELECT * FROM Versions WHERE ConfiguratorID = '" + configuratorID.ToString() + "' AND PKVersion = " + pkNumber.ToString();
            OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
            sqlCommand.CommandType = CommandType.Text;
            OleDbDataReader dataReader = sqlCommand.ExecuteReader();

            if (dataReader.Read())
            {
                pkVersionID = (Guid)dataReader["VersionID"];
            }
            else
            {
                oLogUtil.PostMessage("Failed to find local product knowledge version #" + pkNumber.ToString(), "AutoloaderLib.GetCurrentPKVer");
            }

            dataReader.Close();
            oleConnection.Close();
            return pkVersionID;
        }

		/// <summary>
		/// This method will get the most recent Configurator version from the Update Server
		/// </summary>
		/// <param name="configuratorVersion">Holds the version number from the server</param>
		/// <param name="workingPath">Holds the working path from the server</param>
		/// <returns>return true if the method call was successful</returns>
		public bool GetMostRecentConfiguratorVer(ref int configuratorVersion, ref string workingPath, Guid UserID)
		{
			// Uses this instance's ConfiguratorID; UserID is passed on to the service.
			return GetMostRecentConfiguratorVer(ref configuratorVersion, ref workingPath, ConfiguratorID, UserID);
		}
		/// <summary>
		/// Overload method that take in Configurator ID at the parameter in addition to the one above
		/// </summary>
		/// <param name="configuratorID"></param>
		/// <returns></returns>
		public bool GetMostRecentConfiguratorVer(ref int configuratorVersion, ref string workingPath, Guid configuratorID, Guid UserID)
		{ 
			// Returns the newest configurator version and its working path for configuratorID and
			// the user, as the service reports them.
			if (!IsSessionIdValid()) 
				return false; //the session id is expired  

			AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
			eReturn = AutoloaderReturnCode.SystemClosed;

			sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
			autoloaderServices.Url = UpdateServer;
			autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
			autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
			eReturn = (AutoloaderReturnCode)autoloaderServices.GetCurrentConfiguratorVersion(ref configuratorVersion, ref workingPath, configuratorID, UserID);
			if (eReturn == AutoloaderReturnCode.Success)
			{
				return true;
			}
            oLogUtil.PostMessage("Failed to get latest configurator version from server " + UpdateServer, "AutoloaderLib.GetMostRecentConfiguratorVer");
			return false;
		} // if the configuratorid was passed in as a parameter

        /// <summary>
        /// This method gets the most recent version of the Braberen database from the server
        /// </summary>
        /// <param name="dbVersion">To hold the current version value from the server</param>
        /// <returns>True, if the method call was successful</returns>
        public bool GetMostRecentBraberenDBVersion(ref int dbVersion)
        {
            // Server-side counterpart of GetCurrentBraberenDBVersion; CreateAutolaoderManifest
            // compares the two.
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetCurrentBraberenDBVersion(ref dbVersion);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get latest braberen database version from server " + UpdateServer, "AutoloaderLib.GetMostRecentBraberenDBVersion");
            return false;
        }
        /// <summary>
        /// Server-side counterpart of GetCurrentReportingDBVersion; CreateAutolaoderManifest
        /// compares the two.
        /// </summary>
        public bool GetMostRecentReportingDBVersion(ref int dbVersion)
        {
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetCurrentReportingDBVersion(ref dbVersion);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get latest reporting database version from server " + UpdateServer, "AutoloaderLib.GetMostRecentReportingDBVersion");
            return false;
        }

        /// <summary>
        /// Uses this instance's ConfiguratorID.
        /// </summary>
        public bool GetMostRecentPKVer(ref int pkVersion, Guid UserID)
        {
            return GetMostRecentPKVer(ref pkVersion, this.ConfiguratorID, UserID);
        }
        public bool GetMostRecentPKVer(ref int pkVersion, Guid configuratorID, Guid UserID)
        {
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            // The final true is a fixed flag sent to the service with every request.
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetCurrentPKVersion(ref pkVersion, configuratorID, UserID, true);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetMostRecentPKVer");
            return false;
        }
        /// <summary>
        /// Given a versionID, the service fills in the configurator ID, working path, both version
        /// numbers and the two type codes, all through ref arguments.
        /// </summary>
        public bool GetPKVer(ref Guid configuratorID, ref string workingPath, ref int configuratorVersion, ref int pkVersion, Guid versionID, ref int nLocalDataAccessType, ref int nPKType)
        {
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetPKVersion(ref configuratorID, ref workingPath, ref configuratorVersion, ref pkVersion, versionID, ref nLocalDataAccessType, ref nPKType);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetMostRecentPKVer");
            return false;
        }
        /// <summary>
        /// Reverse lookup of GetPKVer: from a configurator ID and the two version numbers, the
        /// service returns the versionID, working path and type codes.
        /// </summary>
        public bool GetConfiguratorVersionID(ref Guid versionID, ref string workingPath, Guid configuratorID, int configuratorVersion, int pkVersion, ref int LocalDataAccessType, ref int PKType)
        {
            if (!IsSessionIdValid()) 
                return false; //the session id is expired  

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetVersionID(ref versionID, ref workingPath, configuratorID, configuratorVersion, pkVersion, ref LocalDataAccessType, ref PKType);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetMostRecentPKVer");
            return false;
        }
        public bool UpdateConfiguratorPKVersion(Guid versionID)
        {
            // Points the Configurators row of this instance's ConfiguratorID at versionID through
            // its CurrentVersion column. When no row matches, nothing changes and true is still
            // returned; only an exception gives false.
            try
            {
                oleConnection.ConnectionString = ConnectionString;
                oleConnection.Open();

                string sqlString = "select * from Configurators where ConfiguratorID = '" + ConfiguratorID.ToString() + "'";
                OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                adapter.MissingSchemaAction = MissingSchemaAction.Add;
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);

                //Get the database table data
                DataSet ds = new DataSet();
                adapter.Fill(ds, "Configurators");

                if (ds.Tables[0].Rows.Count > 0)
                {
                    DataRow dr = ds.Tables[0].Rows[0];
                    dr["CurrentVersion"] = versionID;
                }
                adapter.Update(ds, "Configurators");
                oleConnection.Close();
                return true;
            }
            catch (Exception e)
            {
                oleConnection.Close();
                oLogUtil.PostMessage("Failed to update local database's Configurators table with latest product knowledge version: " + e.Message, "AutoloaderLib.UpdateConfiguratorPKVersion");
                return false;
            }
        }
        public bool UpdateLocalDatabaseNewPKVersion(Guid versionID, int version, string workingPath, int pkVersion, int LocalDataAccessType, int PKType)
        {
            // Appends a Versions row for this instance's ConfiguratorID. It does not check for an
            // existing row with the same VersionID.
            try
            {
                oleConnection.ConnectionString = ConnectionString;
                oleConnection.Open();

                // Existing rows are loaded only so that the adapter and command builder know the
                // table's columns; none of them is changed.
                string sqlString = "select * from Versions where ConfiguratorID = '" + ConfiguratorID.ToString() + "'";
                OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                adapter.MissingSchemaAction = MissingSchemaAction.Add;
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);

                //Get the database table data
                DataSet ds = new DataSet();
                adapter.Fill(ds, "Versions");
                {
                    DataRow dr = ds.Tables[0].NewRow();
                    dr["VersionID"] = versionID;
                    dr["ConfiguratorID"] = this.ConfiguratorID;
                    dr["Version"] = version;
                    dr["WorkingPath"] = workingPath;
                    dr["PKVersion"] = pkVersion;
                    // On a database whose Versions table lacks these two columns, the assignments
                    // throw. The empty catch lets the row be added without them.
                    try
                    {
                        dr["LocalDataAccessType"] = LocalDataAccessType;
                        dr["PKType"] = PKType;
                    }
                    catch { }
                    ds.Tables[0].Rows.Add(dr);
                }
                adapter.Update(ds, "Versions");
                oleConnection.Close();
                return true;
            }
            catch (Exception e)
            {
                oleConnection.Close();
                oLogUtil.PostMessage("Failed to update local database's Versions table with latest product knowledge version: " + e.Message, "AutoloaderLib.UpdateLocalDatabaseNewPKVersion");
                return false;
            }
        }

        
        /// <summary>
        /// This method compares the local manifest still the remote manifest to see what file needs to be updated
        /// </summary>
        /// <param name="localManifest">local client's manifest xml file</param>
        /// <param name="remoteManifest">the remote server's manifest xml file</param>
        /// <param name="RootDirectory">the root directory of the Braberen installation</param>
        /// <returns>return all the files that needs to be downloaded from the server</returns>
        public string CompareManifests(string localManifest, string remoteManifest, string RootDirectory)
        {
            // Same as the overload below with skipAuoloaderUpdater false, so a change to any
            // autoloader file throws.
            return CompareManifests(localManifest, remoteManifest, RootDirectory, false);
        }
        public string CompareManifests(string localManifest, string remoteManifest, string RootDirectory, bool skipAuoloaderUpdater)
        {
            // Its list feeds the check in CreateAutolaoderManifest that throws "UpdateAutoloader".
            GetAutoloaderFiles();

            ArrayList list = CompareIndividualManifest(localManifest, remoteManifest, RootDirectory);
            ArrayList alNewList = new ArrayList();
            for (int i = 0; i < list.Count; i++)
            {
                FileStruct file = (FileStruct)list[i];
                // Every changed file is tagged with the BRABEREN_BASE_PATH folder, which becomes
                // the basepath attribute in the Files section of the result.
                file.BasePath = BRABEREN_BASE_PATH;
                alNewList.Add(file);
            }

            string autoloaderManifest = CreateAutolaoderManifest(remoteManifest, alNewList, skipAuoloaderUpdater);
            return autoloaderManifest;
        }
        /// <summary>
        /// Works like CompareManifests across several applications: xmlApplications lists them,
        /// each with its own remote manifest. All of them are compared against the same
        /// localManifest, and each changed file takes its application's BasePath.
        /// </summary>
        public string CompareAllManifests(string localManifest, string xmlApplications, string RootDirectory, bool skipAuoloaderUpdater)
        {
            string strAutoloaderManifest = "";
            string remoteBraberenManifest = "";
            ApplicationList objList = new ApplicationList();

            objList.LoadSerialization(xmlApplications);

            GetAutoloaderFiles();

            ArrayList alTotalList = new ArrayList();
            for (int i = 0; i < objList.Count; i++)
            {
                clsApplication obj = objList[i];
                // An application whose InstallName is not found under RootDirectory is skipped
                // entirely, so its files are never offered.
                FileInfo fileInfo = new FileInfo(RootDirectory + "\\" + obj.InstallName);
                if (fileInfo.Exists)
                {
                    ArrayList list = CompareIndividualManifest(localManifest, obj.ManifestFile, RootDirectory);
                    for (int j = 0; j < list.Count; j++)
                    {
                        FileStruct file = (FileStruct)list[j];
                        file.BasePath = obj.BasePath;
                        alTotalList.Add(file);
                    }
                    string appName = "";
                    GetApplicationName(ref appName, obj.ID);
                    // The Braberen manifest is the one whose own name, and the name the service
                    // returns for its ID, both equal BRABEREN in upper case. CheckDatabaseUpdate
                    // later parses it as XML, so when no such application is found, the empty
                    // string makes that parse throw.
                    if (obj.Name.ToUpper() == BRABEREN_APP && appName.ToUpper() == BRABEREN_APP)
                    {
                        remoteBraberenManifest = obj.ManifestFile;
                    }
                }
            }

            // remoteBraberenManifest is used only for the database check; the file list is the
            // union over all installed applications.
            strAutoloaderManifest = CreateAutolaoderManifest(remoteBraberenManifest, alTotalList, skipAuoloaderUpdater);
            return strAutoloaderManifest;
        }
        /// <summary>
        /// Returns a FileStruct for each remote file that needs downloading. For every file element
        /// in the remote manifest, the local manifest is scanned again from its start, so the cost
        /// grows with the product of the two file counts.
        /// </summary>
        public ArrayList CompareIndividualManifest(string localManifest, string remoteManifest, string RootDirectory)
        {
            ArrayList alList = new ArrayList();
            string filename = "unassigned";
            string fileVersion = "none";
            int fileSize=0;
            int fileChunk=0;
            bool foundLocalEntry = false;

            // This constructor parses the string itself as XML rather than treating it as a path
            // or URL. XmlResolver null stops external resources from being fetched.
            XmlTextReader readerRemote = new XmlTextReader(remoteManifest, XmlNodeType.Document, null);
            readerRemote.XmlResolver = null;
            while(readerRemote.Read())
            {
                if (readerRemote.NodeType == XmlNodeType.Element && readerRemote.Name == "file")
                {
                    XmlTextReader readerLocal = new XmlTextReader(localManifest, XmlNodeType.Document, null);
                    readerLocal.XmlResolver = null;
                    foundLocalEntry = false;
                    if (readerRemote.MoveToAttribute("name"))
                        filename = readerRemote.Value;
                    if (readerRemote.MoveToAttribute("version"))
                        fileVersion = readerRemote.Value;
                    if (readerRemote.MoveToAttribute("filesize")) 
                         fileSize = Int32.Parse(readerRemote.Value);
                    if (readerRemote.MoveToAttribute("filechunk"))
                        fileChunk = Int32.Parse(readerRemote.Value);

                    FileStruct file;
                    file = new FileStruct();
                    // A remote version of "none" means the file is needed only when absent. It is
                    // added only if RootDirectory + "\\" + name does not exist, whatever its
                    // content.
                    if (fileVersion == "none")
                    {
                        FileInfo fileData = new FileInfo(RootDirectory + "\\" + filename);
                        if (!fileData.Exists)
                        {
                            file.FileName = filename;
                            file.FileSize = fileSize;
                            file.FileChunk = fileChunk;
                            fileVersion = "none";
                            alList.Add(file);
                        }
                    }
                    else
                    {
                        file.FileName = filename;
                        file.FileSize = fileSize;
                        file.FileChunk = fileChunk;
                        while(readerLocal.Read())
                        {
                            // Names are matched case-insensitively, so "\Bin\A.dll" equals
                            // "\bin\a.dll", and the first local entry with that name decides.
                            if (readerLocal.NodeType == XmlNodeType.Element && readerLocal.Name == "file" && readerLocal.MoveToAttribute("name") && file.FileName.ToLower() == readerLocal.Value.ToLower())
                            {
                                foundLocalEntry = true;
                                // A local entry without a version attribute, or with the same MD5
                                // string, counts as current, and nothing is added.
                                if (readerLocal.MoveToAttribute("version") && fileVersion != readerLocal.Value)
                                {
                                    alList.Add(file);
                                    fileVersion = "none";
                                    break;
                                }
                                break;
                            }
                        }
                        // Files unknown to the local manifest are added and logged. This includes
                        // every versioned file when the local manifest is empty.
                        if (!foundLocalEntry)
                        {
                            oLogUtil.PostMessage(file.FileName + " needs to be updated", "AutoloaderLib.CompareManifests");
                            alList.Add(file);
                        }
                    }
                }
            }

            return alList;
        }
        /// <summary>
        /// Turns the changed files and all the version checks into the AutoloaderManifest XML that
        /// drives the downloads. It returns an empty string when nothing at all needs updating, and
        /// AutoloaderFiles must already be loaded.
        /// </summary>
        public string CreateAutolaoderManifest(string remoteBraberenManifest, ArrayList alChanges, bool skipAuoloaderUpdater)
        {
            MemoryStream ms;
            XmlTextWriter w;
            string autoloaderManifest = "";

            foreach(FileStruct file in alChanges)
            {
                //if the updater is false, because we dont want 2 copies of the autoloader running
                if (AutoloaderFiles.Contains(file.FileName) && !skipAuoloaderUpdater)
                {
                    // Any changed autoloader file stops the whole comparison with an exception
                    // whose message is "UpdateAutoloader", unless skipAuoloaderUpdater is true.
                    // Callers tell this case apart by that message.
                    throw (new Exception("UpdateAutoloader"));
                    
                }
            }

            {
                /* Create local variables. */
                bool updatePK = false;
                bool updateBraberen = false;
                bool updateConfigurator = false;
                bool updateReportingDB = false;
                bool updateDotNet = false;
                int remoteConfigVersion = 0;
                string remoteManifest = "";
                int remotePKVersion = 0;
                int remoteBraberenDBVer = 0;
                int remoteReportingDBVer = 0;
                float remoteDotNetVersion = 0;
                string dotnetBasePath = "";
                string dotnetFileName = "";
                long dotnetFileSize = 0;
                int dotnetFileChunk = 0;
                ArrayList dotnetVersion = new ArrayList();
                int localConfigVersion = 0;
                int localPKVersion = 0;
                int localBraberenDBVer = 0;
                int localReportingDBVer = 0;
                float localDotNetFrameworkVersion = 0;
                int userPermission;
                ArrayList alLocalConfigurators = new ArrayList();
                ArrayList alRemoteConfigurators = new ArrayList();
                ArrayList alChangedConfigurators = new ArrayList();

                // Both lists must load for the per-configurator comparison. If either call fails,
                // no configurator entries are produced, but the remaining checks still run.
                if (GetLocalConfigurators(alLocalConfigurators) && GetServerConfigurators(alRemoteConfigurators, new Guid(UserID)))
                {
                    // loop over the remote configurators checking for changes
                    for (int i = 0; i < alRemoteConfigurators.Count; i++)
                    {
                        // set some local variables
                        bool found = false;
                        ConfiguratorStruct rconfig = (ConfiguratorStruct)alRemoteConfigurators[i];
                        ConfiguratorStruct lconfig;

                        for (int j = 0; j < alLocalConfigurators.Count; j++)
                        {
                            lconfig = (ConfiguratorStruct)alLocalConfigurators[j];
                            // Matching is by ConfiguratorID only. A remote configurator absent
                            // locally falls through to the New branch below.
                            if (lconfig.ConfiguratorID == rconfig.ConfiguratorID)
                            {
                                found = true;
                                ConfiguratorStruct pkconfig = new ConfiguratorStruct();

                                // A changed name takes priority over a version change: such a
                                // configurator is marked Edit even if its versions also differ.
                                // For example, local version 3 and PK 5 against remote 4 and 5
                                // with the same name gives UpdateVersion; its Version status is
                                // then written open (3 < 4) and its PKVersion status closed.
                                if (lconfig.ConfiguratorName.Trim() != rconfig.ConfiguratorName.Trim())
                                {
                                    pkconfig.Action = ConfiguratorAction.Edit;
                                }
                                else if (lconfig.ConfiguratorVersion < rconfig.ConfiguratorNewVersion || lconfig.PKVersion < rconfig.PKNewVersion)
                                {
                                    pkconfig.Action = ConfiguratorAction.UpdateVersion;
                                }
                                else
                                {
                                    pkconfig.Action = ConfiguratorAction.None;
                                }

                                pkconfig.ConfiguratorID = rconfig.ConfiguratorID;
                                pkconfig.ConfiguratorName = rconfig.ConfiguratorName;
                                pkconfig.ConfiguratorVersion = lconfig.ConfiguratorVersion;
                                pkconfig.ConfiguratorNewVersion = rconfig.ConfiguratorNewVersion;
                                pkconfig.ConfiguratorVersionID = rconfig.ConfiguratorVersionID;
                                pkconfig.PKVersion = lconfig.PKVersion;
                                pkconfig.PKNewVersion = rconfig.PKNewVersion;
                                pkconfig.WorkingPath = rconfig.WorkingPath;

                                // Unchanged configurators are left out of the list; the break ends
                                // the inner search either way.
                                if (pkconfig.Action == ConfiguratorAction.None)
                                {
                                    break; // no need to add an entry
                                }
                                else
                                {
                                    alChangedConfigurators.Add(pkconfig);
                                }
                                break;
                            }
                        }
                        if (!found)
                        {
                            // cool we have a new configurator so lets add it
                            ConfiguratorStruct pkconfig = new ConfiguratorStruct();
                            // Current versions are set to 0, so both the Version and PKVersion
                            // statuses written later come out open whenever the new numbers are
                            // positive.
                            pkconfig.Action = ConfiguratorAction.New;
                            pkconfig.ConfiguratorID = rconfig.ConfiguratorID;
                            pkconfig.ConfiguratorName = rconfig.ConfiguratorName;
                            pkconfig.ConfiguratorVersion = 0;
                            pkconfig.ConfiguratorVersionID = rconfig.ConfiguratorVersionID;
                            pkconfig.ConfiguratorNewVersion = rconfig.ConfiguratorNewVersion;
                            pkconfig.PKVersion = 0;
                            pkconfig.PKNewVersion = rconfig.PKNewVersion;
                            pkconfig.WorkingPath = rconfig.WorkingPath;
                            alChangedConfigurators.Add(pkconfig);
                        }
                    }
                }
                // Global configurator and PK checks for this instance's ConfiguratorID. Both
                // server calls must succeed, otherwise both flags stay false.
                if (GetMostRecentConfiguratorVer(ref remoteConfigVersion, ref remoteManifest, new Guid(this.UserID)) &&
                    GetMostRecentPKVer(ref remotePKVersion, new Guid(this.UserID)))
                {
                    localConfigVersion = GetCurrentConfiguratorVer();
                    localPKVersion = GetCurrentPKVer();
                    // Only a strictly newer server number opens an update; a local number above
                    // the server's is ignored.
                    if (localConfigVersion < remoteConfigVersion)
                    {
                        oLogUtil.PostMessage("New configurator detected; new version: " + remoteConfigVersion + ", old version: " + localConfigVersion, "AutoloaderLib.CompareManifests");
                        updateConfigurator = true;
                    }
                    if (localPKVersion < remotePKVersion)
                    {
                        oLogUtil.PostMessage("New product knowledge detected; new version is " + remotePKVersion + ", old version was " + localPKVersion, "AutoloaderLib.CompareManifest");
                        updatePK = true;
                    }
                }
                // GetCurrentBraberenDBVersion returns -1 when the local database cannot be read.
                // That is below any non-negative server version, so it opens an update.
                if (GetMostRecentBraberenDBVersion(ref remoteBraberenDBVer))
                {
                    localBraberenDBVer = GetCurrentBraberenDBVersion();
                    if (localBraberenDBVer < remoteBraberenDBVer)
                    {
                        oLogUtil.PostMessage("New Braberen.mdb detected; new version: " + remoteBraberenDBVer + ", old version was " + localBraberenDBVer, "AutoloaderLib.CompareManifest");
                        updateBraberen = true;
                    }
                }
                if (GetMostRecentReportingDBVersion(ref remoteReportingDBVer))
                {
                    localReportingDBVer = GetCurrentReportingDBVersion();
                    if (localReportingDBVer < remoteReportingDBVer)
                    {
                        oLogUtil.PostMessage("New Reporting.mdb detected; new version: " + remoteReportingDBVer + ", old version was " + localReportingDBVer, "AutoloaderLib.CompareManifest");
                        updateReportingDB = true;
                    }
                }
                // GetUserPermissionList as written always reports 1, so the framework check in the
                // else branch always runs.
                if (GetUserPermissionList(UserID, UpdatePermissionType.DotNet, out userPermission))
                {
                    if (userPermission == 0) // DotNet upgrade permission is false for this user
                    {
                        oLogUtil.PostMessage("User doesn't have permission for .Net upgrades!", "AutoloaderLib.CompareManifest");
                        updateDotNet = false;
                    }
                    else
                    {
                        if (GetDotNetFrameworkVersion(ref remoteDotNetVersion, ref dotnetBasePath, ref dotnetFileName, ref dotnetFileSize, ref dotnetFileChunk))
                        {
                            GetLocalDotNetFrameworkVersion(ref dotnetVersion);

                            // Installed framework versions are compared in directory order. A
                            // lower one sets updateDotNet, but the first one at or above the
                            // remote version clears the flag, deletes any downloaded installer
                            // from the temp folder and stops the loop. With 1.1 and 2.0 installed
                            // against remote 2.0, 1.1 sets the flag and 2.0 clears it, so there is
                            // no update. An empty list leaves the flag false.
                            foreach (float localFwVersion in dotnetVersion)
                            {
                                localDotNetFrameworkVersion = localFwVersion;
                                if (remoteDotNetVersion > localDotNetFrameworkVersion)
                                {
                                    oLogUtil.PostMessage("New .Net Framework detected; new version: " + remoteDotNetVersion + ", old version was " + localDotNetFrameworkVersion, "AutoloaderLib.GetDotNetFrameworkVersion");
                                    updateDotNet = true;
                                }
                                else // local version is already the same as remote
                                {
                                    FileInfo fileInfoDotNetTemp = new FileInfo(RootDirectory + DOTNET_TEMP_FOLDER + "\\" + dotnetFileName);
                                    if (fileInfoDotNetTemp.Exists)
                                    {
                                        // clean up the ZALDETIA_dotnet_temp folder
                                        fileInfoDotNetTemp.Delete();
                                    }
                                    updateDotNet = false;
                                    break;
                                }
                            }
                        }
                    }
                }

                DBStruct[] serverDatabases = null;
                // Reads the Versioned section of the remote manifest; serverDatabases is filled
                // only when this returns true.
                bool integrationPatchStatus = CheckDatabaseUpdate(ref serverDatabases, remoteBraberenManifest);

                // check if it is necessary to have to download anything, and if so write out a big long string
                if (alChanges.Count > 0 || integrationPatchStatus || updateConfigurator || updatePK || updateBraberen || updateReportingDB || alChangedConfigurators.Count > 0 || updateDotNet)
                {
                    // save the local info to the xml file
                    ms = new MemoryStream();
                    // The plan is written with every section present: a section that needs no work
                    // carries status "closed" rather than being left out.
                    w = new XmlTextWriter(ms, System.Text.Encoding.ASCII);
                    w.Formatting = Formatting.Indented;
                    w.WriteStartElement("AutoloaderManifest");
                    // Always written as "False".
                    w.WriteElementString("SkipAutoloaderNextLogin", false.ToString());
                    w.WriteElementString("DateCreated", System.DateTime.Now.ToString());
                    w.WriteElementString("RootDirectory", RootDirectory);
                    w.WriteElementString("UpdateServer", UpdateServer);
                    w.WriteElementString("ConfiguratorID", this.ConfiguratorID.ToString());
                    // The plan records RootDirectory, UpdateServer, ConfiguratorID and
                    // ConnectionString as they are at this moment.
                    w.WriteElementString("ConnectionString", ConnectionString);

                    w.WriteStartElement("Configurator");
                    w.WriteAttributeString("newversion", remoteConfigVersion.ToString());
                    w.WriteAttributeString("currentversion", localConfigVersion.ToString());
                    if (updateConfigurator)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }
                    w.WriteEndElement();

                    w.WriteStartElement("ProductKnowledge");
                    w.WriteAttributeString("newversion", remotePKVersion.ToString());
                    w.WriteAttributeString("currentversion", localPKVersion.ToString());
                    if (updatePK)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }
                    w.WriteEndElement();

                    w.WriteStartElement("BraberenDB");
                    w.WriteAttributeString("newversion", remoteBraberenDBVer.ToString());
                    w.WriteAttributeString("currentversion", localBraberenDBVer.ToString());
                    if (updateBraberen)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }
                    w.WriteEndElement();

                    w.WriteStartElement("ReportingDB");
                    w.WriteAttributeString("newversion", remoteReportingDBVer.ToString());
                    w.WriteAttributeString("currentversion", localReportingDBVer.ToString());
                    if (updateReportingDB)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }
                    w.WriteEndElement();

                    w.WriteStartElement("DotNetFramework");
                    w.WriteAttributeString("newversion", remoteDotNetVersion.ToString());
                    w.WriteAttributeString("currentversion", localDotNetFrameworkVersion.ToString());
                    if (updateDotNet)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }

                    w.WriteAttributeString("name", dotnetFileName);
                    // The installer folder is the base path plus the remote version's text. For
                    // example, base "\Framework" with 3.5 gives "\Framework\3.5", and 2.0 prints
                    // as "2", giving "\Framework\2".
                    w.WriteAttributeString("basepath", dotnetBasePath + "\\" + remoteDotNetVersion.ToString());
                    w.WriteAttributeString("filesize", dotnetFileSize.ToString());
                    w.WriteAttributeString("filechunk", dotnetFileChunk.ToString());

                    w.WriteEndElement();

                    // Each changed configurator gets a ConfiguratorType element with Version and
                    // PKVersion children. Their statuses follow their own number comparisons,
                    // independent of the Action value.
                    w.WriteStartElement("Configurators");
                    if (alChangedConfigurators != null && alChangedConfigurators.Count > 0)
                    {
                        for (int i = 0; i < alChangedConfigurators.Count; i++)
                        {
                            ConfiguratorStruct config = (ConfiguratorStruct)alChangedConfigurators[i];
                            w.WriteStartElement("ConfiguratorType");
                            w.WriteAttributeString("id", config.ConfiguratorID.ToString());
                            w.WriteAttributeString("name", config.ConfiguratorName);
                            w.WriteAttributeString("action", config.Action.ToString());
                            w.WriteStartElement("Version");
                            w.WriteAttributeString("currentversion", config.ConfiguratorVersion.ToString());
                            w.WriteAttributeString("newversion", config.ConfiguratorNewVersion.ToString());
                            w.WriteAttributeString("workingpath", config.WorkingPath);
                            if (config.ConfiguratorVersion < config.ConfiguratorNewVersion)
                            {
                                w.WriteAttributeString("status", "open");
                            }
                            else
                            {
                                w.WriteAttributeString("status", "closed");
                            }
                            w.WriteEndElement();
                            w.WriteStartElement("PKVersion");
                            w.WriteAttributeString("currentversion", config.PKVersion.ToString());
                            w.WriteAttributeString("newversion", config.PKNewVersion.ToString());
                            if (config.PKVersion < config.PKNewVersion)
                            {
                                w.WriteAttributeString("status", "open");
                            }
                            else
                            {
                                w.WriteAttributeString("status", "closed");
                            }
                            w.WriteEndElement();
                            w.WriteEndElement();
                        }
                    }
                    w.WriteEndElement();

                    // Each database in serverDatabases is written with status open. A database
                    // marked for full download lists no tables; otherwise each table lists the
                    // patch files found by CheckDatabaseUpdate.
                    w.WriteStartElement("DBIntegration");
                    if (integrationPatchStatus)
                    {
                        w.WriteAttributeString("status", "open");
                    }
                    else
                    {
                        w.WriteAttributeString("status", "closed");
                    }

                    if (serverDatabases != null)
                    {
                        foreach (DBStruct database in serverDatabases)
                        {
                            w.WriteStartElement("Database");
                            w.WriteAttributeString("name", database.DBName);
                            w.WriteAttributeString("status", "open");
                            w.WriteAttributeString("path", database.DBPath);
                            w.WriteAttributeString("download", database.DownloadNewDB.ToString());
                            w.WriteAttributeString("version", database.DBVersion.ToString());

                            if (!database.DownloadNewDB)
                            {
                                foreach (DBTable table in database.alTables)
                                {
                                    w.WriteStartElement("Table");
                                    w.WriteAttributeString("name", table.TableName);
                                    w.WriteAttributeString("currentversion", table.CurrentVersion.ToString());
                                    w.WriteAttributeString("newversion", table.NewVersion.ToString());
                                    foreach (string strFile in table.alXMLFiles)
                                    {
                                        w.WriteStartElement("XMLFile");
                                        w.WriteAttributeString("name", strFile);
                                        w.WriteEndElement();
                                    }
                                    w.WriteEndElement();
                                }
                            }

                            w.WriteEndElement();
                        }
                    }

                    w.WriteEndElement();

                    // Every changed file is written open, with the size and chunk count taken from
                    // the remote manifest.
                    w.WriteStartElement("Files");
                    foreach (FileStruct file in alChanges)
                    {
                        w.WriteStartElement("File");
                        w.WriteAttributeString("name", file.FileName);
                        w.WriteAttributeString("basepath", file.BasePath);
                        w.WriteAttributeString("status", "open");
                        w.WriteAttributeString("filesize", file.FileSize.ToString());
                        w.WriteAttributeString("filechunk", file.FileChunk.ToString());
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();

                    //write the end tag
                    w.WriteEndElement();

                    //to write the page
                    w.Flush();
                    ms.Seek(0, System.IO.SeekOrigin.Begin);
                    byte[] buffer = new byte[ms.Length];
                    ms.Read(buffer, 0, (int)ms.Length);
                    autoloaderManifest = System.Text.Encoding.ASCII.GetString(buffer);
                    ms.Close();
                }
                // Empty when no check found work.
                return autoloaderManifest;
			}
        }

        /// <summary>
        /// Looks up an application's name on the server by its ID. CompareAllManifests uses it to
        /// confirm the Braberen entry.
        /// </summary>
        public bool GetApplicationName(ref string ApplicationName, Guid applicationID)
        {
            if (!IsSessionIdValid())
                return false; //the session id is expired

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetApplicationName(ref ApplicationName, applicationID);
            if (eReturn == AutoloaderReturnCode.Success)
            {
                return true;
            }
            oLogUtil.PostMessage("Failed to get application name from server " + UpdateServer, "AutoloaderLib.GetMostRecentConfiguratorVer");
            return false;
        }
        /// <summary>
        /// Public entry point to the same log utility the rest of the class writes to.
        /// </summary>
        public void PostMessageToLogFile(string errorDescription, string errorSource)
        {
            oLogUtil.PostMessage(errorDescription, errorSource);
        }
        /// <summary>
        /// Writes each table's NewVersion into its database's DBVersions row, opening the
        /// connection once per table. Failures are only logged by the callee.
        /// </summary>
        public void UpdateLocalDBTableVersion(DBStruct db)
        {
            foreach (DBTable table in db.alTables)
            {
                UpdateLocalDBTableVersion(db.DBName, db.DBPath, table.TableName, table.NewVersion);
            }
        }
        /// <summary>
        /// Returns true when at least one patch file cannot be sized on the server, which
        /// CheckDatabaseUpdate reads as "download the whole database". A null or empty list returns
        /// false, and checking stops at the first failure.
        /// </summary>
        public bool ValidateDBIntegrationPatch(ArrayList alPatchXmls)
        {
            bool needDownload = false;
            if (alPatchXmls != null && alPatchXmls.Count > 0)
            {
                int fileSize = 0;
                string fileName = "";
                for (int i = 0; i < alPatchXmls.Count; i++)
                {
                    fileName = alPatchXmls[i].ToString();
                    if (!GetFileSize(ref fileSize, fileName))
                    {
                        needDownload = true;
                        break;
                    }
                }
            }
            return needDownload;
        }
        /// <summary>
        /// Uses the encrypted reader only when both the encrypted file and the IP file exist in
        /// configFileDirectory; newConfigFile reports which reader ran.
        /// </summary>
        public void ParseConfigFile(string configFileDirectory, ref bool newConfigFile)
        {
            newConfigFile = NewConfigFileExist(configFileDirectory);
            if (newConfigFile)
            {
                ParseEncryptedConfigFile(configFileDirectory);
            }
            else
            {
                ParseConfigFile(configFileDirectory);
            }
        }
        /// <summary>
        /// Only names ending in .zip.b64 followed by a number are extracted. Any other kind is
        /// logged as an invalid name, and true is still returned. Exceptions while joining,
        /// checking or extracting are logged and give false.
        /// </summary>
        public bool UnZip(string source, string destination, IAutoloaderThread oAlStatus)
        {
            bool bResult = true;

            FileInfo fileInfo = new FileInfo(source);
            if (!fileInfo.Exists)
            {
                fileInfo = null;
                this.PostMessageToLogFile(" UnZipping " + source + " --> Does Not Exist! ", "AutoloaderLib.Unzip");
                return false;
            }
            fileInfo = null;

            // The kind is decided from the name alone, e.g. "app.zip.b64.1" gives
            // UnZipUnBase64Chunk.
            UnZipType enumZipType = ValidateUnZipFileName(source);

            try
            {
                switch (enumZipType)
                {
                    default:
                        this.PostMessageToLogFile("Invalid File Name!", "AutoloaderLib.Unzip");
                        break;

                    case UnZipType.UnZipUnBase64Chunk:
                        UnZipUnBase64Chunk(source, destination, oAlStatus);
                        break;
                }
            }
            catch (Exception e)
            {
                bResult = false;
                this.PostMessageToLogFile("UnZipping --> Fail!", "AutoloaderLib.Unzip");
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.Unzip");
            }
            return bResult;
        }

        /// <summary>
        /// Returns this machine's ID from the MachineID table. The first call on an empty table
        /// creates a new GUID and stores it, so later calls against the same database return the
        /// same value.
        /// </summary>
        public Guid GetMID()
        {
            string sqlString = null;
            OleDbConnection conn = new OleDbConnection(this.ConnectionString);
            conn.Open();
            sqlString = "Select MID from MachineID";
            OleDbCommand sqlCommand = new OleDbCommand(sqlString, conn);
            sqlCommand.CommandType = CommandType.Text;

            OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
            DataSet dsConfigurator = new DataSet();
            OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);
            adapter.MissingSchemaAction = MissingSchemaAction.Add;

            //Get the database table data
            adapter.Fill(dsConfigurator, "MachineID");
            Guid mid;
            // The first row's first column is cast straight to Guid, so MID must hold GUID values.
            if (dsConfigurator.Tables[0].Rows.Count > 0)
            {
                mid = (Guid)dsConfigurator.Tables[0].Rows[0][0];
            }
            else
            {
                DataRow dr = dsConfigurator.Tables[0].NewRow();
                mid = Guid.NewGuid();
                dr[0] = mid;
                dsConfigurator.Tables[0].Rows.Add(dr);
                adapter.Update(dsConfigurator, "MachineID");
            }
            conn.Close();
            return mid;
        }

        /// <summary>
        /// Builds a clsMachineInfo for the drive of the working directory and the Windows drive,
        /// then calls its GetMachineInformation.
        /// </summary>
        public clsMachineInfo GetMachineInformation()
        {
            // ---------------------------------------------------------
            // Variable declaration
            // ---------------------------------------------------------

            string strLeasedDriveLetter, strWindowsDriveLetter;
            clsMachineInfo objMachineInfo;

            // ---------------------------------------------------------
            // Get driver information
            // ---------------------------------------------------------

            strLeasedDriveLetter = Directory.GetCurrentDirectory();
            // Takes the first two characters of the working directory, e.g. "D:" from "D:\work",
            // which assumes a drive-letter path.
            strLeasedDriveLetter = strLeasedDriveLetter.Substring(0, 2);

            try
            {
                objMachineInfo = new clsMachineInfo();
                objMachineInfo.GetOperatingSystemInfo();
                strWindowsDriveLetter = objMachineInfo.WindowsDirectory.Substring(0, 2);
            }
            catch (Exception)
            {
                // Any failure while reading operating system details falls back to drive C:.
                strWindowsDriveLetter = "C:";
            }

            // ---------------------------------------------------------
            // Create an instance of the Machine Information Object 
            // ---------------------------------------------------------
            objMachineInfo = new clsMachineInfo(strLeasedDriveLetter, strWindowsDriveLetter);


            // ---------------------------------------------------------
            // Get the machine information
            // ---------------------------------------------------------
            objMachineInfo.GetMachineInformation();

            return objMachineInfo;
        }

        /// <summary>
        /// The header carries the sessionID argument rather than the SessionID field that
        /// IsSessionIdValid checks or renews. Every failure is logged, never thrown.
        /// </summary>
        public void SendMachineInformation(string sessionID, Guid userID, Guid machineID, string machineName, string machineInfo)
        {
            try
            {
                if (!IsSessionIdValid())
                    return; //the session id is expired

                AutoloaderReturnCode eReturn = new AutoloaderReturnCode();

                sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
                autoloaderServices.Url = UpdateServer;
                autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
                autoloaderServices.ZALDETIASoapHeaderValue.SessionID = sessionID;

                eReturn = (AutoloaderReturnCode)autoloaderServices.AddMachineInfo(userID, machineID, machineName, machineInfo);
                if (eReturn != AutoloaderReturnCode.Success)
                {
                    this.PostMessageToLogFile("Failed to send machine information to the server!", "AutoloaderLib.SendMachineInformation");
                }
            }
            catch (Exception e)
            {
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.SendMachineInformation");
            }
        }
        /// <summary>
        /// Same pattern as SendMachineInformation, for the download status and average transfer
        /// rate.
        /// </summary>
        public void SendDownloadInformation(string sessionID, Guid userID, Guid machineID, int autoloaderStatus, float avgTransferRate)
        {
            try
            {
                if (!IsSessionIdValid())
                    return; //the session id is expired

                AutoloaderReturnCode eReturn = new AutoloaderReturnCode();

                sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
                autoloaderServices.Url = UpdateServer;
                autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
                autoloaderServices.ZALDETIASoapHeaderValue.SessionID = sessionID;

                eReturn = (AutoloaderReturnCode)autoloaderServices.AddDownloadInfo(userID, machineID, autoloaderStatus, avgTransferRate);
                if (eReturn != AutoloaderReturnCode.Success)
                {
                    this.PostMessageToLogFile("Failed to send download information to the server!", "AutoloaderLib.SendDownloadInformation");
                }
            }
            catch (Exception e)
            {
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.SendDownloadInformation");
            }
        }
        /// <summary>
        /// Copies a configurator's definition from the server into the local Configurators table,
        /// inserting a new row or overwriting an existing one. It then stores the configurator's
        /// two text blobs and adds a Versions row for its current version if one is missing. The
        /// service returns the definition as a string array read by position.
        /// </summary>
        public bool AddNewConfigurator(ConfiguratorStruct oCS)
        {
            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            string[] upgradePopup = null;

            try
            {
                if (!IsSessionIdValid())
                    return false; //the session id is expired

                sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
                autoloaderServices.Url = UpdateServer;
                autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
                autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
                eReturn = (AutoloaderReturnCode)autoloaderServices.GetServerConfigurator(ref upgradePopup, oCS.ConfiguratorID);
                // A Success code alone is not enough; a null array also counts as failure.
                if (eReturn != AutoloaderReturnCode.Success || upgradePopup == null)
                {
                    this.PostMessageToLogFile("Failed to read NEW Configurator information to the server!", "AutoloaderLib.AddNewConfigurator");
                    return false;
                }

                string sqlString = null;

                OleDbConnection conn = new OleDbConnection(this.ConnectionString);
                conn.Open();
                sqlString = "SELECT * FROM Configurators WHERE ConfiguratorID = '" + oCS.ConfiguratorID.ToString() + "'";
                OleDbCommand sqlCommand = new OleDbCommand(sqlString, conn);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                DataSet dsConfigurator = new DataSet();
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);
                adapter.MissingSchemaAction = MissingSchemaAction.Add;

                //Get the database table data
                adapter.Fill(dsConfigurator, "Configurators");
                if (dsConfigurator.Tables[0].Rows.Count == 0)
                {
                    DataRow dr = dsConfigurator.Tables[0].NewRow();
                    System.IFormatProvider provider;
                    // Position 13 holds a culture name for parsing the date strings at positions
                    // 4, 11 and 12. An empty value falls back to the current culture.
                    if (upgradePopup[13] != null && upgradePopup[13].Length > 0)
                    {
                        provider = new System.Globalization.CultureInfo(upgradePopup[13], true);
                    }
                    else
                    {
                        provider = new System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name, true);
                    }
                    // Array positions: 0 ID, 1 name, 2 assembly, 3 class, 4 last update check, 5
                    // TTL, 6 current version ID, 9 type, 10 order, 11 and 12 dates. Positions 7
                    // and 8 are the blobs stored below.
                    dr["ConfiguratorID"] = new Guid(upgradePopup[0]);
                    dr["ConfiguratorName"] = upgradePopup[1];
                    dr["AssemblyName"] = upgradePopup[2];
                    dr["ClassName"] = upgradePopup[3];
                    dr["LastUpdateCheck"] = DateTime.Parse(upgradePopup[4], provider);
                    dr["TTL"] = Int32.Parse(upgradePopup[5]);
                    dr["CurrentVersion"] = new Guid(upgradePopup[6]);
                    dr["ConfiguratorType"] = Int32.Parse(upgradePopup[9]);
                    dr["fldOrder"] = Int32.Parse(upgradePopup[10]);
                    dr["PrefLastUpdated"] = DateTime.Parse(upgradePopup[11], provider);
                    dr["GCLastUpdated"] = DateTime.Parse(upgradePopup[12], provider);

                    dsConfigurator.Tables[0].Rows.Add(dr);
                    adapter.Update(dsConfigurator, "Configurators");
                }
                else
                {
                    DataRow dr = dsConfigurator.Tables[0].Rows[0];
                    System.IFormatProvider provider;
                    if (upgradePopup[13] != null && upgradePopup[13].Length > 0)
                    {
                        provider = new System.Globalization.CultureInfo(upgradePopup[13], true);
                    }
                    else
                    {
                        provider = new System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name, true);
                    }
                    dr["ConfiguratorID"] = new Guid(upgradePopup[0]);
                    dr["ConfiguratorName"] = upgradePopup[1];
                    dr["AssemblyName"] = upgradePopup[2];
                    dr["ClassName"] = upgradePopup[3];
                    dr["LastUpdateCheck"] = DateTime.Parse(upgradePopup[4], provider);
                    dr["TTL"] = Int32.Parse(upgradePopup[5]);
                    dr["CurrentVersion"] = new Guid(upgradePopup[6]);
                    dr["ConfiguratorType"] = Int32.Parse(upgradePopup[9]);
                    dr["fldOrder"] = Int32.Parse(upgradePopup[10]);
                    dr["PrefLastUpdated"] = DateTime.Parse(upgradePopup[11], provider);
                    dr["GCLastUpdated"] = DateTime.Parse(upgradePopup[12], provider);
                    adapter.Update(dsConfigurator, "Configurators");
                }

                //Update the OmniView data to the configurator table
                sqlString = "UPDATE Configurators SET Preferences = ? WHERE ConfiguratorID = ?";
                // The blobs go through a parameterized UPDATE, so long text is sent as LongVarChar
                // parameters rather than built into the SQL text.
                UpdateConfigurator(conn, sqlString, "ConfiguratorID", "Preferences", oCS.ConfiguratorID, upgradePopup[7]);

                //Update the OmniviewGlobalChanges data to the configurator table
                sqlString = "UPDATE Configurators SET GlobalChanges = ? WHERE ConfiguratorID = ?";
                UpdateConfigurator(conn, sqlString, "ConfiguratorID", "GlobalChanges", oCS.ConfiguratorID, upgradePopup[8]);

                //Insert the new configurator information to the Versions table
                sqlString = "SELECT * FROM Versions WHERE VersionID = '" + new Guid(upgradePopup[6]) + "'";
                // Position 6 is used again: the Versions row is added only if no row has that
                // VersionID, with its numbers taken from oCS rather than from the server array.
                sqlCommand = new OleDbCommand(sqlString, conn);
                sqlCommand.CommandType = CommandType.Text;

                adapter = new OleDbDataAdapter(sqlCommand);
                dsConfigurator = new DataSet();
                builder = new OleDbCommandBuilder(adapter);
                adapter.MissingSchemaAction = MissingSchemaAction.Add;

                //Get the database table data
                adapter.Fill(dsConfigurator, "Versions");
                if (dsConfigurator.Tables[0].Rows.Count == 0)
                {
                    DataRow dr = dsConfigurator.Tables[0].NewRow();
                    dr["VersionID"] = new Guid(upgradePopup[6]);
                    dr["ConfiguratorID"] = oCS.ConfiguratorID;
                    dr["Version"] = oCS.ConfiguratorNewVersion;
                    dr["WorkingPath"] = oCS.WorkingPath;
                    dr["PKVersion"] = oCS.PKNewVersion;

                    dsConfigurator.Tables[0].Rows.Add(dr);
                    adapter.Update(dsConfigurator, "Versions");
                }

                conn.Close();
                return true;
            }
            catch (Exception e)
            {
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.AddNewConfigurator");
                return false;
            }
        }
        /// <summary>
        /// Runs an UPDATE with two positional parameters. OleDb binds ? placeholders in the order
        /// the parameters are added, not by name. CmdString must therefore have the blob
        /// placeholder first and the ID second, as in "UPDATE Configurators SET Preferences = ?
        /// WHERE ConfiguratorID = ?".
        /// </summary>
        public void UpdateConfigurator(OleDbConnection pplusConn, string CmdString, string colID, string colBlob, Guid id, string blob)
        {
            OleDbCommand sqlCommand = new OleDbCommand(CmdString, pplusConn);

            sqlCommand.CommandText = CmdString;
            sqlCommand.CommandType = CommandType.Text;
            sqlCommand.Parameters.Clear();
            sqlCommand.Parameters.Add("@" + colBlob, OleDbType.LongVarChar);
            sqlCommand.Parameters.Add("@" + colID, OleDbType.Guid);

            sqlCommand.Parameters["@" + colID].Value = id;

            // An empty blob is stored as NULL with size 0 rather than as an empty string.
            if (blob.Length > 0)
            {
                sqlCommand.Parameters["@" + colBlob].Size = blob.Length;
                sqlCommand.Parameters["@" + colBlob].Value = blob.ToString();
            }
            else
            {
                sqlCommand.Parameters["@" + colBlob].Size = 0;
                sqlCommand.Parameters["@" + colBlob].Value = System.DBNull.Value;
            }

            sqlCommand.ExecuteNonQuery();
            sqlCommand.Parameters.Clear();
        }
        /// <summary>
        /// Only renames the local configurator. When the configurator is not present locally, the
        /// table is unchanged and true is still returned.
        /// </summary>
        public bool EditConfigurator(ConfiguratorStruct oCS)
        {
            try
            {
                string sqlString = null;

                OleDbConnection conn = new OleDbConnection(this.ConnectionString);
                conn.Open();
                sqlString = "SELECT * FROM Configurators WHERE ConfiguratorID = '" + oCS.ConfiguratorID.ToString() + "'";
                OleDbCommand sqlCommand = new OleDbCommand(sqlString, conn);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                DataSet dsConfigurator = new DataSet();
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);
                adapter.MissingSchemaAction = MissingSchemaAction.Add;

                //Get the database table data
                adapter.Fill(dsConfigurator, "Configurators");
                if (dsConfigurator.Tables[0].Rows.Count > 0)
                {
                    dsConfigurator.Tables[0].Rows[0]["ConfiguratorName"] = oCS.ConfiguratorName;
                    adapter.Update(dsConfigurator, "Configurators");
                }

                conn.Close();
                return true;
            }
            catch (Exception e)
            {
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.EditConfigurator");
                return false;
            }
        }
        public bool UpdateConfiguratorPKVersion(ConfiguratorStruct oCS)
        {
            try
            {
                // Switches to an already installed PK version. When no local Versions row has
                // PKNewVersion, false is returned and nothing changes.
                Guid versionID = IsCurrentPKVerExist(oCS.ConfiguratorID, oCS.PKNewVersion);
                if (versionID != Guid.Empty)
                {
                    this.UpdateConfiguratorPKVersion(versionID);
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                this.PostMessageToLogFile(e.Message, "AutoloaderLib.UpdateConfiguratorPKVersion");
                return false;
            }
        }

        /// <summary>
        /// This function checks to see if the current Session ID is valid
        /// </summary>
        /// <returns>return true if the session id is valid, false otherise</returns>
        public bool IsSessionIdValid()
        {
            return IsSessionIdValid(this.UpdateServer);
        }
        /// <summary>
        /// Accepts the session when bestServer says it is still signed in. Otherwise it signs in
        /// again with the stored username and password against AuthenticateServer, with that URL's
        /// host replaced by bestServer's.
        /// </summary>
        public bool IsSessionIdValid(string bestServer)
        {
            if (LoggedInRemotely(bestServer))
            {
                return true;
            }
            else
            {
                int startPos = 7;

                int i1 = bestServer.IndexOf("/", startPos);
                int i2 = AuthenticateServer.IndexOf("/", startPos);
                if (i1 != -1 && i2 != -1 && (i1 > startPos && i2 > startPos))
                {
                    string s1 = bestServer.Substring(startPos, i1 - startPos);
                    string s2 = AuthenticateServer.Substring(startPos, i2 - startPos);

                    if (s1 != s2)
                    {
                        bestServer = AuthenticateServer.Replace(s2, s1);
                    }
                    else
                    {
                        bestServer = AuthenticateServer;
                    }
                }

                ZALDETIA.Autoloader.sSecureServices.SecureServices services = new ZALDETIA.Autoloader.sSecureServices.SecureServices();
                services.Url = bestServer;
                Guid userID = Guid.Empty;
                // On success, the service writes the new session into the SessionID field through
                // out, so every later call uses it.
                bool bAuthenticated = services.AuthenticateUserSimple(sUsername, sPassword, out userID, out SessionID);

                // UserID is overwritten with the service's out value whatever the outcome.
                UserID = userID.ToString();
                if (!bAuthenticated)
                {
                    this.PostMessageToLogFile("SessionID has expired, it is either due to invalid username/password or the server is down!", "AutoloaderLib.IsSessionIdValid");
                }
                return bAuthenticated;
            }
        }

        /// <summary>
        /// Chooses a hosting server that already has all the given PK files, trying
        /// WebHostingServers in order and falling back to RemoteServer1. The result is a host
        /// followed by the AutoloaderService path.
        /// </summary>
        public string PickBestServerForPK(ArrayList alPKFiles)
        {
            string remoteIP = "";
            string bestServer = "";
            sAutoloader.AutoloaderServices oAutoloader = new sAutoloader.AutoloaderServices();
            
            // if no PK data files provided then just use the default IP
            if (alPKFiles == null || alPKFiles.Count <= 0)
            {
                // With no files to check, no server is contacted.
                bestServer = RemoteServer1 + AutoloaderService;
                return bestServer;
            }

            // loop through the list of remote IP's until we find one with the up to date PK files
            for (int i = 0; i < m_alWebHostingServers.Count; i++)
            {
                // One proxy is reused; only its Url changes for each host.
                remoteIP = m_alWebHostingServers[i].ToString();
                oAutoloader.Url = remoteIP + AutoloaderService;

                try
                {
                    oAutoloader.Timeout = TIMEOUT_LENGTH;
                    if (oAutoloader.IsAlive())
                    {
                        string[] strArray = new string[alPKFiles.Count];
                        for (int j = 0; j < alPKFiles.Count; j++)
                        {
                            FileStruct fileStruct = (FileStruct)alPKFiles[j];
                            // Paths are checked under the Braberen folder, e.g. "\Braberen" +
                            // "\pk12\data.xml".
                            strArray[j] = BRABEREN_BASE_PATH + fileStruct.FileName;
                        }

                        // The first live host that has every file wins. A host that is down or
                        // throws is logged, and the search continues.
                        if (oAutoloader.AreFilesExist(strArray, true)) 
                        {
                            bestServer = remoteIP + AutoloaderService;
                            break;
                        }
                        else
                        {
                            remoteIP = "";
                            bestServer = "";
                        }
                    }
                }
                catch (WebException webEx)
                {
                    this.PostMessageToLogFile("Exception occurred while finding server [" + remoteIP + "]... \n" + webEx.Message, "AutoloaderLib.PickBestServerForPK");
                    bestServer = "";
                    remoteIP = "";
                }
                catch (Exception ex)
                {
                    this.PostMessageToLogFile("Exception occurred while finding server [" + remoteIP + "]... \n" + ex.Message, "AutoloaderLib.PickBestServerForPK");
                    bestServer = "";
                    remoteIP = "";
                }
            }

            // we did not find a proper server, therefore just use default
            if (bestServer == null || bestServer.Length == 0)
            {
                // Also reached when WebHostingServers is empty.
                bestServer = RemoteServer1 + AutoloaderService;
                remoteIP = RemoteServer1;
            }

            this.PostMessageToLogFile("Using the best server [" + remoteIP + "]...", "AutoloaderLib.PickBestServerForPK");
            return bestServer;
        }

		#endregion //  Class Implementation

        #region Private Functions
        /// <summary>
        /// Adds a file element for each eligible file in dir, then recurses into every
        /// subdirectory. A directory whose name ends in "pk" plus digits (e.g. "PK12") or in "Save"
        /// is skipped with all its contents, and this applies to the root as well.
        /// </summary>
        private void RecurseThroughAllDirectories(DirectoryInfo dir, XmlTextWriter w, string rootPath)
        {
            Regex configuration_save = new Regex(@"pk\d+$", RegexOptions.IgnoreCase);
            Match configMatch = configuration_save.Match(dir.Name);
            //check to see if this is a product knowledge or configuration directory...if it is, dont bother comparing
            if (configMatch.Success)
                return;

            //check to see if this is a product knowledge or configuration directory...if it is, dont bother comparing
            configuration_save = new Regex(@"Save$", RegexOptions.IgnoreCase);
            configMatch = configuration_save.Match(dir.Name);
            //check to see if this is a product knowledge or configuration directory...if it is, dont bother comparing
            if (configMatch.Success)
                return;

            // These match any name ending in letters or digits followed by .mdb or .ldb, such as
            // "Main.mdb" or "Main.ldb".
            Regex exclude_database = new Regex(@"[0-9a-zA-Z]+\.mdb$",
                        RegexOptions.IgnoreCase);

            Regex exclude_ldb = new Regex(@"[0-9a-zA-Z]+\.ldb$",
                        RegexOptions.IgnoreCase);

            FileInfo[] files = dir.GetFiles();

            foreach (FileInfo fileInfo in files)
            {
                Match matchDatabase = exclude_database.Match(fileInfo.Name);
                Match matchLDB = exclude_ldb.Match(fileInfo.Name);

                //make sure the file name doesnt end with an 'mdb' extension or 'ldb'
                if (!matchDatabase.Success && !matchLDB.Success
                                //dont add the manifest files into the list
                                && (fileInfo.Name != @"ZALDETIAManifest.xml")
                                && (fileInfo.Name != @"AutoloaderManifest.xml") //obsolete file
                                && (fileInfo.Name != @"Properties.xml")
                                && (fileInfo.Length < MAX_SIZE) // 50 MB limit
                                )
                {
                    w.WriteStartElement("file");
                    // Manifest names are relative to rootPath; Replace cuts every occurrence of
                    // rootPath, not only the leading one.
                    string newFileName = fileInfo.FullName.Replace(rootPath, "");
                    w.WriteAttributeString("name", newFileName);
                    // Each file is read in full and hashed, so building the manifest reads every
                    // byte of every eligible file under rootPath.
                    string hashValue = GenerateHashValue(fileInfo.FullName);
                    w.WriteAttributeString("version", hashValue);
                    int size = (int)fileInfo.Length;
                    w.WriteAttributeString("filesize", size.ToString());
                    w.WriteEndElement();
                }
            }
            
            /* Create a subdirs variable specifying all the sub directories*/
            DirectoryInfo[] subdirs;
            subdirs = dir.GetDirectories();
            if (subdirs.Length > 0)
            {
                /* Look through each directory and repeat the search */
                for (int j = 0; j < subdirs.Length; j++)
                    RecurseThroughAllDirectories(subdirs[j], w, rootPath);
            }
        }

        /// <summary>
        /// This method checks for dbintegration files needed for updating databases
        /// </summary>
        /// <param name="arDBIntegration">Holds the array of DBIntegration elements</param>
        /// <returns>True, if need to download the dbintegration files</returns>
        private bool CheckDatabaseUpdate(ref DBStruct[] arDBIntegration, string remoteManifest)
        {
            // Builds the list of local databases that need table patches or a full download, from
            // the Versioned/DatabaseTables section of the remote manifest. arDBIntegration is
            // assigned only when something needs updating.
            bool needDBUpdate = false;
            bool databaseTableUp2Date = false;
            ArrayList alDBIntegration = new ArrayList();

            XmlDocument remoteXmlDoc = new XmlDocument();
            remoteXmlDoc.XmlResolver = null;
            remoteXmlDoc.LoadXml(remoteManifest);
            XmlElement remoteRoot = remoteXmlDoc.DocumentElement;
            // A remote manifest without a Versioned element means no database work, and false is
            // returned.
            XmlNode node = remoteRoot.SelectSingleNode("Versioned");
            if (node != null)
            {
                string dbName = "";
                string dbPath = "";
                long dbVersion = 0;
                string tableName = "";
                int tableNewVersion = 0;
                int tableCurrentVersion = 0;

                XmlNode childNodes = node.SelectSingleNode("DatabaseTables");
                foreach (XmlNode refNode in childNodes)
                {
                    if (refNode.NodeType == XmlNodeType.Element)
                    {
                        // Each database element supplies name, path and version attributes; each
                        // of its child elements is a table with name and version.
                        foreach (XmlAttribute attr in refNode.Attributes)
                        {
                            if (attr.Name == "name")
                                dbName = attr.Value;
                            else if (attr.Name == "path")
                                dbPath = attr.Value;
                            else if (attr.Name == "version")
                                dbVersion = long.Parse(attr.Value);
                        }

                        DBStruct dbStruct = new DBStruct();
                        dbStruct.DBName = dbName;
                        dbStruct.DBPath = dbPath;
                        dbStruct.DBVersion = dbVersion;
                        dbStruct.DownloadNewDB = false;
                        dbStruct.alTables = new ArrayList();

                        // Despite its name, databaseTableUp2Date becomes true when this database
                        // needs work, and that is what adds the database to the result.
                        databaseTableUp2Date = false;
                        foreach (XmlNode tableNode in refNode)
                        {
                            if (tableNode.NodeType == XmlNodeType.Element)
                            {
                                foreach (XmlAttribute attr in tableNode.Attributes)
                                {
                                    if (attr.Name == "name")
                                        tableName = attr.Value;
                                    else if (attr.Name == "version")
                                        tableNewVersion = int.Parse(attr.Value);
                                }

                                databaseTableUp2Date = (databaseTableUp2Date == true ? true : false);

                                tableCurrentVersion = this.GetLocalDBTableVersion(dbName, dbPath, tableName);
                                // -1 means the local table version could not be read. The whole
                                // database is then marked for download, and its remaining tables
                                // are not examined.
                                if (tableCurrentVersion == -1)
                                {
                                    // this means there was an error getting the local db table version, 
                                    // therefore lets just download the whole db
                                    dbStruct.DownloadNewDB = true;
                                    databaseTableUp2Date = true;
                                    break;
                                }

                                DBTable dbTable = new DBTable();
                                dbTable.alXMLFiles = new ArrayList();
                                dbTable.TableName = tableName;
                                dbTable.NewVersion = tableNewVersion;
                                dbTable.CurrentVersion = tableCurrentVersion;

                                if (tableCurrentVersion < tableNewVersion)
                                {
                                    // Builds one patch file per missing version. Database "Sales",
                                    // table "Items", local 2 and server 4 give
                                    // "\DBIntegration\Sales_Items_3.xml" and
                                    // "\DBIntegration\Sales_Items_4.xml"; i is pre-incremented
                                    // inside the name.
                                    for (int i = tableCurrentVersion; i < tableNewVersion; )
                                    {
                                        string fileName = dbName + "_" + tableName + "_" + (++i) + ".xml";
                                        fileName = DB_INTEGRATION_PATH + "\\" + fileName;
                                        dbTable.alXMLFiles.Add(fileName);
                                    }

                                    // When every patch file is found on the server, the table is
                                    // patched. If any is missing, the whole database is downloaded
                                    // instead, and its remaining tables are skipped.
                                    if (!ValidateDBIntegrationPatch(dbTable.alXMLFiles))
                                    {
                                        dbStruct.alTables.Add(dbTable);
                                        databaseTableUp2Date = true;
                                    }
                                    else
                                    {
                                        dbStruct.DownloadNewDB = true;
                                        databaseTableUp2Date = true; //ok, I know this is not really true...but it is what we set for
                                        //DownloadNewDB = true instead
                                        break; //need to break out of table...
                                    }
                                }
                            }
                        }
                        // needDBUpdate stays true once any database needs work.
                        needDBUpdate = (needDBUpdate == true ? true : databaseTableUp2Date);
                        if (databaseTableUp2Date)
                        {
                            // add it to the list of db's to be updated
                            alDBIntegration.Add(dbStruct);
                        }
                    }
                }
            }

            if (needDBUpdate)
            {
                arDBIntegration = new DBStruct[alDBIntegration.Count];
                for (int i = 0; i < alDBIntegration.Count; i++)
                {
                    arDBIntegration[i] = (DBStruct)alDBIntegration[i];
                }
            }

            return needDBUpdate;
        }

        /// <summary>
        /// This method gets the current Braberen.mdb version number
        /// </summary>
        /// <returns>Returns the version that is in the client machine</returns>
        private int GetCurrentDBVersion(string databaseName, string connString)
        {
            // Reads max(CurrentVersion) from DatabaseVersion over the given connection string. It
            // returns 0 when no row comes back and -1 when the read fails, so a caller comparing
            // with a server version treats an unreadable database as outdated.
            int version = 0;

            OleDbCommand sqlCommand = null;
            OleDbDataReader dataReader = null;
            try
            {
                //establish the connection with OleDB
                oleConnection.ConnectionString = connString;
                oleConnection.Open();
                string sqlString = "select max(CurrentVersion) from DatabaseVersion";
                sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;
                dataReader = sqlCommand.ExecuteReader();

                if (dataReader.Read())
                {
                    version = dataReader.GetInt32(0);
                }
                else
                {
                    oLogUtil.PostMessage("Failed to get local " + databaseName + " version", "AutoloaderLib.GetCurrentBraberenDBVersion");
                    version = 0;
                }
            }
            catch (Exception e)
            {
                version = -1;
                oLogUtil.PostMessage("Failed to read DatabaseVersion table from " + databaseName + ": " + e.Message, "AutoloaderLib.GetCurrentDBVersion");
            }
            finally
            {
                oleConnection.Close();
            }

            return version;
        }
        private int GetLocalDBTableVersion(string dbName, string dbPath, string tableName)
        {
            int version = 0;

            try
            {
                // Same connection-string rewrite as in GetCurrentReportingDBVersion, pointing at
                // RootDirectory + dbPath.
                string newConnString = ConnectionString.Substring(0, ConnectionString.LastIndexOf('=') + 1);
                newConnString = newConnString + RootDirectory + dbPath;

                oleConnection.ConnectionString = newConnString;
                oleConnection.Open();

                string colVersion = tableName + "_Version";
                string sqlString = "SELECT " + colVersion + " FROM DBVersions WHERE ID = 1";

                OleDbCommand sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;

                OleDbDataAdapter adapter = new OleDbDataAdapter(sqlCommand);
                OleDbCommandBuilder builder = new OleDbCommandBuilder(adapter);

                // Get the database table data
                DataSet dsVersions = new DataSet();
                adapter.Fill(dsVersions, "Versions");
                // No row, or a NULL value, gives 0, which asks for every patch from 1 upward.
                if (dsVersions.Tables[0].Rows.Count == 1 && dsVersions.Tables[0].Rows[0][0] != System.DBNull.Value)
                {
                    version = System.Convert.ToInt32(dsVersions.Tables[0].Rows[0][0]);
                }

                oleConnection.Close();
            }
            catch (Exception e)
            {
                // -1 is CheckDatabaseUpdate's signal to download the whole database.
                version = -1;

                oLogUtil.PostMessage("Failed to read DBVersions table from " + dbName + ": " + e.Message, "AutoloaderLib.GetLocalDBTableVersion");
            }
            finally
            {
                oleConnection.Close();
            }
            return version;
        }

        /// <summary>
        /// Visits the configuration XML depth first: each node before its children, children left
        /// to right. A later element therefore overrides a value set by an earlier one.
        /// </summary>
        private void ProcessTree(XmlNode node)
        {
            if (node != null)
                ProcessNode(node);

            if (node.HasChildNodes)
            {
                node = node.FirstChild;
                while (node != null)
                {
                    ProcessTree(node);
                    node = node.NextSibling;
                }
            }
        }
        private void ProcessNode(XmlNode node)
        {
            // Copies the known attributes of an element into the matching fields; non-element
            // nodes are ignored.
            if (XmlNodeType.Element == node.NodeType)
            {
                XmlAttributeCollection values = node.Attributes;

                string webHostingServer;
                // Attribute names are matched exactly and case-sensitively, and unknown ones are
                // ignored. A bad true/false value makes Boolean.Parse throw out of the whole walk.
                foreach (XmlAttribute attr in values)
                {
                    string value = attr.Name;
                    switch (value)
                    {
                        case "RemoteServer1":
                            this.RemoteServer1 = attr.Value;
                            break;
                        case "WebHostingServer":
                            webHostingServer = attr.Value;
                            // Each WebHostingServer attribute appends, so parsing the
                            // configuration twice lists each host twice.
                            this.m_alWebHostingServers.Add(webHostingServer);
                            break;
                        case "SecureService":
                            this.SecureService = attr.Value;
                            break;
                        case "AutoloaderService":
                            this.AutoloaderService = attr.Value;
                            break;
                        case "AccessConnectionString":
                            this.ConnectionString = attr.Value;
                            break;
                        case "SkipAutoloader":
                            this.SkipAutoloader = Boolean.Parse(attr.Value);
                            break;
                        case "InternalUser":
                            this.m_bInternalUser = Boolean.Parse(attr.Value);
                            break;
                        case "ApplicationName":
                            this.m_sApplicationName = attr.Value;
                            break;
                        case "ApplicationLogo":
                            this.m_sApplicationLogo = attr.Value;
                            break;
                        case "ApplicationIcon":
                            this.m_sApplicationIcon = attr.Value;
                            break;
                    }
                }

                // Runs for every element, so the flag reflects ConnectionString after the last
                // element visited.
                if (this.ConnectionString.Length == 0)
                {
                    SetConnString = false;
                }
                else
                {
                    SetConnString = true;
                }
            }
        }
        private bool NewConfigFileExist(string configFileDirectory)
        {
            // True only when both the encrypted configuration file and the IP configuration file
            // exist.
            bool bReturn = true;

            string path = configFileDirectory + AutoloaderEncryptedConfig;
            FileInfo autoloaderEncryptedFile = new FileInfo(path);

            path = configFileDirectory + AutoloaderIPConfig;
            FileInfo autoloaderIPConfigFile = new FileInfo(path);

            ArrayList alFiles = new ArrayList();
            alFiles.Add(autoloaderEncryptedFile);
            alFiles.Add(autoloaderIPConfigFile);

            // make sure they already exist, therefore don't do a configuration upgrade!
            foreach (FileInfo file in alFiles)
            {
                if (!file.Exists)
                {
                    bReturn = false;
                    break;
                }
            }

            return bReturn;
        }
        private UnZipType ValidateUnZipFileName(string fullpath)
        {
            // Classifies a file by its last path segment. The four patterns are anchored at the
            // end, so "a.zip" gives UnZip, "a.zip.b64" UnZipUnBase64, "a.zip.b64.7"
            // UnZipUnBase64Chunk and "a.zip.7" UnZipChunk.
            string destFileName = fullpath.Substring(fullpath.LastIndexOf("\\"));
            Regex regexZip = new Regex(@".+\.zip$");
            Regex regexZipBase64 = new Regex(@".+\.zip\.b64$");
            Regex regexZipBase64Chunk = new Regex(@".+\.zip\.b64\.[0-9]+$");
            Regex regexZipChunk = new Regex(@".+\.zip\.[0-9]+$");

            Match matchZip = regexZip.Match(destFileName);
            Match matchZipBase64 = regexZipBase64.Match(destFileName);
            Match matchZipBase64Chunk = regexZipBase64Chunk.Match(destFileName);
            Match matchZipChunk = regexZipChunk.Match(destFileName);

            if (matchZip.Success)
                return UnZipType.UnZip;
            else if (matchZipBase64.Success)
                return UnZipType.UnZipUnBase64;
            else if (matchZipBase64Chunk.Success)
                return UnZipType.UnZipUnBase64Chunk;
            else if (matchZipChunk.Success)
                return UnZipType.UnZipChunk;
            else
                return UnZipType.Invalid;
        }

        private void UnZipUnBase64Chunk(string source, string destination, IAutoloaderThread oAlStatus)
        {
            // Joins the chunk files into one zip in destination, checks every entry path, extracts
            // everything, then deletes the joined zip. The chunk files themselves are not deleted
            // here.
            string sourceCurrent = source;
            this.PostMessageToLogFile(" Start UnZipping " + source, "AutoloaderLib.UnZipUnBase64Chunk");
            sourceCurrent = GetAllBase64Chunk(sourceCurrent, destination);

            // Must run before extraction: a rejected entry throws, so nothing is extracted, and
            // the joined zip remains on disk.
            ValidateZipEntries(sourceCurrent, destination);
            Xceed.Zip.QuickZip.Unzip(sourceCurrent, destination, true, true, true, "*");

            FileInfo fileInfo = new FileInfo(sourceCurrent);
            if (fileInfo.Exists)
            {
                fileInfo.Delete();
            }
            fileInfo = null;
            this.PostMessageToLogFile(" UnZipping " + source + " --> Success ", "AutoloaderLib.UnZipUnBase64Chunk");
        }

        // make sure every entry of the archive resolves inside the destination folder
        private void ValidateZipEntries(string zipFileName, string destination)
        {
            // The trailing separator makes the prefix test exact, so "...\out\" does not prefix
            // "...\outside\a". An empty destination means the current directory.
            string basePath = Path.GetFullPath(destination.Length > 0 ? destination : ".").TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            ZipArchive zip = new ZipArchive(new DiskFile(zipFileName));
            foreach (AbstractFile entry in zip.GetFiles(true))
            {
                // Entry names are resolved against the destination. "bin\a.dll" stays inside it,
                // while "..\a.dll" lands above it and throws IOException.
                string entryPath = Path.GetFullPath(Path.Combine(basePath, entry.FullName.TrimStart('\\', '/')));
                if (!entryPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
                {
                    throw new IOException("Archive entry outside of destination folder: " + entry.FullName);
                }
            }
        }

        // combine all b64 chunked file to [fullpath].zip
        private string GetAllBase64Chunk(string fullpath, string destination)
        {
            string strBase64Chunk = "";
            StringBuilder sbBase64ChunkCount = new StringBuilder();
            string sourceFile = fullpath;
            // From "dir\app.zip.b64.1", the base is "dir\app.zip.b64" and the output is
            // destination + "\app.zip". The first file read is source itself and the next is
            // always base + ".2", so source must be the ".1" chunk, and reading stops at the first
            // missing number.
            string sourceFile2 = fullpath.Substring(0, fullpath.LastIndexOf("."));
            string destFile = sourceFile2.Substring(0, sourceFile2.LastIndexOf("."));
            destFile = destination + destFile.Substring(sourceFile2.LastIndexOf("\\"));

            FileInfo file = new FileInfo(sourceFile);
            FileInfo file2 = new FileInfo(destFile);
            DirectoryInfo dir = new DirectoryInfo(file2.DirectoryName);
            if (!dir.Exists)
            {
                dir.Create();
            }

            // Create truncates any existing file with that name.
            FileStream fsDest = file2.Create();
            int iSourceCounter = 1;
            int iSourceCounterChunked = 1;
            
            while (file.Exists)
            {
                StreamReader sr = new StreamReader(sourceFile);
                sbBase64ChunkCount.Append(sr.ReadToEnd());
                sr.Close();

                // Text is decoded in groups of 59 chunk files. Each group must be valid base64 on
                // its own, so its text length must be a multiple of 4, with padding only at its
                // end.
                if (++iSourceCounterChunked == CHUNK_COUNT)
                {
                    strBase64Chunk = sbBase64ChunkCount.ToString();
                    byte[] byteArray = Convert.FromBase64String(strBase64Chunk);
                    fsDest.Write(byteArray, 0, byteArray.Length);
                    iSourceCounterChunked = 1;
                    strBase64Chunk = null;
                    sbBase64ChunkCount.Remove(0, sbBase64ChunkCount.Length);
                }

                sourceFile = sourceFile2 + "." + (++iSourceCounter);
                file = new FileInfo(sourceFile);    // next b64 chunk
            }

            // The last, partial group is decoded after the loop.
            if (sbBase64ChunkCount.Length > 0)
            {
                strBase64Chunk = sbBase64ChunkCount.ToString();
                byte[] byteArray = Convert.FromBase64String(strBase64Chunk);
                fsDest.Write(byteArray, 0, byteArray.Length);
            }

            fsDest.Flush();
            fsDest.Close();

            //clean-up
            fsDest = null;
            file = null;
            file2 = null;
            dir = null;
            sbBase64ChunkCount = null;

            return destFile;
        }

        private bool GetLocalConfigurators(ArrayList alLocalConfigurators)
        {
            // Reads each configurator with its current version through a join of Configurators and
            // Versions on CurrentVersion = VersionID. Rows with any NULL column are skipped, yet
            // any row read makes the method return true, even when every row was skipped.
            bool bReturn = false;

            OleDbCommand sqlCommand = null;
            OleDbDataReader dataReader = null;
            try
            {
                oleConnection.ConnectionString = this.Connection_String;
                oleConnection.Open();

                string sqlString = "SELECT " +
                                    "Configurators.ConfiguratorID, " +
                                    "Configurators.ConfiguratorName, " +
                                    "Versions.VersionID, " +
                                    "Versions.Version, " +
                                    "Versions.WorkingPath, " +
                                    "Versions.PKVersion " +
                                    "FROM Configurators INNER JOIN Versions " +
                                    "ON Configurators.CurrentVersion = Versions.VersionID";

                sqlCommand = new OleDbCommand(sqlString, oleConnection);
                sqlCommand.CommandType = CommandType.Text;
                dataReader = sqlCommand.ExecuteReader();

                ConfiguratorStruct configStruct;

                while (dataReader.Read())
                {
                    bReturn = true;
                    configStruct = new ConfiguratorStruct();

                    // ConfiguratorID
                    if (!dataReader.IsDBNull(0))
                    {
                        configStruct.ConfiguratorID = dataReader.GetGuid(0);
                    }
                    else
                    {
                        continue;
                    }

                    // ConfiguratorName
                    if (!dataReader.IsDBNull(1))
                    {
                        configStruct.ConfiguratorName = dataReader.GetString(1);
                    }
                    else
                    {
                        continue;
                    }

                    // VersionID
                    if (!dataReader.IsDBNull(2))
                    {
                        configStruct.ConfiguratorVersionID = dataReader.GetGuid(2);
                    }
                    else
                    {
                        continue;
                    }

                    // Version
                    if (!dataReader.IsDBNull(3))
                    {
                        configStruct.ConfiguratorVersion = dataReader.GetInt32(3);
                    }
                    else
                    {
                        continue;
                    }

                    // WorkingPath
                    if (!dataReader.IsDBNull(4))
                    {
                        configStruct.WorkingPath = dataReader.GetString(4);
                    }
                    else
                    {
                        continue;
                    }

                    // PKVersion
                    if (!dataReader.IsDBNull(5))
                    {
                        configStruct.PKVersion = dataReader.GetInt32(5);
                        alLocalConfigurators.Add(configStruct);
                    }
                    else
                    {
                        continue;
                    }
                }

                // Logs when the join returned no rows. The finally block closes the shared
                // connection on every path.
                if (!bReturn)
                {
                    oLogUtil.PostMessage("Failed to get local Configurators list", "AutoloaderLib.GetLocalConfigurators");
                }
            }
            catch (Exception e)
            {
                bReturn = false;
                oLogUtil.PostMessage("Failed to get local Configurators list: " + e.Message, "AutoloaderLib.GetLocalConfigurators");
            }
            finally
            {
                oleConnection.Close();
            }

            return bReturn;
        }

        
        /// <summary>
        /// This method get the Autheticated Ticket from the UpdateServer (Webservice)
        /// </summary>
        /// <param name="ticket">This is an out param that will hold the Xml representation to be returned to caller</param>
        /// <returns></returns>
        private bool GetAutheticationTicket(ref string ticket)
        {
            // Fetches the "username password" ticket text for the current SessionID from
            // UpdateServer; the constructor splits it.
            bool bReturn = true;

            AutoloaderReturnCode eReturn = new AutoloaderReturnCode();
            eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = this.UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = SessionID;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetAuthenticationTicket(ref ticket);
            if (eReturn != AutoloaderReturnCode.Success && ticket == null)
            {
                this.PostMessageToLogFile("Failed to get Authentication Ticket from server " + this.UpdateServer, "AutoloaderLib.GetAutheticationTicket");
                bReturn = false;
            }

            return bReturn;
        }

        /// <summary>
        /// This method gets the autoloader files from the Update server
        /// </summary>
        /// <returns>return the array of strings that holds the status of Autoloader files</returns>
        private bool GetAutoloaderFiles()
        {
            // Rebuilds AutoloaderFiles from the service's list. This call sends no session header.
            bool bReturn = true;
            
            AutoloaderFiles = new ArrayList();

            AutoloaderReturnCode eReturn = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = UpdateServer;
            eReturn = (AutoloaderReturnCode)autoloaderServices.GetListOfAutoloaderFiles(ref arAutoloaderFiles);

            if (eReturn != AutoloaderReturnCode.Success && arAutoloaderFiles == null)
            {

                oLogUtil.PostMessage("Failed to get the list of autloader files from server " + this.UpdateServer, "AutoloaderLib.GetAutoloaderFiles");

                bReturn =  false;
            }

            // Whatever array is present is copied, even when the return code is not Success.
            if (arAutoloaderFiles != null)
            {
                for (int i = 0; i < arAutoloaderFiles.Length; i++)
                {
                    AutoloaderFiles.Add(arAutoloaderFiles[i]);
                }
            }

            return bReturn;

        }

        private bool GetDotNetFrameworkVersion(ref float remoteVersion, ref string basePath, ref string fileName, ref long fileSize, ref int totalChunks)
        {
            // The remote framework version, installer base path, file name, size and chunk count
            // all come back by ref from one service call.
            if (!IsSessionIdValid())
                return false;

            AutoloaderReturnCode autoloaderEnum = AutoloaderReturnCode.SystemClosed;

            sAutoloader.AutoloaderServices autoloaderServices = new sAutoloader.AutoloaderServices();
            autoloaderServices.Url = this.UpdateServer;
            autoloaderServices.ZALDETIASoapHeaderValue = new sAutoloader.ZALDETIASoapHeader();
            autoloaderServices.ZALDETIASoapHeaderValue.SessionID = this.SessionID;
            autoloaderEnum = (AutoloaderReturnCode)autoloaderServices.GetDotNetFrameworkVersion(ref remoteVersion, ref basePath, ref fileName, ref fileSize, ref totalChunks);

            if (autoloaderEnum != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get the latest .NET Framework version remotely", "AutoloaderLib.GetDotNetFrameworkVersion");
                return false;
            }

            return true;
        }
        private bool GetLocalDotNetFrameworkVersion(ref ArrayList dotnetInstalledVersions)
        {
            // Lists installed framework versions as floats, parsed from the folder names in the
            // Windows Microsoft.NET\Framework folder.
            try
            {
                //Get the Windows Directory
                string PATH_TO_DOTNET = System.Environment.SystemDirectory.ToString();
                // The Windows folder is taken as the parent of the system folder, e.g.
                // "...\Windows\system32" gives "...\Windows".
                PATH_TO_DOTNET = PATH_TO_DOTNET.Substring(0, PATH_TO_DOTNET.LastIndexOf("\\"));

                // Path to the location where the .NET Framework Directories are stored
                PATH_TO_DOTNET += @"\Microsoft.NET\Framework\";

                // Open the directory
                DirectoryInfo dirInfo = new DirectoryInfo(PATH_TO_DOTNET);

                // Get all Version Directories
                foreach (DirectoryInfo dotnetVerDir in dirInfo.GetDirectories("v*"))
                {
                    string dotnetVerDirName = dotnetVerDir.Name;
                    string afterFirstDot = "";
                    int firstDot = -1;
                    string firstNumber = "";
                    int secondDot = -1;
                    string secondNumber = "";

                    // For example, "v4.0.30319" gives "4" and "0", parsed as 4.0, and "v1.1.4322"
                    // gives 1.1. A folder name without a dot is skipped, and parse failures are
                    // ignored.
                    dotnetVerDirName = dotnetVerDirName.Remove(0, 1); // remove the 'v' so we are left with 1.1.2222.2222
                    firstDot = dotnetVerDirName.IndexOf(".");
                    if (firstDot != -1)
                    {
                        firstNumber = dotnetVerDirName.Substring(0, firstDot);
                        afterFirstDot = dotnetVerDirName.Substring(firstDot + 1, dotnetVerDirName.Length - firstDot - 1);

                        secondDot = afterFirstDot.IndexOf(".");
                        if (secondDot != -1)
                        {
                            secondNumber = afterFirstDot.Substring(0, secondDot);
                        }

                        // Convert the Version Number to a Float
                        try
                        {
                            string tempDotnetFrameworkVersion = firstNumber + "." + secondNumber;
                            float dotnetVersion = float.Parse(tempDotnetFrameworkVersion);
                            dotnetInstalledVersions.Add(dotnetVersion);
                        }
                        catch { }
                    }
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }
        private bool GetUserPermissionList(string userID, UpdatePermissionType PermissionType, out int UserPermissionList)
        {
            // Reports permission 1 and success for every user and permission type.
            UserPermissionList = 1;
            return true;
        }

        private string GenerateHashValue(string FileName)
        {
            // Returns the file's MD5 as 32 lowercase hex characters. The whole file is loaded into
            // memory first; for manifest entries that is bounded by MAX_SIZE.
            FileInfo fInfo = new FileInfo(FileName);
            FileStream fPermission = fInfo.OpenRead();
            byte[] buffer = new byte[fPermission.Length];
            fPermission.Read(buffer, 0, (int)fPermission.Length);
            fPermission.Close();

            MD5 md5 = new MD5CryptoServiceProvider();
            byte[] bs = md5.ComputeHash(buffer);
            StringBuilder sb = new StringBuilder(bs.Length);
            for (int i = 0; i < bs.Length; i++)
            {
                // "x2" keeps leading zeros, so byte 0x0A becomes "0a".
                sb.Append(bs[i].ToString("x2"));
            }
            return sb.ToString();
        }
        #endregion


    }
}
