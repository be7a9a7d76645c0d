/*
 * Keeps an autoloader's local database and its server in step, and builds its XML manifest. Config
 * parsing, either from a plain file or from decrypted and merged config files, sets UpdateServer
 * and ConfiguratorID and then initialises the data access module. The server calls share that
 * module, UpdateServer and SessionID; most create the module on demand and check the session
 * first, returning false or nothing when the session is invalid. Local reads and writes of the
 * MachineID, ZipVersions, Versions and Configurators tables go through DBFactory with the provider
 * type and connection string. They either update filled DataSets through a command builder or run
 * parameterised commands directly.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Collections;
using System.Xml;
using System.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Reflection;
using ZALDETIA.Autoloader;
using System.Management;


using Microsoft.Win32;
using Ionic.Zip;
using Ionic.Zlib;
using System.Globalization;


#endregion Using Directives
namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        #region private methods

        /// <summary>
        /// Builds the manifest in memory and returns it as text. The root AutoloaderManifest holds
        /// SkipAutoloaderNextLogin, DateCreated, RootDirectory, UpdateServer, ConfiguratorID and an
        /// empty AutoloaderUpdates child. No XML declaration is written, because WriteStartDocument
        /// is never called.
        /// </summary>
        private string CreateManifestForAutoloaderUpdates()
        {
            // Stays empty only if the writer throws before the bytes are read back.
            string ManifestString = string.Empty;
            using (MemoryStream objMem = new MemoryStream())
            {
                // The ASCII encoding here must match the ASCII decoding below, or the returned
                // text would not match the written bytes.
                using (XmlTextWriter writer = new XmlTextWriter(objMem, System.Text.Encoding.ASCII))
                {
                    writer.Formatting = Formatting.Indented;
                    writer.WriteStartElement("AutoloaderManifest");
                    // bool.ToString gives "False" with a capital letter, so readers of this
                    // element must compare without regard to case or expect that exact form.
                    writer.WriteElementString("SkipAutoloaderNextLogin", false.ToString());
                    // The date text follows the current culture's format, so it parses back
                    // reliably only under the same culture.
                    writer.WriteElementString("DateCreated", DateTime.Now.ToString());
                    writer.WriteElementString("RootDirectory", RootDirectory);
                    writer.WriteElementString("UpdateServer", UpdateServer);
                    writer.WriteElementString("ConfiguratorID", ConfiguratorID.ToString());
                    writer.WriteStartElement("AutoloaderUpdates");
                    // AutoloaderUpdates is closed straight away, so it carries only this attribute
                    // and no children.
                    writer.WriteAttributeString("status", "open");
                    writer.WriteEndElement();
                    writer.WriteEndElement();
                    // The writer buffers its output, so without this Flush the memory stream could
                    // be short or empty when it is read below.
                    writer.Flush();

                    // Writing leaves the position at the end, and reading from there would copy
                    // nothing into the array.
                    objMem.Seek(0, System.IO.SeekOrigin.Begin);
                    byte[] bytes = new Byte[(int)objMem.Length];
                    // A single Read is enough for a MemoryStream, which returns all requested
                    // bytes that it holds.
                    objMem.Read(bytes, 0, (int)objMem.Length);
                    ManifestString = System.Text.Encoding.ASCII.GetString(bytes);
                }
            }
            return ManifestString;
        }
        #endregion private methods

        #region public methods
        /// <summary>
        /// Fills ApplicationName through the ref parameter and returns true only when the server
        /// returns Success. When the session is invalid it returns false, leaves the name untouched
        /// and logs nothing. Any other server result is logged together with the server address.
        /// </summary>
        public bool GetApplicationName(ref string ApplicationName, Guid applicationID)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            if (!IsSessionIdValid())
            {
                return false;

            }
            AutoloaderReturnCode oRC;
            oRC = m_oDataAccessModule.GetApplicationName(ref ApplicationName, applicationID, UpdateServer, SessionID);

            if (oRC == AutoloaderReturnCode.Success)
                return true;
            else
                oLogUtil.PostMessage("Failed to get application name from server " + UpdateServer,"AutoloaderLib.GetMostRecentConfiguratorVer");

            return false;
            
        }

        public void PostMessageToLogFile(string errorDescription, string errorSource)
        {
            oLogUtil.PostMessage(errorDescription, errorSource);
        }

        /// <summary>
        /// Applies the five-argument overload to each table in db.alTables, passing the database's
        /// name and path with each table's name and NewVersion. An empty table list changes
        /// nothing.
        /// </summary>
        public void UpdateLocalDBTableVersion(DBStruct db)
        {
            foreach (DBTable dt in db.alTables)
            {
                UpdateLocalDBTableVersion(db.DBName, db.DBPath, dt.TableName, dt.NewVersion, db);
            }
        }

        /// <summary>
        /// Returns true when the size of any listed file cannot be read, and stops at the first
        /// such file. A null or empty list returns false, so true here means a problem was found.
        /// </summary>
        [Obsolete]
        public bool ValidateDBIntegrationPatch(ArrayList alPatchXmls)
        {
            bool isPatchCorrupt = false;
            if (alPatchXmls != null && alPatchXmls.Count > 0)
            {
                // The size itself is discarded; only the success flag of GetFileSize counts.
                int sFileSize = 0;
                string patchFile = "";
                for (int i = 0; i < alPatchXmls.Count; i++)
                {
                    patchFile = alPatchXmls[i].ToString();
                    bool breturn = GetFileSize(ref sFileSize, patchFile);
                    if (!breturn)
                    {
                        isPatchCorrupt = true;
                        break;
                    }
                }
            }
            return isPatchCorrupt;
        }

        /// <summary>
        /// Reads the version list for one GUID record and collects the patch files needed to move
        /// from currentVersion up to tableVersion. latestVersion is passed by ref and only ever
        /// raised, so the caller's starting value acts as a floor. It returns false when the list
        /// can't be fetched or nothing is newer. It returns true in every other case, including
        /// when currentVersion is -1, where no patch list is built.
        /// </summary>
        [Obsolete]
        public bool GuidTableVersion(string FilePath, string FileName, Guid GuidRecord, ref ArrayList GuidFileList, int currentVersion, int tableVersion, ref bool CompleteGuidRequired, ref int latestVersion)
        {
            List<int> lGuidPatchVersions = new List<int>();
            // With FileName "T", this produces "T_<guid>.xml", for example.
            string sGuidFileName = FileName + "_" + GuidRecord.ToString() + ".xml";

            // Plain string concatenation, so any separator between the base path and FilePath has
            // to come from the values themselves.
            FilePath = BRABEREN_BASE_PATH + FilePath;
            sGuidFileName = Path.Combine(FilePath, sGuidFileName);
            XmlDocument xmlGuidPatchInfo = new XmlDocument();
            
            if (!GetGuidUpdateXML(sGuidFileName, ref xmlGuidPatchInfo))
                return false;

            int sTmpGuidValue;
            foreach (XmlNode node in xmlGuidPatchInfo.DocumentElement.ChildNodes)
            {
                // Each child node needs a numeric ID attribute; a node without one makes int.Parse
                // or the attribute lookup throw to the caller.
                sTmpGuidValue = int.Parse(node.Attributes["ID"].Value);
                lGuidPatchVersions.Add(sTmpGuidValue);
                if (sTmpGuidValue > latestVersion)
                    latestVersion = sTmpGuidValue;
            }

            // This also catches the case where the caller's starting latestVersion already equals
            // currentVersion and no ID is higher.
            if (latestVersion == currentVersion)
                return false;

            // -1 returns before any patch names are added, so GuidFileList and
            // CompleteGuidRequired stay as the caller passed them.
            if (currentVersion == -1)
                return true;

            string sGuidPatchFile;
            // Worked example: current 2, tableVersion 5 and IDs {3,5}. j runs from 2 to 4 and
            // tests 3, 4 and 5, so only the patches for 3 and 5 are added.
            for (int j = currentVersion; j < tableVersion; j++)
            {

                if (lGuidPatchVersions.Contains(j + 1))
                {
                    // Patch names put the version between the file name and the GUID, for example
                    // "T_3_<guid>.xml". Unlike the version list, they are placed under
                    // DB_INTEGRATION_PATH.
                    sGuidPatchFile = FileName + "_" + (j + 1) + "_" + GuidRecord.ToString() + ".xml";
                    sGuidPatchFile = Path.Combine(DB_INTEGRATION_PATH, sGuidPatchFile);
                    GuidFileList.Add(sGuidPatchFile);
                }
            }

            // Every entry in GuidFileList is checked, including any the caller added before this
            // call, because the list is only ever appended to.
            CompleteGuidRequired = ValidateDBIntegrationPatch(GuidFileList);

            return true;
        }

        /// <summary>
        /// Fetches a file from the update server as base64 text, decodes it and loads it as XML
        /// into returnDocument. An invalid session or a null or empty reply returns false and
        /// leaves returnDocument as it was. Bad base64 or malformed XML throws to the caller.
        /// </summary>
        [Obsolete]
        public bool GetGuidUpdateXML(string fileName, ref XmlDocument returnDocument)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            if (!IsSessionIdValid())
            {
                return false;

            }
            string contentXML = "";
            contentXML = m_oDataAccessModule.GetFile(fileName, UpdateServer, SessionID);

            if (contentXML == null || contentXML == "")
            {
                return false;
            }

            byte[] base64ReturnByte = Convert.FromBase64String(contentXML);
            ASCIIEncoding ascReturn = new ASCIIEncoding();
            // ASCII decoding turns any byte above 127 into '?', so the content is expected to be
            // plain ASCII.
            contentXML = ascReturn.GetString(base64ReturnByte);
            returnDocument = new XmlDocument();
            returnDocument.LoadXml(contentXML);
            
            return true;
        }

        /// <summary>
        /// Returns the IDs of the clients linked to the current user. When UserID is the empty
        /// GUID, it first authenticates with the stored user name and password. That call can
        /// update SessionID and sets UserID, so later calls skip this step. A failed sign-in
        /// returns an empty list.
        /// </summary>
        public List<Guid> GetUserClients()
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            List<Guid> lClients = new List<Guid>();
            // The Guid constructor throws if UserID is null or is not in GUID format.
            Guid uID = new Guid(UserID);
            if (uID == Guid.Empty)
            {
                DateTime expiration;
                // The expiration value is received but not used.
                bool bret = m_oDataAccessModule.AuthenticateUserSimple(sUsername, sPassword, ref uID, ref SessionID, WebAuthenticationKey, out expiration);
                if (bret == false)
                    return lClients;

                UserID = uID.ToString();
            }

            string returnClientsXML = "";

            // The return value of GetClients is ignored; only the XML it fills decides the result,
            // and an empty string yields an empty list.
            m_oDataAccessModule.GetClients(uID, ref returnClientsXML);
            if (returnClientsXML.Length > 0)
            {
                string strGuid;
                XmlDocument xmlClients = new XmlDocument();
                xmlClients.LoadXml(returnClientsXML);

                foreach (XmlNode node in xmlClients.DocumentElement.ChildNodes)
                {
                    // Each child node must have an "id" attribute holding a GUID, or this loop
                    // throws.
                    strGuid = node.Attributes["id"].Value;
                    lClients.Add(new Guid(strGuid));
                }
            }
            return lClients;
        }

        /// <summary>
        /// Joins the client IDs with commas and no trailing comma; for two clients A and B it
        /// returns "A,B". Any exception is swallowed, so a failure in GetUserClients returns an
        /// empty string.
        /// </summary>
        public string GetUserClientsList()
        {
            string sClientGuids = string.Empty;
            try
            {
                List<Guid> lClients = new List<Guid>();
                lClients = GetUserClients();
                for (int j = 0; j < lClients.Count; j++)
                {
                    // Only the last ID is added without a comma, so a single client yields just
                    // its GUID.
                    if (j == lClients.Count - 1)
                    {
                        sClientGuids += lClients[j].ToString();
                    }
                    else
                    {
                        sClientGuids += lClients[j].ToString() + ",";
                    }
                }
            }
            catch
            {
            }

            return sClientGuids;
        }

        /// <summary>
        /// Uses the encrypted parse when NewConfigFileExist reports a new config file, and the
        /// plain parse otherwise. The choice is reported back through newConfigFile. The current
        /// culture name picks the Localizations subfolder.
        /// </summary>
        public void ParseConfigFile(string configFileDirectory, ref bool newConfigFile)
        {
            newConfigFile = NewConfigFileExist(configFileDirectory);
            if (newConfigFile)
                ParseEncryptedConfigFile(configFileDirectory, CultureInfo.CurrentCulture.Name);
            else
                ParseConfigFile(configFileDirectory);
        }

        /// <summary>
        /// Loads the single plain config file, sends its root element to ProcessTree, then sets the
        /// update server, the configurator ID and the excluded directories. InitDataAccessModule
        /// runs last, after those values are set.
        /// </summary>
        public void ParseConfigFile(string configFileDirectory)
        {
            // The directory and file name are joined by concatenation, so the directory string
            // must already end with a separator unless AutoloaderConfig starts with one.
            string config = configFileDirectory + AutoloaderConfig;
            XmlTextReader reader = new XmlTextReader(config);
            reader.WhitespaceHandling = WhitespaceHandling.None;

            XmlDocument autoloaderConfigFile = new XmlDocument();
            autoloaderConfigFile.Load(reader);
            ProcessTree(autoloaderConfigFile.DocumentElement);
            ParseTerminalServicePathsConfig();

            //Setup update servers
            UpdateServer = RemoteServer1 + AutoloaderService;
            // The Guid constructor throws if CONFIGURATOR_ID is not in GUID format, and in that
            // case InitDataAccessModule below never runs.
            ConfiguratorID = new Guid(CONFIGURATOR_ID);

            //Exclude the following files/folders from the manifest files for the local machine
            if (!m_lstExcludedLocalManifestDirectories.Contains(@"Configurators\PP\Images"))
            {
                // The Contains check stops a second parse from adding the same entry twice. Only
                // this plain path adds this exclusion; ParseEncryptedConfigFile does not.
                m_lstExcludedLocalManifestDirectories.Add(@"Configurators\PP\Images");
            }
            InitDataAccessModule();
        }

        /// <summary>
        /// Collects encrypted Autoloader config files from the folder and its culture subfolder,
        /// along with plain AutoloaderIP files. BaseCampAutoloaderIP files are appended after the
        /// plain AutoloaderIP files. DecryptAndUpdateIP merges all of these into one XML string,
        /// which then goes through the same ProcessTree steps as the plain path. When
        /// m_bUseMachineIDForCustomDBUpdates is set, the machine ID is read last through GetMID,
        /// which may write to the local MachineID table.
        /// </summary>
        public void ParseEncryptedConfigFile(string configFileDirectory, string currentCultureName)
        {
            DirectoryInfo dir = new DirectoryInfo(configFileDirectory);
            // For culture "en-US" this is the folder <configFileDirectory>/Localizations/en-US.
            DirectoryInfo localeDir = new DirectoryInfo(configFileDirectory + "/Localizations/" + currentCultureName);
            FileInfo[] encFiles = dir.GetFiles("*.config.enc");
            FileInfo[] configFiles = dir.GetFiles("*.config");
            // Stays null when the culture folder is missing; the check before AddRange below
            // relies on that.
            FileInfo[] localEncFiles = null;
            if (localeDir.Exists)
            {
                localEncFiles = localeDir.GetFiles("*.config.enc");
            }
            Encryption dec = new Encryption();
            // Of all the GetOrderedConfigFiles calls, only the one for the localized encrypted
            // files passes true as the last argument.
            List<FileInfo> coll = Encryption.GetOrderedConfigFiles(configFiles, "AutoloaderIP", ".config", false);

            List<FileInfo> configCoverride = Encryption.GetOrderedConfigFiles(configFiles, "BaseCampAutoloaderIP", ".config", false);

            if (configCoverride.Count > 0)
            {
                PostMessageToLogFile("BaseCampAutoloaderIP.config file is being used as override file.", "AutoloaderLig.ParseEncryptedConfigFile");
            }
            // The override files come after the base AutoloaderIP files in the list given to
            // DecryptAndUpdateIP.
            coll.AddRange(configCoverride);

            List<FileInfo> collEnc = Encryption.GetOrderedConfigFiles(encFiles, "Autoloader", ".config.enc", false);
            if (localEncFiles != null && localEncFiles.Length > 0)
            {
                // Localized encrypted files are appended after the base encrypted ones.
                collEnc.AddRange(Encryption.GetOrderedConfigFiles(localEncFiles, "Autoloader", ".config.enc", true));
            }

            string strDecAutoloader = dec.DecryptAndUpdateIP(collEnc, coll);

            XmlDocument autoloaderConfigFile = new XmlDocument();
            autoloaderConfigFile.LoadXml(strDecAutoloader);
            ProcessTree(autoloaderConfigFile.DocumentElement);
            ParseTerminalServicePathsConfig();

            //Setup update servers
            UpdateServer = RemoteServer1 + AutoloaderService;
            ConfiguratorID = new Guid(CONFIGURATOR_ID);

            InitDataAccessModule();

            if (m_bUseMachineIDForCustomDBUpdates)
            {
                m_sMachineID = this.GetMID().ToString();
            }
        }

        /// <summary>
        /// Encoding.Default uses the system code page, so text round-trips only when DecompressData
        /// runs with the same default encoding. Characters that code page can't hold are lost.
        /// </summary>
        private string CompressData(string CurrentData)
        {
            byte[] bytes = System.Text.Encoding.Default.GetBytes(CurrentData);
            return CompressData(bytes);
        }

        /// <summary>
        /// Applies raw deflate compression with Ionic.Zlib and base64 to the result, so the output
        /// can be stored as text.
        /// </summary>
        private string CompressData(byte[] CurrentData)
        {
            byte[] compressedData = DeflateStream.CompressBuffer(CurrentData);
            return Convert.ToBase64String(compressedData);
        }

        /// <summary>
        /// Reverses CompressData: it decodes the base64, inflates the bytes and decodes them with
        /// the default encoding. Input that is not valid base64 throws.
        /// </summary>
        private string DecompressData(string CurrentData)
        {
            byte[] decodedInfo = Convert.FromBase64String(CurrentData);
            return DecompressData(decodedInfo);
        }

        private string DecompressData(byte[] CurrentData)
        {
            byte[] uncompressedData = DeflateStream.UncompressBuffer(CurrentData);
            return System.Text.Encoding.Default.GetString(uncompressedData);
        }

        /// <summary>
        /// Writes a new archive at destination that holds only the source file. Zip64 is used only
        /// when the size requires it, and a password is set only when one is given.
        /// </summary>
        public void Zip(string source, string destination, string password)
        {
            using (ZipFile zipFile = new ZipFile())
            {
                zipFile.UseZip64WhenSaving = Zip64Option.AsNecessary;
                if (password != null && password.Length > 0)
                    zipFile.Password = password;
                zipFile.AddFile(source);
                zipFile.Save(destination);
            }
        }

        /// <summary>
        /// Zip decompress
        /// </summary>
        /// <param name="source">File to be unzipped</param>
        /// <param name="destination">Directory where file is unzipped</param>
        public bool UnZip(string source, string destination, IAutoloaderThread oAlStatus)
        {
            // Result is false when the source is missing, when its name maps to no known
            // UnZipType, or when the chosen extractor throws; each case is logged. The type is
            // decided from the file name alone, and only the base64 chunk variant receives
            // oAlStatus.
            bool Result = true;

            FileInfo objFileInfo = new FileInfo(source);
            if (!objFileInfo.Exists)
            {
                objFileInfo = null;
                PostMessageToLogFile(" UnZipping " + source + " --> Does Not Exist! ", "AutoloaderLib.Unzip");
                return false;
            }

            objFileInfo = null;
            UnZipType Type = ValidateUnZipFileName(source);

            try
            {
                switch (Type)
                {
                    case UnZipType.UnZipUnBase64Chunk:
                        UnZipUnBase64Chunk(source, destination, oAlStatus);
                        break;
                    case UnZipType.UnZip:
                        UnzipFiles(source, destination);
                        break;
                    case UnZipType.UnZipChunk:
                        UnZipChunk(source, destination);
                        break;
                    default:
                        Result = false;
                        PostMessageToLogFile(String.Format("Invalid File Name ({0})!", source), "AutoloaderLib.Unzip");
                        break;
                }
            }

            catch (Exception err)
            {
                Result = false;
                PostMessageToLogFile("UnZipping --> Fail!", "AutoloaderLib.Unzip");
                PostMessageToLogFile(err.Message, "AutoloaderLib.Unzip");
            }

            return Result;
        }

        /// <summary>
        /// Returns this machine's ID from the first row of MachineID, creating the row when the
        /// table is empty. When the HasMachineCheckFile column exists but the
        /// RootDirectory\&lt;id&gt;.donotcopy file is missing, the row is rewritten. If the flag
        /// was already set, a new GUID replaces the stored ID; otherwise the ID is kept. Either way
        /// the flag is set to 1 and the check file is created.
        /// </summary>
        public Guid GetMID()
        {
            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            Guid output;

            String sqlString = "Select * from MachineID";
            DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

            oCommand.CommandType = CommandType.Text;


            DbDataAdapter dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
            DataSet recordSet = new System.Data.DataSet();
            // The command builder is never referenced again, but creating it gives the adapter the
            // insert and update commands that dataAdapter.Update needs.
            DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, dataAdapter);

            // AddWithKey loads the primary key, which the command builder needs in order to
            // generate the update statement.
            dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            dataAdapter.Fill(recordSet, "MachineID");

            if (recordSet.Tables[0].Rows.Count > 0)
            {
                // The ID is read from the first column and cast directly, so that column must hold
                // a Guid.
                output = (Guid)(recordSet.Tables[0].Rows[0][0]);
                bool bHasMachineCheckFile = false;
                bool bHasMachineCheckField = false;
                try
                {
                    // The row indexer throws when the column is absent. The catch leaves
                    // bHasMachineCheckField false, so older tables skip the check-file logic
                    // altogether.
                    bHasMachineCheckFile = (recordSet.Tables[0].Rows[0]["HasMachineCheckFile"] != System.DBNull.Value);
                    bHasMachineCheckField = true;
                }
                catch { }

                if (bHasMachineCheckField && !CheckMIDMachineCheckFile(output))
                {
                    if (bHasMachineCheckFile)
                    {
                        // A set flag with no file on disk replaces the stored ID with a new GUID;
                        // a null flag keeps the existing ID.
                        output = System.Guid.NewGuid();
                    }

                    recordSet.Tables[0].Rows[0][0] = output;
                    recordSet.Tables[0].Rows[0]["HasMachineCheckFile"] = 1;
                    dataAdapter.Update(recordSet, "MachineID");
                    CreateMIDMachineCheckFile(output);
                }
            }
            else
            {
                DataRow oRow = recordSet.Tables[0].NewRow();

                output = System.Guid.NewGuid();
                oRow[0] = output;
                // If the HasMachineCheckFile column is missing, the assignment throws before the
                // file is created, so the row is saved without a check file.
                try
                {
                    oRow["HasMachineCheckFile"] = 1;
                    CreateMIDMachineCheckFile(output);
                }
                catch
                {
                    //HasMachineCheckField not exist
                }

                recordSet.Tables[0].Rows.Add(oRow);
                dataAdapter.Update(recordSet, "MachineID");
            }

            oConnection.Close();

            return output;
        }

        /// <summary>
        /// Passes false, so the file name is stored exactly as given.
        /// </summary>
        public void UpdateZipFileEntry(ZipFileStruct file)
        {
            UpdateZipFileEntry(file, false);
        }
        /// <summary>
        /// Inserts or updates the ZipVersions row for a file name, setting its Version. With
        /// HandleManualFile the text after the last '.' is dropped, so "data.zip.tmp" is stored as
        /// "data.zip". A name without a '.' makes Substring throw, because LastIndexOf returns -1.
        /// </summary>
        public void UpdateZipFileEntry(ZipFileStruct file, bool HandleManualFile)
        {
            bool isExist = false;

            DataRow updaterow;
            DbConnection FileConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            FileConnection.Open();
            string fileName = file.FileName;
            if (HandleManualFile) fileName = fileName.Substring(0, fileName.LastIndexOf('.'));

            // "?" is a positional placeholder, filled by the single parameter added below.
            string sqlString = "Select * from ZipVersions where filename = ?";
            DbCommand command = DBFactory.GetCommand(m_eDataProviderType, sqlString, FileConnection);
            DbParameter paramFileName = DBFactory.GetParameter(m_eDataProviderType);
            paramFileName.DbType = DbType.String;
            paramFileName.Value = fileName;
            command.Parameters.Add(paramFileName);

            DbDataAdapter zipDataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, command);
            DataSet zipRecordSet = new System.Data.DataSet();
            DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, zipDataAdapter);
            zipDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            zipDataAdapter.Fill(zipRecordSet, "ZipVersions");

            if (zipRecordSet.Tables[0].Rows.Count > 0)
            {
                isExist = true;
                updaterow = zipRecordSet.Tables[0].Rows[0];
            }
            else
            {
                updaterow = zipRecordSet.Tables[0].NewRow();
                // New rows get max(id)+1 from a separate connection, or 0 when the table is empty.
                updaterow["ID"] = GetNextZipVersionKey();
                isExist = false;
            }

            updaterow["FileName"] = fileName;
            updaterow["Version"] = file.Version;

            if (!isExist)
                zipRecordSet.Tables[0].Rows.Add(updaterow);

            zipDataAdapter.Update(zipRecordSet, "ZipVersions");

            FileConnection.Close();
        }

        /// <summary>
        /// Returns one more than the largest id in zipversions, so a maximum of 7 gives 8. An empty
        /// table or a NULL maximum leaves the result at 0.
        /// </summary>
        public int GetNextZipVersionKey()
        {
            int iVersionKey = 0;
            DbConnection zipVersionConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            zipVersionConnection.Open();
            DbCommand oDBCmd = DBFactory.GetCommand(m_eDataProviderType, "select max(id) from zipversions", zipVersionConnection);
            DbDataReader oDBReader = oDBCmd.ExecuteReader();
            while (oDBReader.Read())
            {
                if (!oDBReader.IsDBNull(0))
                    iVersionKey = Convert.ToInt32(oDBReader[0]) + 1;
            }
            oDBReader.Close();
            zipVersionConnection.Close();
            return iVersionKey;
        }
        /// <summary>
        /// Open MachineID and set last native iamges information
        /// </summary>
        public void GetLocalNativeImagesInfo(out string LastNativeImagesApplicationVersion, out int LastNativeImagesPKVersion)
        {
            // These defaults are what the caller receives when the table has no rows or a column
            // is null.
            LastNativeImagesApplicationVersion = string.Empty;
            LastNativeImagesPKVersion = 0;

            using (DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
            {
                oConnection.Open();

                String sqlString = "SELECT * FROM MachineID";
                DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

                oCommand.CommandType = CommandType.Text;

                DbDataAdapter dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
                DataSet recordSet = new System.Data.DataSet();
                DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, dataAdapter);

                dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                dataAdapter.Fill(recordSet, "MachineID");

                if (recordSet.Tables[0].Rows.Count > 0)
                {
                    // Columns are read by position 4 and 5 of "SELECT *", so this depends on the
                    // table's column order. The casts throw if those columns are not string and
                    // int.
                    if (recordSet.Tables[0].Rows[0][4] != System.DBNull.Value)
                        LastNativeImagesApplicationVersion = (string)recordSet.Tables[0].Rows[0][4];
                    if (recordSet.Tables[0].Rows[0][5] != System.DBNull.Value)
                        LastNativeImagesPKVersion = (int)recordSet.Tables[0].Rows[0][5];
                }
            }
        }

        /// <summary>
        /// Open MachineID and set last native iamges information
        /// </summary>
        public void UpdateLocalNativeImagesInfo(string CurrentAppVersion, int CurrentPKVersion)
        {
            using (DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
            {
                oConnection.Open();

                // The statement has no WHERE clause, so it updates every row in MachineID.
                String sqlString = "UPDATE MachineID SET NativeImagesLastApplicationVersion = ?, NativeImagesLastPKVersion = ?";
                DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);
                DbParameter paramAppVer = DBFactory.GetParameter(m_eDataProviderType);
                paramAppVer.DbType = DbType.String;
                paramAppVer.Value = CurrentAppVersion;
                // Positional "?" parameters bind in the order they are added, so the version
                // string must be added before the PK version.
                oCommand.Parameters.Add(paramAppVer);
                DbParameter paramPKVer = DBFactory.GetParameter(m_eDataProviderType);
                paramPKVer.DbType = DbType.Int32;
                paramPKVer.Value = CurrentPKVersion;
                oCommand.Parameters.Add(paramPKVer);

                oCommand.CommandType = CommandType.Text;

                oCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Returns the largest non-null value in column 4 of Versions, or 0 when there are no rows.
        /// For values 3, null and 7 it returns 7.
        /// </summary>
        public int GetLatestPKVersion()
        {
            int returnVersion = 0;
            using (DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
            {
                oConnection.Open();

                string sqlString = "Select * from Versions";

                DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

                oCommand.CommandType = CommandType.Text;
                DbDataAdapter datatAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
                DataSet recordSet = new System.Data.DataSet();
                DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, datatAdapter);

                datatAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                datatAdapter.Fill(recordSet, "Versions");

                for (int i = 0; i < recordSet.Tables[0].Rows.Count; i++)
                {
                    // Column 4 is read by position and cast to int, so its type and place in the
                    // table matter.
                    if (recordSet.Tables[0].Rows[i][4] != System.DBNull.Value && (int)recordSet.Tables[0].Rows[i][4] > returnVersion)
                        returnVersion = (int)recordSet.Tables[0].Rows[i][4];
                }
            }
            return returnVersion;
        }

        private bool CheckMIDMachineCheckFile(Guid machineID)
        {
            // The marker file name is the machine ID followed by ".donotcopy", placed directly
            // under RootDirectory.
            return File.Exists(RootDirectory + @"\" + machineID + ".donotcopy");
        }

        /// <summary>
        /// Creates the marker file empty if it is missing and marks it hidden. The Hidden attribute
        /// is set on every call, even for a file that already exists.
        /// </summary>
        private void CreateMIDMachineCheckFile(Guid machineID)
        {
            FileInfo cpFile = new FileInfo(RootDirectory + @"\" + machineID + ".donotcopy");
            if (!cpFile.Exists)
            {
                // The stream from Create is closed at once, so the file is not left open; Refresh
                // reloads the attributes of the newly created file.
                cpFile.Create().Close();
                cpFile.Refresh();
            }
            cpFile.Attributes = cpFile.Attributes | FileAttributes.Hidden;
        }


        /// <summary>
        /// Picks the drive letters for machine information. OSDrive starts as the first two
        /// characters of the running assembly's folder, and WinDrive comes from the Windows
        /// directory. If both match and RootDirectory is on another drive, that drive is used
        /// instead: assembly C:\App, Windows C:\Windows and root E:\Data give "E:". If reading the
        /// OS info throws, WinDrive falls back to "C:" and OSDrive stays as computed.
        /// </summary>
        public clsMachineInfo GetMachineInformation()
        {
            int RootDriveLength = 2;

            string OSDrive = System.IO.Path.GetDirectoryName(
                                        Assembly.GetExecutingAssembly().Location).Substring(
                                            0, RootDriveLength);

            string WinDrive = "";
            clsMachineInfo store;
            try
            {
                store = new clsMachineInfo();
                store.GetOperatingSystemInfo();

                WinDrive = store.WindowsDirectory.Substring(0, RootDriveLength);

                if (OSDrive == WinDrive)
                {
                    if (!string.IsNullOrEmpty(RootDirectory) && RootDirectory.Length > RootDriveLength)
                    {
                        string sRootDir = RootDirectory.Substring(0, RootDriveLength);
                        if (sRootDir != OSDrive)
                        {
                            OSDrive = sRootDir;
                        }
                    }
                }
            }
            catch
            {
                //default it to "C:"
                WinDrive = "C:";
            }

            clsMachineInfo store2 = new clsMachineInfo(OSDrive, WinDrive);

            store2.GetMachineInformation();

            return store2;
        }

        /// <summary>
        /// Sends machine details to the server; failures are logged and never thrown. The session
        /// check reads the stored session state, but the call itself sends the sessionID argument.
        /// IsInternalUser is set from IsUserInternal whatever the server returned.
        /// </summary>
        public void SendMachineInformation(string sessionID, Guid userID, Guid machineID, string machineName, string machineInfo, string internalIPAddress)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            try
            {
                if (!IsSessionIdValid())
                {
                    return;
                }

                AutoloaderReturnCode oRC;
                oRC = m_oDataAccessModule.AddMachineInfo(userID, machineID, machineName, machineInfo, UpdateServer, sessionID, internalIPAddress);
                m_oDataAccessModule.IsInternalUser = IsUserInternal(userID);

                if (oRC != AutoloaderReturnCode.Success)
                    PostMessageToLogFile("Failed to send machine information to the server!", "AutoloaderLib.SendMachineInformation");
            }
            catch (Exception exp)
            {
                PostMessageToLogFile(exp.Message, "AutoloaderLib.SendMachineInformation");
            }
        }

        /// <summary>
        /// Reports download status to the server in the same way as SendMachineInformation: an
        /// invalid session returns silently, and a failure or exception is only logged.
        /// </summary>
        public void SendDownloadInformation(string sessionID, Guid userID, Guid machineID, int autoloaderStatus, float avgTransferRate, string AutoloaderErrorDetail, int CacheRole, string UpgraderVersion)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            try
            {
                if (!IsSessionIdValid())
                {
                    return;
                }

                AutoloaderReturnCode oRC;
                oRC = m_oDataAccessModule.AddDownloadInfo(userID, machineID, autoloaderStatus, avgTransferRate, UpdateServer, sessionID, AutoloaderErrorDetail, CacheRole, UpgraderVersion);

                if (oRC != AutoloaderReturnCode.Success)
                    PostMessageToLogFile("Failed to send download information to the server!", "AutoloaderLib.SendDownloadInformation");
            }
            catch (Exception exp)
            {
                PostMessageToLogFile(exp.Message, "AutoloaderLib.SendDownloadInformation");
            }
        }
        /// <summary>
        /// Fetches the configurator's definition from the server and inserts or updates its local
        /// Configurators row. It then adds its Versions row where there is none and, for type 0,
        /// touches the users' last-update date. Any exception is logged and reported as false.
        /// </summary>
        public bool AddNewConfigurator(ConfiguratorStruct oCS)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            try
            {
                if (!IsSessionIdValid())
                {
                    return false;
                }

                AutoloaderReturnCode oRC;
                string[] strArr = null;
                // strArr holds the configurator's fields by position. Index 0 is the ID, 1 to 3
                // the names, 4 the last update check, 5 TTL, 6 the version ID, 9 the type, 10 the
                // order, 13 and 14 the secondary names, and 15 a culture name.
                oRC = m_oDataAccessModule.GetServerConfigurator(ref strArr, oCS.ConfiguratorID, UpdateServer, SessionID);

                if (oRC != AutoloaderReturnCode.Success || strArr == null)
                {
                    PostMessageToLogFile("Failed to read NEW Configurator information to the server!", "AutoloaderLib.AddNewConfigurator");
                    return false;
                }
                DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);

                using (oConnection)
                {
                    oConnection.Open();

                    // The GUID text is placed inside quotes in the query itself, not passed as a
                    // parameter.
                    string sqlString = "SELECT * FROM Configurators WHERE ConfiguratorID = '" + oCS.ConfiguratorID.ToString() + "'";
                    DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

                    oCommand.CommandType = CommandType.Text;
                    DbDataAdapter dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
                    DataSet recordSet = new System.Data.DataSet();
                    DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, dataAdapter);

                    dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    dataAdapter.Fill(recordSet, "Configurators");

                    IFormatProvider sFormatProvider;

                    // The culture in strArr[15] is used to parse the date in strArr[4]; when it is
                    // empty, the invariant culture is used. An array shorter than 16 entries
                    // throws here, which the outer catch reports as false.
                    if (strArr[15] != null && strArr[15].Length > 0)
                    {
                        sFormatProvider = new CultureInfo(strArr[15], true);
                    }
                    else
                    {
                        sFormatProvider = CultureInfo.InvariantCulture;
                    }

                    // No matching row means an insert; otherwise the existing row is overwritten
                    // in place.
                    bool bAdd = recordSet.Tables[0].Rows.Count == 0;
                    DataRow updateRow;
                    if (bAdd)
                    {
                        updateRow = recordSet.Tables[0].NewRow();
                    }
                    else
                    {
                        updateRow = recordSet.Tables[0].Rows[0];
                    }

                    updateRow["ConfiguratorID"] = new Guid(strArr[0]);
                    updateRow["ConfiguratorName"] = strArr[1];
                    updateRow["AssemblyName"] = strArr[2];
                    updateRow["ClassName"] = strArr[3];
                    updateRow["LastUpdateCheck"] = DateTime.Parse(strArr[4], sFormatProvider);
                    updateRow["TTL"] = int.Parse(strArr[5]);
                    updateRow["CurrentVersion"] = new Guid(strArr[6]);

                    // Kept in a variable because it also decides, after both tables are saved,
                    // whether the users' update date is touched.
                    int config_Type = int.Parse(strArr[9]);
                    updateRow["ConfiguratorType"] = config_Type;
                    updateRow["fldOrder"] = int.Parse(strArr[10]);
                    //update the PrefLastUpdated, GCLastUpdated, Preferences and GlobalChanges field to new configurator
                    //so checkpreferences will get a specific versionID to work with
                    updateRow["PrefLastUpdated"] = DBNull.Value;
                    updateRow["GCLastUpdated"] = DBNull.Value;
                    updateRow["Preferences"] = DBNull.Value;
                    updateRow["GlobalChanges"] = DBNull.Value;

                    // Empty secondary values leave the stored columns as they were.
                    // EditConfigurator, by contrast, clears them to null.
                    if (strArr[13].Length > 0)
                    {
                        updateRow["SecondaryConfiguratorName"] = strArr[13];
                    }
                    if (strArr[14].Length > 0)
                    {
                        updateRow["SecondaryClassName"] = strArr[14];
                    }
                    if (bAdd)
                    {
                        recordSet.Tables[0].Rows.Add(updateRow);
                    }
                    dataAdapter.Update(recordSet, "Configurators");

                    //finally add a version identity for all ne configurator 
                    sqlString = "SELECT * FROM Versions WHERE VersionID = '" + new Guid(strArr[6]) + "'";
                    oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

                    oCommand.CommandType = CommandType.Text;
                    dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
                    recordSet = new System.Data.DataSet();
                    customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, dataAdapter);

                    dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    dataAdapter.Fill(recordSet, "Versions");

                    // A Versions row is added only when none exists for this VersionID, and an
                    // existing one is left unchanged.
                    if (recordSet.Tables[0].Rows.Count == 0)
                    {
                        DataRow ver_row = recordSet.Tables[0].NewRow();
                        ver_row["VersionID"] = new Guid(strArr[6]);
                        ver_row["ConfiguratorID"] = oCS.ConfiguratorID;
                        ver_row["Version"] = oCS.ConfiguratorNewVersion;
                        ver_row["WorkingPath"] = oCS.WorkingPath;
                        // set PK version
                        ver_row["PKVersion"] = oCS.PKNewVersion;
                        recordSet.Tables[0].Rows.Add(ver_row);
                        dataAdapter.Update(recordSet, "Versions");
                    }

                    // notify all db copies to reload Configurator list
                    if (config_Type == 0)
                        UpdateLastUpdateDateForUsers(oConnection);
                }

                return true;
            }
            catch (Exception e)
            {
                PostMessageToLogFile(e.Message, "AutoloaderLib.AddNewConfigurator");
                return false;
            }
        }

        /// <summary>
        /// Updates only the name and secondary fields of an existing Configurators row. Empty
        /// secondary strings are stored as null. It still returns true when no row matches; a null
        /// secondary string throws, which is logged and reported as false.
        /// </summary>
        public bool EditConfigurator(ConfiguratorStruct oCS)
        {
            try
            {
                DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
                oConnection.Open();

                String sqlString = "SELECT * FROM Configurators WHERE ConfiguratorID = '" + oCS.ConfiguratorID.ToString() + "'";
                DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, sqlString, oConnection);

                oCommand.CommandType = CommandType.Text;
                DbDataAdapter dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, oCommand);
                DataSet recordSet = new System.Data.DataSet();
                DbCommandBuilder customCommandBuilder = DBFactory.GetCommandBuilder(m_eDataProviderType, dataAdapter);

                dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                dataAdapter.Fill(recordSet, "Configurators");

                if (recordSet.Tables[0].Rows.Count > 0)
                {
                    recordSet.Tables[0].Rows[0]["ConfiguratorName"] = oCS.ConfiguratorName;

                    if (oCS.SecondaryConfiguratorName.Length > 0)
                    {
                        recordSet.Tables[0].Rows[0]["SecondaryConfiguratorName"] = oCS.SecondaryConfiguratorName;
                    }
                    else
                    {
                        recordSet.Tables[0].Rows[0]["SecondaryConfiguratorName"] = DBNull.Value;
                    }
                    if (oCS.SecondaryClassName.Length > 0)
                    {
                        recordSet.Tables[0].Rows[0]["SecondaryClassName"] = oCS.SecondaryClassName;
                    }
                    else
                    {
                        recordSet.Tables[0].Rows[0]["SecondaryClassName"] = DBNull.Value;
                    }
                    dataAdapter.Update(recordSet, "Configurators");
                }

                oConnection.Close();
                return true;
            }
            catch (Exception e)
            {
                PostMessageToLogFile(e.Message, "AutoloaderLib.EditConfigurator");
                return false;
            }
        }

        /// <summary>
        /// Looks up the version ID for the configurator's new PK version and applies it through the
        /// Guid overload. Guid.Empty means there is no such version, so it returns false;
        /// exceptions are logged and also reported as false.
        /// </summary>
        public bool UpdateConfiguratorPKVersion(ConfiguratorStruct oCS)
        {
            try
            {
                Guid ver_id = IsCurrentPKVerExist(oCS.ConfiguratorID, oCS.PKNewVersion);
                if (ver_id != Guid.Empty)
                {
                    UpdateConfiguratorPKVersion(ver_id);
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                PostMessageToLogFile(e.Message, "AutoloaderLib.UpdateConfiguratorPKVersion");
                return false;
            }
        }
        /// <summary>
        /// Validates the session against the current UpdateServer, which is set during config
        /// parsing.
        /// </summary>
        public bool IsSessionIdValid()
        {
            return IsSessionIdValid(UpdateServer);
        }
        #endregion public methods

    }
}
