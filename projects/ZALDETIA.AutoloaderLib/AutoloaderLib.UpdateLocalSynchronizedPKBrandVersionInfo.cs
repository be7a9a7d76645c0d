using System;
using System.Collections;
using System.Timers;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;
using System.Data;
using System.Data.Common;
using System.Diagnostics;
using System.Windows.Forms;
using System.Xml;
using System.Reflection;
using Ionic.Zip;
using ZALDETIA;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.Autoloader;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        #region SynchronizedPKBrandVersionInfo

        /// <summary>
        /// Replaces the whole SynchronizedPKBrandVersionInfo table with the given list. The delete
        /// and each insert run as separate commands on one connection with no transaction. An
        /// exception part-way therefore leaves only the rows inserted before it, and the method
        /// returns false. A null list throws inside the foreach after the delete, so the table ends
        /// up empty and false is returned.
        /// </summary>
        public bool UpdateLocalSynchronizedPKBrandVersionInfo(SynchronizedPKBrandVersionInfoList TransPKInfo)
        {
            DbConnection DbConn = null;

            try
            {
                DbConn = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
                DbConn.Open();

                DbCommand DbCmd;

                System.String sSQL;

                // There is no WHERE clause, so every row is removed, not just the rows for one
                // configurator type.
                DbCmd = DBFactory.GetCommand(m_eDataProviderType, "DELETE FROM SynchronizedPKBrandVersionInfo", DbConn);
                DbCmd.CommandType = CommandType.Text;
                DbCmd.ExecuteNonQuery();

                foreach (SynchronizedPKBrandVersionInfoEntry Entry in TransPKInfo)
                {
                    // The INSERT has no column list, so the five parameters must follow the
                    // table's column order exactly.
                    sSQL = "INSERT INTO SynchronizedPKBrandVersionInfo VALUES (@ConfiguratorType,@PKVersion,@BrandID,@IsTransformationRelease,@DateReleased)";

                    // A new command is built for each entry so that parameters from the previous
                    // row do not pile up on one command.
                    DbCmd = DBFactory.GetCommand(m_eDataProviderType, sSQL, DbConn);
                    DbCmd.CommandType = CommandType.Text;
                    AddInsertParameter(DbCmd, "@ConfiguratorType", Entry.ConfiguratorType);
                    AddInsertParameter(DbCmd, "@PKVersion", Entry.PKVersion);
                    AddInsertParameter(DbCmd, "@BrandID", Entry.BrandID);
                    // The boolean is stored as the integer 1 or 0.
                    AddInsertParameter(DbCmd, "@IsTransformationRelease", Entry.IsTransformationRelease ? 1 : 0);
                    // The release date is stored as the text returned by ToString(), not as a
                    // typed date value.
                    AddInsertParameter(DbCmd, "@DateReleased", Entry.DateReleased.ToString());
                    DbCmd.ExecuteNonQuery();
                }
            }
            catch (System.Exception ex)
            {
                // Only the exception message is logged; the finally block below still closes the
                // connection before false is returned.
                oLogUtil.PostMessage("Failed to update local database's SynchronizedPKBrandVersionInfo table with latest info: " + ex.Message, "AutoloaderLib.UpdateLocalSynchronizedPKBrandVersionInfo");
                return false;
            }
            finally
            {
                // The state is checked because Open may have thrown, leaving a connection object
                // that was never opened.
                if (DbConn != null && DbConn.State == ConnectionState.Open)
                {
                    DbConn.Close();
                }
            }

            return true;
        }

        /// <summary>
        /// Builds a parameter of the command's own provider type through CreateParameter, so the
        /// same code serves every provider DBFactory returns. A null value is replaced by
        /// DBNull.Value because ADO.NET only sends a SQL NULL for DBNull.
        /// </summary>
        private static void AddInsertParameter(DbCommand command, string name, object value)
        {
            DbParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value ?? DBNull.Value;
            command.Parameters.Add(parameter);
        }

        #endregion

        #region BrandVersions Table

        /// <summary>
        /// Removes the BrandVersions rows for one configurator type and PK version. It runs on the
        /// caller's connection, which must already be open, and the caller keeps ownership of it.
        /// Both integers are written straight into the SQL text.
        /// </summary>
        private void DeleteFromBrandVersions(DbConnection conn, int iConfiguratorType, int PKVersion)
        {
            DbCommand DbCmd = DBFactory.GetCommand(m_eDataProviderType, "DELETE FROM BrandVersions WHERE ConfiguratorType = " + iConfiguratorType + " and PKVersion = " + PKVersion, conn);
            DbCmd.ExecuteNonQuery();
        }

        #endregion

        #region PKDependencies

        /// <summary>
        /// Replaces the PKDependencies rows for the current configurator type and the given PK
        /// version. The delete uses these two values, but each inserted row takes ConfiguratorType
        /// and PKVersion from its own entry. An entry carrying other values is therefore added
        /// outside the scope that was just cleared. Returns false after logging if any step throws.
        /// </summary>
        public bool UpdatePKDependencies(PKDependencyList PKDependencies, int PKVersion)
        {
            DbConnection DbConn = null;

            bool Success = true;

            try
            {
                DbConn = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
                DbConn.Open();

                DbCommand DbCmd;
                DbDataAdapter DbDA;
                DataSet DS;
                DataRow NewRow;

                int ConfiguratorType = GetConfiguratorType(ConfiguratorID);
                // The delete runs even when the list is null or empty, so passing no dependencies
                // clears the rows for this version.
                DeletePKDependencies(DbConn, ConfiguratorType, PKVersion);

                if (PKDependencies != null && PKDependencies.Count > 0)
                {

                    // WHERE 1 = 0 returns no rows but still gives the adapter the table's schema,
                    // so NewRow below has every column.
                    DbCmd = DBFactory.GetCommand(m_eDataProviderType, "Select * FROM PKDependencies WHERE 1 = 0", DbConn);
                    DbCmd.CommandType = CommandType.Text;
                    DbDA = DBFactory.GetDataAdapter(m_eDataProviderType, DbCmd);
                    // AddWithKey loads the primary key as well. Two entries with the same key then
                    // make Rows.Add throw, and by that point the delete above has already run.
                    DbDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    // The returned builder is not kept. The call is made for the builder's effect
                    // of binding itself to DbDA, as ADO.NET command builders do, so that Update
                    // can generate the INSERT statements.
                    DBFactory.GetCommandBuilder(m_eDataProviderType, DbDA);
                    DS = new DataSet();
                    DbDA.Fill(DS, "PKDependencies");

                    foreach (PKDependency Entry in PKDependencies)
                    {
                        NewRow = DS.Tables[0].NewRow();

                        NewRow["ConfiguratorType"] = Entry.ConfiguratorType;
                        NewRow["PKVersion"] = Entry.PKVersion;
                        NewRow["BrandID"] = Entry.BrandID;
                        NewRow["PKDependency"] = Entry.PKDependentOn;

                        DS.Tables[0].Rows.Add(NewRow);
                    }

                    // Update sends each row in the Added state as one INSERT through the generated
                    // command.
                    if (DS.Tables[0].Rows.Count > 0)
                        DbDA.Update(DS, "PKDependencies");

                }
            }
            catch (System.Exception ex)
            {
                oLogUtil.PostMessage("Failed to update local database's PKDependencies table with latest data: " + ex.Message, "AutoloaderLib.UpdatePKDependencies");
                Success = false;
            }
            finally
            {
                if (DbConn != null && DbConn.State == ConnectionState.Open)
                {
                    DbConn.Close();
                }
            }

            return Success;
        }

        /// <summary>
        /// Follows the same delete-then-insert pattern as UpdatePKDependencies, for
        /// PKBrandLevelDependencies. Here every inserted row takes ConfiguratorType and PKVersion
        /// from this method, so all new rows fall inside the scope that was deleted. The entries
        /// supply only the referencing and referenced brand IDs.
        /// </summary>
        public bool UpdateBrandLevelDependencies(BrandLevelDependencyList brandDependencies, int PKVersion)
        {
            DbConnection DbConn = null;

            bool Success = true;

            try
            {
                DbConn = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
                DbConn.Open();

                DbCommand DbCmd;
                DbDataAdapter DbDA;
                DataSet DS;
                DataRow NewRow;

                int ConfiguratorType = GetConfiguratorType(ConfiguratorID);
                // As in UpdatePKDependencies, the old rows are removed even when the new list is
                // null or empty.
                DeleteBrandDependencies(DbConn, ConfiguratorType, PKVersion);

                if (brandDependencies != null && brandDependencies.Count > 0)
                {

                    DbCmd = DBFactory.GetCommand(m_eDataProviderType, "Select * FROM PKBrandLevelDependencies WHERE 1 = 0", DbConn);
                    DbCmd.CommandType = CommandType.Text;
                    DbDA = DBFactory.GetDataAdapter(m_eDataProviderType, DbCmd);
                    DbDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    DBFactory.GetCommandBuilder(m_eDataProviderType, DbDA);
                    DS = new DataSet();
                    DbDA.Fill(DS, "PKBrandLevelDependencies");

                    foreach (BrandLevelDependency Entry in brandDependencies)
                    {
                        NewRow = DS.Tables[0].NewRow();

                        // These two columns come from the method, not from the entry, unlike the
                        // PKDependencies insert above.
                        NewRow["ConfiguratorType"] = ConfiguratorType;
                        NewRow["PKVersion"] = PKVersion;
                        NewRow["ReferencingBrandID"] = Entry.ReferencingBrandID;
                        NewRow["ReferencedBrandID"] = Entry.ReferencedBrandID;

                        DS.Tables[0].Rows.Add(NewRow);
                    }

                    if (DS.Tables[0].Rows.Count > 0)
                        DbDA.Update(DS, "PKBrandLevelDependencies");

                }
            }
            catch (System.Exception ex)
            {
                oLogUtil.PostMessage("Failed to update local database's PKBrandLevelDependencies table with latest data: " + ex.Message, "AutoloaderLib.UpdateBrandDependencies");
                Success = false;
            }
            finally
            {
                if (DbConn != null && DbConn.State == ConnectionState.Open)
                {
                    DbConn.Close();
                }
            }

            return Success;
        }

        /// <summary>
        /// Deletes on the caller's open connection. The two integers are concatenated into the
        /// statement text.
        /// </summary>
        private void DeletePKDependencies(DbConnection DbConn, int ConfiguratorType, int PKVersion)
        {
            DbCommand DbCmd = DBFactory.GetCommand(m_eDataProviderType, "DELETE FROM PKDependencies WHERE ConfiguratorType = " + ConfiguratorType + " AND PKVersion = " + PKVersion, DbConn);
            DbCmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Mirrors DeletePKDependencies for the brand-level table, with the same scope of
        /// configurator type and PK version.
        /// </summary>
        private void DeleteBrandDependencies(DbConnection DbConn, int ConfiguratorType, int PKVersion)
        {
            DbCommand DbCmd = DBFactory.GetCommand(m_eDataProviderType, "DELETE FROM PKBrandLevelDependencies WHERE ConfiguratorType = " + ConfiguratorType + " AND PKVersion = " + PKVersion, DbConn);
            DbCmd.ExecuteNonQuery();
        }

        #endregion

        #region PKDelete
        /// <summary>
        /// Returns true only when the whole file has been read and every listed version has been
        /// handled without an exception. All lines are parsed before anything is deleted, so one
        /// bad line means no version is deleted. If DeletePK throws on, say, the third version, the
        /// first two stay deleted and false is returned. Versions that do not exist locally are
        /// skipped silently.
        /// </summary>
        private bool ProcessPKDeleteFile(string file)
        {
            bool retVal = false;

            try
            {

                List<int> PKVersions = ConvertPKDeleteFileToInts(file);

                foreach (int PKVersion in PKVersions)
                {
                    if (PKVersionExists(ConfiguratorID, PKVersion))
                    {
                        // The working path is looked up for each version, just before that version
                        // is deleted.
                        DeletePK(ConfiguratorID, PKVersion, GetWorkingPath(ConfiguratorID, PKVersion));
                        PostMessageToLogFile("PK version " + PKVersion + " has been deleted.", "ProcessPKDeleteFile");
                    }
                }

                retVal = true;
            }
            catch (System.Exception ex)
            {
                // The stack trace is logged along with the message, and ex.Source is passed as the
                // origin of the message.
                oLogUtil.PostMessage("Error deleting PK versions : " + ex.Message + System.Environment.NewLine + ex.StackTrace, ex.Source);
            }

            return retVal;
        }

        /// <summary>
        /// Reads one integer per line, trims whitespace and skips blank lines. For example, lines
        /// "12", "   " and " 15 " give the list [12, 15]. Duplicates are kept. int.Parse throws on
        /// any other text or on a value outside the int range. A missing file makes the
        /// StreamReader constructor throw before the try block, so the caller's catch handles it.
        /// </summary>
        private List<int> ConvertPKDeleteFileToInts(string file)
        {
            List<int> ReturnValue = new List<int>();

            StreamReader rdrFile = new StreamReader(file);

            try
            {
                while (!rdrFile.EndOfStream)
                {
                    string strInt = rdrFile.ReadLine().Trim();
                    if (strInt.Length > 0)
                    {
                        ReturnValue.Add(int.Parse(strInt));
                    }
                }
            }
            finally
            {
                // The reader is closed even when a parse exception leaves the loop early.
                rdrFile.Close();
            }

            return ReturnValue;
        }

        #endregion

        #region "Creating Legacy Manifest"

        /// <summary>
        /// Same as the four-argument overload with skipAuoloaderUpdater set to false.
        /// </summary>
        public String CompareManifests(String localManifest, String remoteManifest, String RootDirectory)
        {
            return CompareManifests(localManifest, remoteManifest, RootDirectory, false);
        }

        /// <summary>
        /// Compares one server manifest with the local one. Entries with no BasePath get the
        /// Braberen base path, and the server manifest itself is passed on as the Braberen manifest
        /// when the output is built.
        /// </summary>
        public String CompareManifests(String localManifest, String remoteManifest, String RootDirectory, bool skipAuoloaderUpdater)
        {

            // The comparison below checks file names against AutoloaderFiles, so this call comes
            // before it.
            this.GetAutoloaderFiles();

            ArrayList ChangeList = this.CompareIndividualManifest(localManifest, remoteManifest, RootDirectory);

            ArrayList alUpdatedChangeList = new ArrayList();
            for (int CntChange = 0; CntChange < ChangeList.Count; CntChange++)
            {

                // check Basepath
                FileStruct FleMemberOut = (FileStruct)ChangeList[CntChange];
                if (FleMemberOut.BasePath == null || FleMemberOut.BasePath.Length == 0)
                {
                    // Entries with no BasePath are placed under the Braberen base path.
                    FleMemberOut.BasePath = AutoloaderLib.BRABEREN_BASE_PATH;
                }

                // The modified local is what gets added, so the new BasePath is kept whether
                // FileStruct is a class or a struct.
                alUpdatedChangeList.Add(FleMemberOut);
            }

            String NewManiffest = this.CreateAutolaoderManifest(remoteManifest, alUpdatedChangeList, skipAuoloaderUpdater);


            return NewManiffest;

        }
        #endregion

        #region "Creating Full Manifest"
        /// <summary>
        /// Forwards the instance's SkipAutoloader setting and false for skipPKUpdate.
        /// </summary>
        public String CompareAllManifests(String localManifest, String xmlApplications, String RootDirectory, bool skipAuoloaderUpdater)
        {
            return this.CompareAllManifests(localManifest, xmlApplications, RootDirectory, this.SkipAutoloader, false);
        }
        /// <summary>
        /// Compares the same local manifest with the server manifest of each installed application.
        /// Unlike the newer overload, it removes no duplicates, so a file listed by two
        /// applications appears twice in ChangeList.
        /// </summary>
        public String CompareAllManifests(String localManifest, String xmlApplications, String RootDirectory, bool skipAuoloaderUpdater, bool skipPKUpdate)
        {
            string CompareAllManifests = "";
            string BraberenManifest = "";
            ApplicationList aplApplications = new ApplicationList();
            aplApplications.LoadSerialization(xmlApplications);

            this.GetAutoloaderFiles();
            ArrayList ChangeList = new ArrayList();

            for (int CntApp = 0; CntApp < aplApplications.Count; CntApp++)
            {
                clsApplication application = (clsApplication)aplApplications[CntApp];
                // An application counts as installed when its install file exists directly under
                // RootDirectory.
                FileInfo AppFile = new FileInfo(RootDirectory + "\\" + application.InstallName);
                if (AppFile.Exists)
                {

                    ArrayList FileArray = this.CompareIndividualManifest(localManifest, application.ManifestFile, RootDirectory);

                    for (int FileIdx = 0; FileIdx < FileArray.Count; FileIdx++)
                    {

                        // check Basepath
                        FileStruct FleMemberOut = (FileStruct)FileArray[FileIdx];
                        if (FleMemberOut.BasePath == null || FleMemberOut.BasePath.Length == 0)
                        {
                            // Only entries without a BasePath of their own take the application's
                            // base path.
                            FleMemberOut.BasePath = application.BasePath;
                        }
                        ChangeList.Add(FleMemberOut);
                    }

                    string appName = "";
                    GetApplicationName(ref appName, application.ID);

                    // Both the server name and the name looked up by ID must equal BRABEREN_APP
                    // after ToUpper, so the constant must be upper case to match. Only installed
                    // applications are checked here.
                    if (application.Name.ToUpper() == BRABEREN_APP && appName.ToUpper() == BRABEREN_APP)
                    {
                        BraberenManifest = application.ManifestFile;
                    }


                }

            }

            // With no installed Braberen application, an empty manifest string is passed.
            CompareAllManifests = CreateAutolaoderManifest(BraberenManifest, ChangeList, skipAuoloaderUpdater, skipPKUpdate);

            return CompareAllManifests;
        }

        /// <summary>
        /// Wraps the manifest text in a new clsApplication that has only ManifestFile set. A file
        /// element with no basepath attribute then gets that object's default BasePath. The error
        /// text and failed sections from the comparison are discarded.
        /// </summary>
        public ArrayList CompareIndividualManifest(String localManifest, String remoteManifest, String RootDirectory)
        {
            // convert remote manifest from string to clsApplication
            clsApplication removeManifest = new clsApplication();
            removeManifest.ManifestFile = remoteManifest;

            string downloadsAvailable = string.Empty;
            AutoloaderSectionsThatCanFail failedSections = AutoloaderSectionsThatCanFail.None;
            return CompareIndividualManifest(localManifest, removeManifest, RootDirectory, ref downloadsAvailable, ref failedSections);
        }
        #endregion
        #region New Autoloader2 methods
        /// <summary>
        /// This and the next four overloads fill the outputs they do not expose with throwaway
        /// locals, then forward to the full ten-parameter version. This one uses the instance's
        /// SkipAutoloader setting and false for skipPKUpdate.
        /// </summary>
        public string CompareAllManifests(string xmlApplications, string RootDirectory)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords = null;

            bool dummy;
            string errorDummy = string.Empty;
            AutoloaderSectionsThatCanFail sectionDummy = AutoloaderSectionsThatCanFail.None;
            // The null here is the AutoloaderLib argument, and both record lists start as null, so
            // no cache-validation chunk errors are recorded.
            return CompareAllManifests(xmlApplications, RootDirectory, this.SkipAutoloader, false, null, out dummy, ref errorDummy, ref sectionDummy, ref errorList, ref obtainBraberenPasswordRecords);
        }

        public string CompareAllManifests(string xmlApplications, string RootDirectory, bool skipAutoloaderUpdater, bool skipPKUpdate)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords = null;

            bool dummy;
            string errorDummy = string.Empty;
            AutoloaderSectionsThatCanFail sectionDummy = AutoloaderSectionsThatCanFail.None;
            return CompareAllManifests(xmlApplications, RootDirectory, skipAutoloaderUpdater, skipPKUpdate, null, out dummy, ref errorDummy, ref sectionDummy, ref errorList, ref obtainBraberenPasswordRecords);
        }

        public string CompareAllManifests(string xmlApplications, string RootDirectory, bool skipAutoloaderUpdater, 
            bool skipPKUpdate, out bool DownloadsAvailable)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords = null;

            string errorDummy = string.Empty;
            AutoloaderSectionsThatCanFail sectionDummy = AutoloaderSectionsThatCanFail.None;
            return CompareAllManifests(xmlApplications, RootDirectory, skipAutoloaderUpdater, skipPKUpdate, null, out DownloadsAvailable, ref errorDummy, ref sectionDummy, ref errorList, ref obtainBraberenPasswordRecords);
        }

        /// <summary>
        /// Keeps the caller's error outputs and record lists but discards DownloadsAvailable.
        /// </summary>
        public string CompareAllManifests(string xmlApplications, string RootDirectory, bool skipAutoloaderUpdater,
            bool skipPKUpdate, AutoloaderLib oAutoloaderLib, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections, ref Autoloader.Shared.AutoloaderServerSideUpdateRecordList cacheValidationErrors, ref Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
        {
            bool DownloadsAvailable;

            return CompareAllManifests(xmlApplications, RootDirectory, skipAutoloaderUpdater, skipPKUpdate, oAutoloaderLib, out DownloadsAvailable, ref ErrorMessages, ref FailedSections, ref cacheValidationErrors, ref obtainBraberenPasswordRecords);
        }

        public string CompareAllManifests(string xmlApplications, string RootDirectory, bool skipAutoloaderUpdater, 
            bool skipPKUpdate, out bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords = null;

            return CompareAllManifests(xmlApplications, RootDirectory, skipAutoloaderUpdater, skipPKUpdate, null, out DownloadsAvailable, ref ErrorMessages, ref FailedSections, ref errorList, ref obtainBraberenPasswordRecords);
        }

        /// <summary>
        /// Main manifest build. For each application in the server list it generates a local
        /// manifest from disk for installed applications, compares it with the server manifest, and
        /// merges the changed files, keeping the first entry per file name. It also notes which
        /// server manifest belongs to Braberen. If any Autoloader file needs updating, an
        /// Autoloader-update manifest is returned. In cache-manager mode the result is an empty
        /// string; otherwise the full manifest built by CreateAutoloaderManifest is returned.
        /// </summary>
        public string CompareAllManifests(string xmlApplications, string RootDirectory, bool skipAutoloaderUpdater,
            bool skipPKUpdate, AutoloaderLib oAutoloaderLib, out bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections, ref Autoloader.Shared.AutoloaderServerSideUpdateRecordList cacheValidationErrors, ref Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
        {
            // Starts false; the per-file comparison sets it true through the ref argument, and the
            // value builds up across applications.
            DownloadsAvailable = false;
            String CompareAllManifests = "";
            String localManifest = "";
            String BraberenManifest = "";
            string debugDir = "";
            if (m_WriteManifestDebugXmlFiles)
            {
                // The debug files go in the folder that holds this assembly, found by cutting the
                // assembly path at its last directory separator.
                debugDir = typeof(AutoloaderLib).Assembly.Location;
                debugDir = debugDir.Substring(0, debugDir.LastIndexOf(Path.DirectorySeparatorChar));
            }

            ApplicationList aplApplications = new ApplicationList();
            aplApplications.LoadSerialization(xmlApplications);

            this.GetAutoloaderFiles();

            // This has to be loaded before the loop, because the comparison skips culture-specific
            // file sections whose culture is not in this list.
            m_alLocalizations = GetInstalledLocalizations();

            // The server's user settings are read only while UseSCCM is on. They can therefore
            // switch it off but never switch it on here. new Guid throws if UserID is not a GUID,
            // and nothing in this method catches that.
            if (UseSCCM)
            {
                Guid guid = new Guid(this.UserID);
                string xmlUserSettings = m_oDataAccessModule.GetUserSettings(this.UpdateServer, this.SessionID, guid.ToString());
                UserSettings = UserSettings.LoadSerialization(xmlUserSettings); 
                if (UserSettings.UseSCCM != null)
                    UseSCCM = UserSettings.UseSCCM.Value;
            }

            if (UseSCCM)
            {
                oLogUtil.PostMessage("SCCM is being used for application file updates", "AutoloaderLib.CompareAllManifests");

                List<String> exceptions = new List<string>();
                if (SccmExceptionFiles != null && SccmExceptionFiles.Count > 0)
                {
                    exceptions.AddRange(SccmExceptionFiles);
                }
                if (SccmExceptionFilePatterns != null && SccmExceptionFilePatterns.Count > 0)
                {
                    exceptions.AddRange(SccmExceptionFilePatterns);
                }
                string exceptionNames = string.Empty;
                // Joins the names with ", "; for example the list ["A", "B"] gives "A, B".
                foreach (string exception in exceptions)
                {
                    exceptionNames = string.IsNullOrEmpty(exceptionNames) ? exception : exceptionNames + ", " + exception;
                }
                if (!string.IsNullOrEmpty(exceptionNames))
                {
                    oLogUtil.PostMessage("The following files are exceptions to SCCM: " + exceptionNames, "AutoloaderLib.CompareAllManifests");
                }
            }

            // Holds the lowercased names of files already in ChangeList, so the first application
            // to list a file wins. For example, "App.dll" from one application and "APP.DLL" from
            // a later one leave only the first entry.
            Hashtable FileLookup = new Hashtable();
            bool AutoloaderUpdatesNeeded = false;
            ArrayList ChangeList = new ArrayList();

            for (int CntApp = 0; CntApp < aplApplications.Count; CntApp++)
            {
                clsApplication application = aplApplications[CntApp];
                FileInfo AppFile = new FileInfo(RootDirectory + "\\" + application.InstallName);
                if (AppFile.Exists)
                {
                    // Each application gets its own local manifest built from the files on disk
                    // under RootDirectory, guided by its server manifest.
                    localManifest = this.GenerateLocalManifest(RootDirectory, application.ManifestFile);
                    // Debug files are named "Debug" plus the application name with its spaces
                    // removed, plus "LocalManifest.xml" or "ServerManifest.xml". Any write error
                    // is swallowed, so debug output never stops the update.
                    if(m_WriteManifestDebugXmlFiles)
                    {
                        try
                        {
                            using(StreamWriter sw = new StreamWriter(debugDir + "\\Debug" + application.Name.Trim().Replace(" ", "") + "LocalManifest.xml", false))
                            {
                                sw.Write(localManifest);
                            }
                            using(StreamWriter sw = new StreamWriter(debugDir + "\\Debug" + application.Name.Trim().Replace(" ", "") + "ServerManifest.xml", false))
                            {
                                sw.Write(application.ManifestFile);
                            }
                        }
                        catch
                        {

                        }
                    }

                    // Autoloader files are skipped when the caller asks for it or when SCCM is in
                    // use. Cache-only mode applies only when the cache role is UpdateFromCacheOnly
                    // and SCCM is off. DownloadsAvailable, AutoloaderUpdatesNeeded, ErrorMessages
                    // and FailedSections are shared by ref across every application.
                    ArrayList FileArray = this.CompareIndividualManifest(localManifest, application, RootDirectory, ref DownloadsAvailable, skipAutoloaderUpdater || UseSCCM, ref AutoloaderUpdatesNeeded, ref ErrorMessages, ref FailedSections, this.m_oCacheRole == CacheRoles.UpdateFromCacheOnly && !UseSCCM, ref cacheValidationErrors);

                    if(AutoloaderUpdatesNeeded)
                    {
                        // This stops at the first application that needs an Autoloader update. The
                        // files collected so far are dropped, because a manifest for Autoloader
                        // updates is built instead. The Braberen check below is not reached for
                        // this application or later ones.
                        break; //we need to bail out leave all ChangeLists blank
                    }

                    // In cache-manager mode the files returned are not collected. The continue
                    // also skips the Braberen lookup below for this installed application.
                    if(m_bForCacheManager)
                    {
                        continue; //but there are no changes to process...
                    }

                    for (int FileIdx = 0; FileIdx < FileArray.Count; FileIdx++)
                    {
                        // check Basepath
                        FileStruct FleMemberOut = (FileStruct)FileArray[FileIdx];
                        // A file already taken from an earlier application is ignored, even if
                        // this application gives it a different base path.
                        if (FileLookup.ContainsKey(FleMemberOut.FileName.ToLower()))
                        {
                            // skip
                        }
                        else
                        {
                            if (FleMemberOut.BasePath == null || FleMemberOut.BasePath.Length == 0)
                            {
                                FleMemberOut.BasePath = application.BasePath;
                            }

                            ChangeList.Add(FleMemberOut);
                            // Only the key matters, so the stored value is null.
                            FileLookup.Add(FleMemberOut.FileName.ToLower(), null);
                        }
                    }

                }

                // This runs whether or not the application is installed, unlike the older overload
                // above. So the Braberen manifest and its backup setting come from the server
                // list alone.
                string appName = "";
                GetApplicationName(ref appName, application.ID);

                if (application.Name.ToUpper() == BRABEREN_APP && appName.ToUpper() == BRABEREN_APP)
                {
                    BraberenManifest = application.ManifestFile;
                    // The backup setting comes from the Braberen server manifest. If several
                    // entries match, the last one wins.
                    m_bIsBackupCreateEnabled = this.GetValueFromManifestFile(application.ManifestFile);
                }
            }
            
            // An Autoloader update takes priority: the collected changes are not used and a
            // manifest for the Autoloader files is returned instead.
            if(AutoloaderUpdatesNeeded)
            {
                CompareAllManifests = this.CreateManifestForAutoloaderUpdates(); 
            }
            else if (!m_bForCacheManager)
            {
                // The Autoloader skip flag is also set under SCCM, the same as in the
                // per-application comparison.
                CompareAllManifests = CreateAutoloaderManifest(BraberenManifest, ChangeList, skipAutoloaderUpdater || UseSCCM, skipPKUpdate, oAutoloaderLib, ref DownloadsAvailable, ref ErrorMessages, ref FailedSections, ref cacheValidationErrors, ref obtainBraberenPasswordRecords);

                // The finished manifest is written for debugging; any write error is ignored, and
                // the writer is closed in finally.
                if (m_WriteManifestDebugXmlFiles)
                {
                    StreamWriter sw = null;
                    try
                    {
                        sw = new StreamWriter(debugDir + "\\DebugAutoloaderManifest.xml", false);
                        sw.Write(CompareAllManifests);
                    }
                    catch
                    { 
                    
                    }
                    finally
                    {
                        if (sw != null)
                        {
                            sw.Close();
                            sw.Dispose();
                        }
                    }
                }
            }

            return CompareAllManifests;
        }

        /// <summary>
        /// Returns true only when the root element has a CreateClientBackup child whose text is
        /// "true" in any letter case. For example, "True" gives true, while " true " with spaces
        /// gives false. A missing element gives false. LoadXml throws on text that is not valid
        /// XML, and this method does not catch it.
        /// </summary>
        public Boolean GetValueFromManifestFile(String xmlManifest)
        {
            XmlDocument xmlDocument = new XmlDocument();
            xmlDocument.LoadXml(xmlManifest);

            XmlNode xmlNodeRoot = xmlDocument.DocumentElement;
            if (xmlNodeRoot.SelectSingleNode("CreateClientBackup") == null)
                return false;
            return xmlNodeRoot.SelectSingleNode("CreateClientBackup").InnerText.ToLower() == "true";
        }

        /// <summary>
        /// Maps each lowercased file name in the local manifest to its version attribute, or to ""
        /// when that attribute is absent. File elements without a name are ignored, and for
        /// duplicate names the first one wins. A null or empty manifest gives an empty table. The
        /// string is parsed as XML text, not opened as a path.
        /// </summary>
        private Hashtable LocalManifestFilesToVersions(string localManifest)
        {
            Hashtable retVal = new Hashtable();

            if (!string.IsNullOrEmpty(localManifest))
            {
                //read through the manifest
                XmlTextReader srdManifest = null;
                string FileName = "";
                string Version = "";
                try
                {
                    srdManifest = new XmlTextReader(localManifest, XmlNodeType.Document, null);
                    while (srdManifest.Read())
                    {
                        if (srdManifest.NodeType == XmlNodeType.Element && srdManifest.Name == "file")
                        {
                            FileName = "";
                            Version = "";
                            if (srdManifest.MoveToAttribute("name"))
                            {
                                FileName = srdManifest.Value;
                            }
                            if (FileName != null && FileName.Length > 0)
                            {
                                if (srdManifest.MoveToAttribute("version"))
                                {
                                    Version = srdManifest.Value;
                                }

                                if (!retVal.ContainsKey(FileName.ToLower()))
                                {
                                    retVal.Add(FileName.ToLower(), Version);
                                }
                            }
                        }
                    }
                }
                finally
                {
                    if (srdManifest != null)
                    {
                        srdManifest.Close();
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Public form that discards downloadsAvailable and autoloaderUpdatesNeeded, does not skip
        /// Autoloader files, and uses cache-only mode when the cache role is UpdateFromCacheOnly.
        /// </summary>
        public ArrayList CompareIndividualManifest(String localManifest, clsApplication RemoteManifest, String RootDirectory, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections)
        {
            bool autoloaderUpdatesNeeded = false;
            bool downloadsAvailable = false;
            return this.CompareIndividualManifest(localManifest, RemoteManifest, RootDirectory, ref downloadsAvailable, false, ref autoloaderUpdatesNeeded, ref ErrorMessages, ref FailedSections, this.m_oCacheRole == CacheRoles.UpdateFromCacheOnly);
        }

        /// <summary>
        /// Passes a null record list, so chunk errors from cache validation are not recorded.
        /// </summary>
        private ArrayList CompareIndividualManifest(String localManifest, clsApplication remoteManifest, String rootDirectory, ref bool downloadsAvailable, bool skipAutoloaderUpdater, ref bool autoloaderUpdatesNeeded, ref string errorMessages, ref AutoloaderSectionsThatCanFail failedSections, bool updateFromCacheOnly)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;

            return this.CompareIndividualManifest(localManifest, remoteManifest, rootDirectory, ref downloadsAvailable, skipAutoloaderUpdater, ref autoloaderUpdatesNeeded, ref errorMessages, ref failedSections, updateFromCacheOnly, ref errorList);
        }

        /// <summary>
        /// Walks the server manifest and returns the files that must go into the download manifest.
        /// When the local manifest is null or empty, nothing is read and an empty list is returned.
        /// Each file is marked as needing an update from its version or from its presence on disk,
        /// the cache is validated when the rules below require it, and needed files are added. An
        /// Autoloader file instead sets autoloaderUpdatesNeeded and stops the walk. Malformed
        /// numeric attributes throw out of this method.
        /// </summary>
        private ArrayList CompareIndividualManifest(String localManifest, clsApplication remoteManifest, String rootDirectory, ref bool downloadsAvailable, 
            bool skipAutoloaderUpdater, ref bool autoloaderUpdatesNeeded, ref string errorMessages, ref AutoloaderSectionsThatCanFail failedSections, 
            bool updateFromCacheOnly, ref Autoloader.Shared.AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            ArrayList retVal = new ArrayList();

            //declare FileAttributes
            string fileName = "unassigned";
            string version = "none";
            int fileSize = 0;
            int fileChunk = 0;
            Int64? fileChunkSize = null;

            ZipTypes ZipType = ZipTypes.Zip;

            //declare the XML reader...
            XmlTextReader srdManifest = new XmlTextReader(remoteManifest.ManifestFile, XmlNodeType.Document, null);

            if (!string.IsNullOrEmpty(localManifest))
            {
                //if there is a local manifest, then cross reference it first
                Hashtable manifestVersions = LocalManifestFilesToVersions(localManifest);
                string basePath = "";
                bool isZipped = false;
                bool alreadyAdvanced = false;

                // After Skip() the reader is already on the next node, so alreadyAdvanced stops
                // Read() from stepping past it.
                while (alreadyAdvanced || srdManifest.Read())
                {
                    alreadyAdvanced = false;
                    // Only the first attribute of a files element is checked. A culture attribute
                    // in any other position does not cause the section to be skipped. The names
                    // here are compared in lower case, whereas the "file" and "ZALDETIAManifest"
                    // checks below are case-sensitive.
                    if (srdManifest.Name.ToLower() == "files" && srdManifest.HasAttributes)
                    {
                        srdManifest.MoveToFirstAttribute();
                        if (srdManifest.Name.ToLower() == "culture" && !m_alLocalizations.Contains(srdManifest.Value))
                        {
                            // Skip moves past the whole files element and all its children, so
                            // none of its files are compared.
                            srdManifest.Skip();
                            alreadyAdvanced = true;
                            continue;
                        }
                    }
                    if (srdManifest.NodeType == XmlNodeType.Element && srdManifest.Name == "ZALDETIAManifest")
                    {
                        if (srdManifest.MoveToAttribute("zipped"))
                        {
                            bool.TryParse(srdManifest.Value, out isZipped);
                        }

                    }
                    else if (srdManifest.NodeType == XmlNodeType.Element && srdManifest.Name == "file")
                    {
                        if (srdManifest.MoveToAttribute("name"))
                        {
                            // The check.ontheserver entry is always skipped. Under SCCM, only the
                            // SCCM exception files are compared at all.
                            fileName = srdManifest.Value;

                            // Manifest Checking Interim Patch! check_ontheserver  
                            if ("\\check.ontheserver" == fileName.ToLower() || (UseSCCM && !IsSccmExceptionFile(fileName)))
                            {
                                continue;
                            }
                        }

                        //read though all of the file's attributes
                        if (srdManifest.MoveToAttribute("version"))
                        {
                            version = srdManifest.Value;
                        }
                        if (srdManifest.MoveToAttribute("filesize"))
                        {
                            // int.Parse throws on a non-numeric value, and no catch in this method
                            // handles it.
                            fileSize = int.Parse(srdManifest.Value);
                        }
                        if (srdManifest.MoveToAttribute("filechunk"))
                        {
                            fileChunk = int.Parse(srdManifest.Value);
                        }
                        // The chunk size is read only when DoValidateCacheTotalFileSize() allows
                        // it; otherwise it stays as it was (null at the start).
                        if(srdManifest.MoveToAttribute("filechunksize") && DoValidateCacheTotalFileSize())
                        {
                            fileChunkSize = Int64.Parse(srdManifest.Value);
                        }
                        if (srdManifest.MoveToAttribute("zip"))
                        {
                            // The number is cast to ZipTypes without a range check.
                            ZipType = (ZipTypes)int.Parse(srdManifest.Value);
                        }

                        basePath = string.Empty;
                        // A non-empty basepath attribute wins; otherwise the application's base
                        // path is used.
                        if (srdManifest.MoveToAttribute("basepath") && !string.IsNullOrEmpty(srdManifest.Value))
                        {
                            basePath = (string)srdManifest.Value;
                        }
                        else
                        {
                            basePath = remoteManifest.BasePath;
                        }

                        //create an FileStruct object to pass stuff to Autoloader Companion
                        FileStruct flsUpdateFile = new FileStruct();
                        flsUpdateFile.FileName = fileName;
                        flsUpdateFile.FileSize = fileSize;
                        flsUpdateFile.FileChunk = fileChunk;
                        flsUpdateFile.FileChunkSize = fileChunkSize;
                        flsUpdateFile.BasePath = basePath;
                        flsUpdateFile.Version = version;
                        flsUpdateFile.ZipType = ZipType;
                        flsUpdateFile.UnversionedFile = (version == "none");
                        // Presence is checked at rootDirectory plus the file name, without the
                        // base path.
                        flsUpdateFile.FileExistsOnLocalMachine = System.IO.File.Exists(rootDirectory + "\\" + fileName);

                        //search the local manifest for the file's name, and version number
                        string FileToCheck = flsUpdateFile.BasePath + flsUpdateFile.FileName;
                        // Keeps the text from the last backslash onward, including that backslash,
                        // then adds a suffix for the compression type. For example, base path
                        // "\Bin" and file "\a.dll" with Zip give "\a.dll.zip.". A path with no
                        // backslash makes LastIndexOf return -1, and Substring then throws.
                        string FileName = FileToCheck.Substring(FileToCheck.LastIndexOf("\\"));
                        switch (flsUpdateFile.ZipType)
                        {
                            case ZipTypes.Zip:
                                FileName = FileName + ".zip.";

                                break;
                            case ZipTypes.Compression:
                                FileName = FileName + ".cmp.";
                                break;
                            case ZipTypes.GZip:
                                FileName = FileName + ".gz.";
                                break;
                        }
                        // For an unversioned file, true means it exists on disk. For a versioned
                        // file, true means the local manifest lists it.
                        var updateFile = (flsUpdateFile.Version == "none") ? System.IO.File.Exists(rootDirectory + "\\" + fileName) : manifestVersions.ContainsKey(flsUpdateFile.FileName.ToLower());
                        // For example, server version "2.0" against local "1.0" gives true. An
                        // unversioned file that exists on disk gives false, and a versioned file
                        // missing from the local manifest gives true.
                        bool FileNeedsUpdated = (!updateFile || (flsUpdateFile.Version != "none" && flsUpdateFile.Version != (string)manifestVersions[flsUpdateFile.FileName.ToLower()]));
                        // The cache is always checked when the role populates the full cache.
                        // Otherwise it is checked only for a file that needs updating, when the
                        // cache check is not turned off, and then either when running as a
                        // service, while no download has been found yet, or in cache-only mode.
                        // Once downloadsAvailable turns true, later files outside a service are
                        // checked only in cache-only mode.
                        bool CacheValidationNeeded = (this.m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache ||
                                                      (FileNeedsUpdated && !SkipManifestCacheCheck && ((RunningFromService || !downloadsAvailable) ? true : updateFromCacheOnly)));

                        if (this.m_bForCacheManager)
                        {
                            CacheValidationNeeded = false; //CacheManager has its own mechanism for determining whether or not a file needs to be cached
                        }

                        bool cacheNeedsUpdated = false;

                        // IsCacheDataValid fills this list; thanks to short-circuiting it is
                        // called only when CacheValidationNeeded is true.
                        List<string> cacheRetrievalErrors = new List<string>();
                        //if they don't have( or have an incorrect copy), validate the cache
                        if(CacheValidationNeeded && this.m_oDataAccessModule.IsCacheDataValid(flsUpdateFile.BasePath + flsUpdateFile.FileName, FileName, flsUpdateFile.FileChunk, flsUpdateFile.Version,
                            flsUpdateFile.FileChunkSize, ref cacheRetrievalErrors, false) != AutoloaderCacheCode.valid)
                        {
                            // Only callers that are not running as a service learn that downloads
                            // are available.
                            if (!RunningFromService)
                            {
                                if (FileNeedsUpdated)
                                {
                                    downloadsAvailable = true;
                                }
                            }
                            // A cache miss forces the file into the list when the role populates
                            // the full cache, or when a service finds that the file needs
                            // updating.
                            if(this.m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache || (RunningFromService && FileNeedsUpdated != false))
                            {
                                cacheNeedsUpdated = true;
                            }
                            if (updateFromCacheOnly)
                            {
                                if (FileNeedsUpdated) //no point reporting a missing cache if we don't need to update the file...
                                {
                                    // Each entry is the integer value of getAppFiles, a colon, the
                                    // cache name built above, and a newline.
                                    errorMessages += ((int)AutoLoaderServerSideUpdateTypes.getAppFiles).ToString() + ":" + FileName + "\n";
                                    failedSections = failedSections | AutoloaderSectionsThatCanFail.ApplicationFiles;
                                }
                            }
                        }
                        // Adds one error per message to the CacheValidation record. Nothing is
                        // recorded when the caller passed no record list.
                        if (CacheValidationNeeded && cacheValidationErrors != null && cacheRetrievalErrors.Count > 0) //update the error records with the missing chunked files
                        {
                            foreach (string chunkErrorMessage in cacheRetrievalErrors)
                            {
                                //find the existing error record
                                var cacheErrorRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(AutoloaderLib.UpdateTypes.CacheValidation));
                                cacheValidationErrors.RecordUpdateError(cacheErrorRecord, chunkErrorMessage);
                            }
                        }

                        // Outside a service, every file that needs updating is added, whether or
                        // not its cache entry is valid.
                        if (!RunningFromService)
                        {
                            if (FileNeedsUpdated)
                            {
                                cacheNeedsUpdated = true;
                            }
                        }

                        if (cacheNeedsUpdated) //if a file is not in the cache, then force it into the download manifest
                        {
                            // The lookup uses the uppercased file name, so a skip request or a
                            // name not found in AutoloaderFiles lets the file through.
                            if (skipAutoloaderUpdater || !AutoloaderFiles.Contains(flsUpdateFile.FileName.ToUpper()))
                            {
                                retVal.Add(flsUpdateFile);
                            }
                            else
                            {
                                autoloaderUpdatesNeeded = true;
                            }
                        }

                        // The partial list is returned at once; the caller drops it and builds an
                        // Autoloader-update manifest instead.
                        if (autoloaderUpdatesNeeded) //stop everything, start over so we make sure we catch everything
                        {
                            break;
                        }

                        //reset the local version marker
                        version = "none";
                    }
                }
            }


            return retVal;

        }

        /// <summary>
        /// Same as the four-argument overload with skipPKUpdate set to false.
        /// </summary>
        public String CreateAutolaoderManifest(String remoteBraberenManifest, ArrayList alChanges, bool skipAuoloaderUpdater)
        {
            return this.CreateAutolaoderManifest(remoteBraberenManifest, alChanges, skipAuoloaderUpdater, false);
        }
        /// <summary>
        /// Forwards to CreateAutoloaderManifest with no AutoloaderLib and null record lists,
        /// discarding the download flag, error text and failed sections.
        /// </summary>
        public String CreateAutolaoderManifest(String remoteBraberenManifest, ArrayList alChanges, bool skipAutoloaderUpdater, bool skipPKUpdate)
        {
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList errorList = null;
            Autoloader.Shared.AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords = null;

            bool dummy = false;
            string errDummy = string.Empty;
            AutoloaderSectionsThatCanFail dummy2 = AutoloaderSectionsThatCanFail.None;
            return this.CreateAutoloaderManifest(remoteBraberenManifest, alChanges, skipAutoloaderUpdater, skipPKUpdate, null, ref dummy, ref errDummy, ref dummy2, ref errorList, ref obtainBraberenPasswordRecords);
        }
        #endregion
    }
}
