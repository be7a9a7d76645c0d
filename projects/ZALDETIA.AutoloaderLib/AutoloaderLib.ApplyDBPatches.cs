/*
 * Keeps the autoloader's local databases in step with downloaded product knowledge (PK). It
 * prepares each PK folder's local database by patching it, copying it or linking it from an
 * earlier PK folder. It also reads and writes the local tables that track versions, brands, DLL
 * lists and centralized filtering rule versions. Most database methods open their own connection
 * from DBFactory with m_eDataProviderType and Connection_String, which UpdateDataProviderType
 * rebuilds after picking the SQLCE or Access file. Upserts share one pattern: fill a DataSet from
 * a select, change or add a row, then let an adapter with a command builder write it back. Server
 * queries go through m_oDataAccessModule, which is created on first use and needs a valid session.
 * Most failures are logged through oLogUtil and reported as false, null or an empty result.
 */
namespace ZALDETIA.AutoloaderLib {
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Data;
    using System.Data.Common;
    using System.Diagnostics;
    using System.IO;
    using System.Xml;
    using System.Xml.Schema;
    using System.Xml.XPath;
    using System.Xml.Serialization;
    using System.Reflection;
    using System.Security.Cryptography;
    using System.Runtime.InteropServices;

    public partial class AutoloaderLib
    {
        // Applies PK Information to a local PK database (previously PKInfo.dat file) and other DB updating tasks performed after PK and Versions files are downloaded
        public bool ApplyDBPatches(int PKVersion, string WorkingPath, string sBrandName, int iBrandID, int PreviousBrandVersion, int brandPKVersion)
        {
            // Returns false only when patching fails or an exception is thrown; every other path
            // returns true, including a missing source database. There are three outcomes:
            // patching when a Patches folder exists under the destination, copying the database
            // file, or creating a directory symbolic link. The flags set below decide which one
            // runs.
            bool bRetVal = true;
            string sBrandNameForDB = string.Empty;
            string message = string.Empty;
            // A brand name that already starts with a backslash is not added at all, so the
            // unbranded pk folder is used, just as for a null or empty name. For BrandX the suffix
            // becomes \BrandX and the log text gains " using brand BrandX".
            if (!string.IsNullOrEmpty(sBrandName) && (!sBrandName.StartsWith("\\"))) // BrandName was passed in, we need to update a brand-specific local database
            {
                sBrandNameForDB = "\\" + sBrandName;
                message = " using brand " + sBrandName;
            }
            try
            {
                // Example: RootDirectory R, WorkingPath W, PKVersion 12 and brand BrandX give
                // R\W\pk12\BrandX. The source folder built below follows the same pattern with the
                // source PK number.
                string sDestinationDBPKFolder = RootDirectory + "\\" + WorkingPath + "\\pk" + PKVersion.ToString() + sBrandNameForDB;
                bool bWasDownloadedViaPatching = Directory.Exists(sDestinationDBPKFolder + "\\Patches"); // if there's a Patches folder, we patch, if not we copy or create link
                // With no Patches folder, a destination that already holds an .mdb or .db3
                // database is treated as finished, and the method returns true without touching
                // it. A Patches folder forces the work below even if a database is already
                // present.
                if (!bWasDownloadedViaPatching)
                {
                    if (File.Exists(sDestinationDBPKFolder + "\\ParadigmPlus.mdb") || File.Exists(sDestinationDBPKFolder + "\\ParadigmPlus.db3"))
                    {
                        this.oLogUtil.PostMessage("No patching or database copying required for PK " + PKVersion.ToString() + message, "AutoloaderLib.ApplyDBPatches");
                        return true;
                    }
                }

                // When PreviousBrandVersion is 0, this looks up the highest PKVersion below
                // PKVersion in the local Versions table. Any other value is used as given.
                int iSourcePKVersion = GetActualSourcePKVersion(PreviousBrandVersion, PKVersion, iBrandID);
                string sSourceDBPKFolder = RootDirectory + "\\" + WorkingPath + "\\pk" + iSourcePKVersion.ToString() + sBrandNameForDB;

                // Despite its name, true here selects copying the database file and false selects
                // trying a directory symbolic link. It is false only when all four of these hold:
                // OS major version 6 or later, a non-empty brand name, brandPKVersion different
                // from PKVersion, and no Patches folder. Example: brand BrandX, brandPKVersion 10
                // and PKVersion 12 with no Patches folder on a version 6 OS give false, so a link
                // is attempted.
                bool bUseCreateSymbolicLink = Environment.OSVersion.Version.Major < 6 || string.IsNullOrEmpty(sBrandName) || brandPKVersion == PKVersion || bWasDownloadedViaPatching ? true : false;        

                // The message follows the flags: patching if a Patches folder exists, otherwise
                // link when the flag is false and copy when it is true.
                this.oLogUtil.PostMessage(bWasDownloadedViaPatching ? "Patching PK " + PKVersion.ToString() + message + " from PK " + iSourcePKVersion.ToString() : (!bUseCreateSymbolicLink ? "Begin create symbolic link of PK " + PKVersion.ToString() + message + " from PK " + iSourcePKVersion.ToString() : "Copy local database for PK " + PKVersion.ToString() + message + " from PK " + iSourcePKVersion.ToString()), "AutoloaderLib.ApplyDBPatches");
                
                // The .mdb file is looked for first, so a source folder holding both files uses
                // the .mdb. The flag handed to DBPatch is true only for the .db3 file, and the
                // same file name is used at the destination.
                bool bSourcePKInfoIsSQLCE = false;
                string sFileName;
                if (File.Exists(sSourceDBPKFolder + "\\ParadigmPlus.mdb"))
                {
                    sFileName = "ParadigmPlus.mdb";
                    bSourcePKInfoIsSQLCE = false;
                }
                else if (File.Exists(sSourceDBPKFolder + "\\ParadigmPlus.db3"))
                {
                    sFileName = "ParadigmPlus.db3";
                    bSourcePKInfoIsSQLCE = true;
                }
                else
                {
                    // A missing source database is logged but still returns true, so the PK
                    // download goes on without a local database in this folder.
                    this.oLogUtil.PostMessage("Cannot locate source local database for pk " + iSourcePKVersion.ToString() + message + " in " + sSourceDBPKFolder, "AutoloaderLib.ApplyDBPatches");
                    this.oLogUtil.PostMessage("Continuing with PK download. This PK may need to be redownloaded in the future.", "AutoloaderLib.ApplyDBPatches");
                    return true;
                }

                if (!bUseCreateSymbolicLink)
                {
                    // The destination folder path is passed first and the source folder second;
                    // the log below describes the result as a link from destination to source. No
                    // destination folder is created beforehand on this path.
                    bool success = CreateSymbolicLink(sDestinationDBPKFolder, sSourceDBPKFolder, 1);
                    // A failed link flips the flag, so the copy branch below runs instead and the
                    // closing log reports a copy.
                    bUseCreateSymbolicLink = !success;
                    if (!success)
                    {
                        // The last Win32 error is read straight after the call, before the logging
                        // calls run other code that could change it.
                        int error = Marshal.GetLastWin32Error();
                        this.oLogUtil.PostMessage("The symbolic link could not be created from " + sDestinationDBPKFolder + " to " + sSourceDBPKFolder, "AutoloaderLib.ApplyDBPatches");
                        this.oLogUtil.PostMessage("Create Symbolic Link returned with error code: " + error, "AutoloaderLib.ApplyDBPatches");
                        this.oLogUtil.PostMessage("Copy local database for PK " + PKVersion.ToString() + message + " from PK " + iSourcePKVersion.ToString(), "AutoloaderLib.ApplyDBPatches");
                    }
                }

                if (bUseCreateSymbolicLink)
                {
                    // On the patching path the Patches folder already exists, so its parent does
                    // too; only a copy into a new folder needs the folder created.
                    if (!bWasDownloadedViaPatching)
                    {
                        if (!Directory.Exists(sDestinationDBPKFolder))
                        {
                            Directory.CreateDirectory(sDestinationDBPKFolder);
                        }
                    }

                    // Overwrite is on, so any file of that name in the destination is replaced. On
                    // the patching path this puts a fresh copy of the source database in place
                    // before the patches are applied to it. PKInfo.dat is copied only when the
                    // source has one.
                    File.Copy(sSourceDBPKFolder + "\\" + sFileName, sDestinationDBPKFolder + "\\" + sFileName, true);
                    if (File.Exists(sSourceDBPKFolder + "\\PKInfo.dat"))
                    {
                        File.Copy(sSourceDBPKFolder + "\\PKInfo.dat", sDestinationDBPKFolder + "\\PKInfo.dat", true);
                    }
                }

                if (bWasDownloadedViaPatching)
                {
                    // Every .zip file in the Patches folder is handed to DBPatch along with the
                    // destination database that was just copied.
                    string[] DBPatchFiles = Directory.GetFiles(sDestinationDBPKFolder + "\\Patches", "*.zip");
                    DBPatch dbPatch = new DBPatch(sDestinationDBPKFolder + "\\" + sFileName, DBPatchFiles, bSourcePKInfoIsSQLCE);
                    if (dbPatch.ApplyPatches())
                    {
                        // The Patches folder is deleted only when ApplyPatches returns true. On
                        // failure it stays, so a later call sees it again and takes the patching
                        // path.
                        Directory.Delete(sDestinationDBPKFolder + "\\Patches", true);
                    }
                    else
                    {
                        bRetVal = false;
                        this.oLogUtil.PostMessage("Patching " + sFileName + " for pk " + PKVersion.ToString() + message + " failed", "AutoloaderLib.ApplyDBPatches");
                    }
                }
                else if (bUseCreateSymbolicLink)
                {
                    // Inject.dat is copied only on the copy path; it is not copied after patching
                    // or linking.
                    if (File.Exists(sSourceDBPKFolder + "\\Inject.dat"))
                    {
                        File.Copy(sSourceDBPKFolder + "\\Inject.dat", sDestinationDBPKFolder + "\\Inject.dat", true);
                    }
                }

                // The last branch is reached whenever the first two are not taken, so exactly one
                // suffix is added.
                string sLogMessage = "Finished ";
                if (bWasDownloadedViaPatching)
                {
                    sLogMessage += "patching process";
                }
                else if (bUseCreateSymbolicLink)
                {
                    sLogMessage += "copy process";
                }
                else if (!bUseCreateSymbolicLink)
                {
                    sLogMessage += "create symbolic link";
                }

                this.oLogUtil.PostMessage(sLogMessage, "AutoloaderLib.ApplyDBPatches");
            }
            catch (Exception ex)
            {
                // Any exception from the lookup, directory, copy or patch calls is logged with its
                // source, stack trace and inner exception, and the result becomes false.
                this.oLogUtil.PostMessage("Local database update failed: " + ex.Message + ex.Source + ex.StackTrace, "AutoloaderLib.ApplyDBPatches");
                if (ex.InnerException != null)
                {
                    this.oLogUtil.PostMessage("Local database update inner exception: " + ex.InnerException.Message + ex.InnerException.Source + ex.InnerException.StackTrace, "AutoloaderLib.ApplyDBPatches");
                }

                bRetVal = false;
            }
            return bRetVal;
        }

        // source PK version must be 0 if unknown
        private int GetActualSourcePKVersion(int KnownSourcePKVersion, int CurrentPKVersion, int iBrandID)
        {
            // A nonzero KnownSourcePKVersion is returned unchanged without opening a connection.
            // For 0, the result stays 0 when the query finds no earlier version.
            int iSourcePKVersion = KnownSourcePKVersion;
            if (KnownSourcePKVersion == 0)
            {
                using (DbConnection conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String))
                {
                    conn.Open();
                    // The descending order makes the first row the highest earlier PK version for
                    // this configurator. Example: current version 12 with local versions 9, 10 and
                    // 11 returns 11. The {0} slot gets "1" for OleDb and "(1)" otherwise, giving
                    // TOP 1 or TOP (1) to match the provider's SQL dialect.
                    string sSQL = "select top {0} PKVersion from Versions where ConfiguratorID = " + DBFactory.GetGuidSyntax(this.m_eDataProviderType, this.ConfiguratorID) + " and PKVersion < " + CurrentPKVersion.ToString() + " order by PKVersion desc";
                    DbCommand cmd = DBFactory.GetCommand(this.m_eDataProviderType, string.Format(sSQL, this.m_eDataProviderType == DataProviderType.OleDb ? "1" : "(1)"), conn);
                    cmd.CommandType = CommandType.Text;
                    DbDataReader reader = cmd.ExecuteReader();
                    using (reader)
                    {
                        // Only the first row is read.
                        if (reader.Read())
                        {
                            iSourcePKVersion = reader.GetInt32(0);
                        }
                    }
                }
            }
            return iSourcePKVersion;
        }

       
        // retrieve all related Product versions based on a List of Version Ids
        public bool GetAllRelatedVersions(List<Guid> VersionsToProcess, ref List<Guid> VersionIDList)
        {
            // The data access module is created on first use and then reused by the other
            // overloads.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // An invalid session returns false without a log entry, unlike a server failure below.
            if (!IsSessionIdValid())
            {
                return false;
            }

            // VersionIDList is passed on by reference together with the configurator, update
            // server and session. Only AUTOLOADER_SUCCESSFUL returns true; any other code is
            // logged against UpdateServer.
            ZALDETIA.Autoloader.AutoloaderReturnCode returnCode = this.m_oDataAccessModule.GetAllRelatedVersions(ref VersionIDList, ConfiguratorID, VersionsToProcess, UpdateServer, SessionID);
            if (returnCode == ZALDETIA.Autoloader.AutoloaderReturnCode.AUTOLOADER_SUCCESSFUL)
            {
                return true;
            }

            this.oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetAllRelatedVersions1");
            return false;
        }

        //retrieve all related Product versions based on a PK Version Number
        public bool GetAllRelatedVersions(int RootPKVersionNumber, ref List<int> VersionIDList)
        {
            // This follows the same sequence as the Guid overload, but is keyed by one root PK
            // version number and fills a list of integers.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            if (!IsSessionIdValid())
            {
                return false;
            }

            ZALDETIA.Autoloader.AutoloaderReturnCode returnCode = this.m_oDataAccessModule.GetAllRelatedVersions(ref VersionIDList, ConfiguratorID, RootPKVersionNumber, UpdateServer, SessionID);
            if (returnCode == ZALDETIA.Autoloader.AutoloaderReturnCode.AUTOLOADER_SUCCESSFUL)
            {
                return true;
            }

            this.oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetAllRelatedVersions2");
            return false;
        }

        // retrieve all related Product versions based on one or more PK Version Numbers, returns a serialized string that must be deserialised
        public bool GetAllRelatedVersions3Serialized(int[] PKVersions, out string SerializedVersionIDList, bool RetrieveVersionIDs)
        {
            // The out string is set to empty first, so callers get a defined value when the
            // session check or the server call fails.
            SerializedVersionIDList = string.Empty;
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            if (!IsSessionIdValid())
            {
                return false;
            }

            // RetrieveVersionIDs is forwarded and the last argument is null. The result is a
            // serialized string the caller has to turn back into objects, as
            // GetAllRelatedVersions3 does.
            ZALDETIA.Autoloader.AutoloaderReturnCode returnCode = this.m_oDataAccessModule.GetAllRelatedVersions3(ref SerializedVersionIDList, ConfiguratorID, PKVersions, UpdateServer, SessionID, RetrieveVersionIDs, null);
            if (returnCode == ZALDETIA.Autoloader.AutoloaderReturnCode.AUTOLOADER_SUCCESSFUL)
            {
                return true;
            }

            this.oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer, "AutoloaderLib.GetAllRelatedVersions3Serialized");
            return false;
        }

        // retrieve all related Product versions based on one or more PK Version Numbers
        public bool GetAllRelatedVersions3(int[] PKVersions, out PKBrandDependenciesList VersionIDList, bool RetrieveVersionIDs)
        {
            // VersionIDList stays null on failure. On success, a new PKBrandDependenciesList is
            // filled from the string by LoadSerialization.
            VersionIDList = null;
            string SerializedVersionIDList;
            
            bool bSuccess = GetAllRelatedVersions3Serialized(PKVersions, out SerializedVersionIDList, RetrieveVersionIDs);
            
            if (bSuccess)
            {
                VersionIDList = new PKBrandDependenciesList();
                VersionIDList.LoadSerialization(SerializedVersionIDList);
            }

            return bSuccess;
        }

        /// <summary>
        /// Inserts one row holding the rule's BrandID and Version through named parameters. success
        /// is set only after ExecuteNonQuery returns, so any exception from opening or executing is
        /// logged and gives false. The per-brand cache used by
        /// GetCentralizedFilteringRuleVersionForBrand is not touched here.
        /// </summary>
        public bool InsertCenteralizedProductFilteringRule(ZipFileStruct filteringRule)
        {
            bool success = false;

            try
            {
                using (DbConnection conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String))
                {
                    conn.Open();
                    string sql = @"INSERT INTO CentralizedProductFilterRuleVersions (BrandID, VersionNumber) VALUES (@BrandID, @VersionNumber)";

                    using (DbCommand cmd = DBFactory.GetCommand(this.m_eDataProviderType, sql, conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add(DBFactory.GetParameter(this.m_eDataProviderType, "@BrandID", filteringRule.BrandID));
                        cmd.Parameters.Add(DBFactory.GetParameter(this.m_eDataProviderType, "@VersionNumber", filteringRule.Version));
                        cmd.ExecuteNonQuery();
                        success = true;
                    }
                }
            }
            catch (Exception ex)
            {
                this.oLogUtil.PostMessage("Failed to insert row for centeralized product filtering rule brandID " + filteringRule.BrandID + ": " + ex.Message, "AutoloaderLib.InsertCenteralizedProductFilteringRule");
            }

            return success;
        }

        public int GetCentralizedFilteringRuleVersionForBrand(int brandID)
        {
            // The versions are loaded on the first call and cached for the life of this instance.
            // versionsLoaded is set even when loading failed and returned an empty dictionary, so
            // later calls never query again.
            if (!this.versionsLoaded)
            {
                this.centralizedFilteringRuleVerions = GetCentralizedFilteringRuleVersions();
                this.versionsLoaded = true;
            }

            // A brand with no rule rows gives 0.
            if (this.centralizedFilteringRuleVerions.ContainsKey(brandID))
            {
                return this.centralizedFilteringRuleVerions[brandID];
            }

            return 0;
        }

        public string GetBackendNameFromBrandID(int brandID)
        {
            // Returns an empty string both when no row exists and on any other error, because the
            // not-found case is thrown and caught below.
            string backendName = string.Empty;

            try
            {
                using (DbConnection conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String))
                {
                    conn.Open();
                    string sql = "SELECT TOP(1) BrandName FROM  BrandVersions WHERE BrandID = " + brandID.ToString();

                    // TOP(1) is replaced by TOP 1, the Access form, when the connection string
                    // names an .mdb file. Here the dialect is chosen from the connection string
                    // rather than from m_eDataProviderType.
                    if (conn.ConnectionString.Contains(".mdb"))
                    {
                        sql = "SELECT TOP 1  BrandName FROM BrandVersions WHERE BrandID = " + brandID.ToString();
                    }                    

                    using (DbCommand cmd = DBFactory.GetCommand(this.m_eDataProviderType, sql, conn))
                    {
                        cmd.CommandType = CommandType.Text;

                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            if (dataReader.Read())
                            {
                                backendName = dataReader.GetString(0);
                            }
                            else
                            {
                                throw new Exception("Backend name not found in local database for " + brandID);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this.oLogUtil.PostMessage(string.Format("Failed to load the backendName for the brandID {0}: {1}", brandID, ex.Message), "AutoloaderLib.GetBackendNameFromBrandID");
            }

            return backendName;
        }

        private Dictionary<int, int> GetCentralizedFilteringRuleVersions()
        {
            // GROUP BY returns one row per brand with its highest version, so Add never sees a
            // duplicate key. Example: brand 5 with versions 1, 3 and 2 gives the entry 5 → 3. On
            // an exception, any rows added so far are kept and returned.
            Dictionary<int, int> centralizedFilteringRuleVersions = new Dictionary<int, int>();

            try
            {
                using (DbConnection conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String))
                {
                    conn.Open();

                    string sql = @"SELECT DISTINCT CPFRV.brandid, MAX(CPFRV.VersionNumber) AS maxversion 
                                  FROM CentralizedProductFilterRuleVersions CPFRV 
                                  GROUP BY CPFRV.brandid
                                  ORDER BY CPFRV.brandid ";

                    using (DbCommand cmd = DBFactory.GetCommand(this.m_eDataProviderType, sql, conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader dataReader = cmd.ExecuteReader())
                        {
                            while (dataReader.Read())
                            {
                                centralizedFilteringRuleVersions.Add(dataReader.GetInt32(0), dataReader.GetInt32(1));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this.oLogUtil.PostMessage("Failed to load version numbers for centeralized product filtering rules: " + ex.Message, "AutoloaderLib.GetCentralizedFilteringRuleVersions");
            }

            return centralizedFilteringRuleVersions;
        }    

        // To be used after DBSchemaUpdater has run against Braberen.mdb
        public bool UpdateConfiguratorPKDLLVersions(PKDLLInfoList PKInfo, int PKVersion)
        {
            return true;
        }

        private void DeleteFromPKVersions(DbConnection conn, int iConfiguratorType, int PKVersion)
        {
        }

        /// <summary>
        /// Stores sVersionsXML as the DLL list for this configurator type and PKVersion, updating
        /// the first matching row or adding a new one.
        /// </summary>
        public bool UpdateConfiguratorPKDLLList(string sVersionsXML, int PKVersion)
        {
            string sSQL;
            DbCommand cmd;
            DbDataAdapter da;
            DataSet ds;
            DataRow dr;

            DbConnection conn = null;
            try
            {
                conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String);
                conn.Open();
                // The configurator type is looked up from ConfiguratorID; together with PKVersion
                // it selects the row.
                int iConfiguratorType = GetConfiguratorType(ConfiguratorID);

                sSQL = "select * from PKDLLList where ConfiguratorType = " + iConfiguratorType + " and PKVersion = " + PKVersion.ToString();

                cmd = DBFactory.GetCommand(this.m_eDataProviderType, sSQL, conn);
                cmd.CommandType = CommandType.Text;
                da = DBFactory.GetDataAdapter(this.m_eDataProviderType, cmd);
                // AddWithKey loads the table's primary key into the DataSet, which the generated
                // UPDATE needs to locate the row.
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                // The builder is created so that the adapter has INSERT and UPDATE commands built
                // from the select above for da.Update; the returned object is not kept.
                DBFactory.GetCommandBuilder(this.m_eDataProviderType, da);
                ds = new DataSet();

                da.Fill(ds, "PKDLLList");

                if (ds.Tables[0].Rows.Count > 0)
                {
                    dr = ds.Tables[0].Rows[0];
                }
                else
                {
                    dr = ds.Tables[0].NewRow();
                    // A new row takes the next ID from GetMaxIDForPKDLLList on the same open
                    // connection, rather than from the database generating one.
                    dr["ID"] = GetMaxIDForPKDLLList(conn);
                    dr["ConfiguratorType"] = iConfiguratorType;
                    dr["PKVersion"] = PKVersion;
                }
                dr["DLLListXML"] = sVersionsXML;

                // The new row is still detached at this point, so a zero count means it was
                // created above and must be added before Update can insert it.
                if (ds.Tables[0].Rows.Count == 0)
                {
                    ds.Tables[0].Rows.Add(dr);
                }

                // Update writes either the changed existing row or the added row.
                da.Update(ds, "PKDLLList");
                conn.Close();

                return true;
            }
            catch (Exception ex)
            {
                conn.Close();
                this.oLogUtil.PostMessage("Failed to update local database's Configurators table with latest product knowledge version: " + ex.Message, "AutoloaderLib.UpdateConfiguratorPKDLLList");
            }
            return false;
        }

        private string GetXMLForVersion(Guid versionID, int version, string workingPath, int pkVersion, int LocalDataAccessType)
        {
            // Builds a configuratorxml fragment without an XML declaration. AssemblyName,
            // ClassName, ConfiguratorName and ConfiguratorType are always written empty; the other
            // elements take the arguments and ConfiguratorID.
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;
            XmlWriter xmlWriter = XmlWriter.Create(sb, settings);
            xmlWriter.WriteStartElement("configuratorxml");
            xmlWriter.WriteStartElement("AssemblyName");
            xmlWriter.WriteString("");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("ClassName");
            xmlWriter.WriteString("");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("ConfiguratorName");
            xmlWriter.WriteString("");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("ConfiguratorType");
            xmlWriter.WriteString("");
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("versionid");
            xmlWriter.WriteString(versionID.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("configuratorid");
            xmlWriter.WriteString(ConfiguratorID.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("version");
            xmlWriter.WriteString(version.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("workingpath");
            xmlWriter.WriteString(workingPath);
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("pkversion");
            xmlWriter.WriteString(pkVersion.ToString());
            xmlWriter.WriteEndElement();
            xmlWriter.WriteStartElement("localdataaccesstype");
            // A value of -100 gives an empty element instead of the number.
            if (LocalDataAccessType == -100)
            {
                xmlWriter.WriteString("");
            }
            else
            {
                xmlWriter.WriteString(LocalDataAccessType.ToString());
            }

            xmlWriter.WriteEndElement();
            xmlWriter.WriteEndElement();
            // Flush and Close push the buffered output into sb before it is read.
            xmlWriter.Flush();
            xmlWriter.Close();

            return sb.ToString();
        }

        private int GetMaxIDForPKDLLList(DbConnection conn)
        {
            // Returns MAX(ID) + 1, or 1 when the table is empty and MAX yields NULL or no row
            // comes back. Example: a highest ID of 7 gives 8. The connection belongs to the caller
            // and stays open.
            int iMaxID = 0;
            DbCommand cmd = DBFactory.GetCommand(this.m_eDataProviderType, "select MAX(ID) from PKDLLList", conn);
            DbDataReader reader = cmd.ExecuteReader();
            if (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    // Convert.ToInt32 accepts whatever numeric type the provider returns for MAX.
                    iMaxID = Convert.ToInt32(reader[0]) + 1;
                }
                else
                {
                    iMaxID = 1;
                }
            }
            else
            {
                iMaxID = 1;
            }
            reader.Close();
            cmd.Dispose();
            return iMaxID;
        }

        public void UpdateDataProviderType(bool createLocalDBIfMissing)
        {
            // The SQLCE file wins when both files exist; the Access file is used only when no
            // SQLCE file is present.
            if (File.Exists(RootDirectory + BRABEREN_DB_SQLCE))
            {
                this.m_eDataProviderType = DataProviderType.SQLCE;
                this.DatabaseLocation = RootDirectory + BRABEREN_DB_SQLCE;
            }
            else if (File.Exists(RootDirectory + BRABEREN_DB_ACCESS))
            {
                this.m_eDataProviderType = DataProviderType.OleDb;
                this.DatabaseLocation = RootDirectory + BRABEREN_DB_ACCESS;
            }
            else if (createLocalDBIfMissing && m_bAllowConversionOfBraberenDatabase)
            {
                    PostMessageToLogFile("Local database is missing", "UpdateDataProviderType");
                    if (File.Exists(RootDirectory + BRABEREN_DB_SQLCE_BLANK))
                    {
                        PostMessageToLogFile("Attempting to create new local database", "UpdateDataProviderType");

                        string dbPassword = BLANKBRABEREN_DB_PASSWORD;
                        // The work is done under temporary names, so the final database and
                        // password file names appear only after the schema version entries are
                        // written.
                        if (File.Exists(RootDirectory + BRABEREN_DB_TEMP_SQLCE))
                        {
                            File.Delete(RootDirectory + BRABEREN_DB_TEMP_SQLCE);
                        }
                        File.Copy(RootDirectory + BRABEREN_DB_SQLCE_BLANK, RootDirectory + BRABEREN_DB_TEMP_SQLCE, true);

                        // The blank template's password goes into the temporary password file,
                        // which is moved to its final name below.
                        LocalDatabaseHelper.SaveBraberenLocalDBPasswordToFile(RootDirectory + "\\Braberen-temp.dat", dbPassword);

                        bool success;
                        // Schema update information is read for the temporary file. A null result
                        // or a false success flag throws, and this method does not catch it.
                        VersionsSetList DBUpdateInformation = GetBraberenDatabaseSchemaUpdateInformation(out success, RootDirectory + BRABEREN_DB_TEMP_SQLCE, RootDirectory + "\\DBSchemaUpdater.xml", null);

                        if ((DBUpdateInformation != null) && (success != false))
                        {
                            foreach (VersionsSet set in DBUpdateInformation)
                            {
                                // Only schema sets numbered 7 or lower are recorded in the new
                                // file. UpdateBraberenDB then runs against the file at its
                                // final name.
                                if (set.SetNumber <= 7)
                                {
                                    AddBraberenDatabaseVersionEntry(RootDirectory + BRABEREN_DB_TEMP_SQLCE, set);
                                }                                
                            }

                            // remove the older local database password file
                            if (File.Exists(RootDirectory + "\\Braberen.dat"))
                            {
                                File.Delete(RootDirectory + "\\Braberen.dat");
                            }

                            // The old password file is deleted first because File.Move fails when
                            // the destination exists. The SQLCE move likewise relies on the first
                            // branch having found no SQLCE file.
                            File.Move(RootDirectory + "\\Braberen-temp.dat", RootDirectory + "\\Braberen.dat"); // inject the password/key for the new local database
                            File.Move(RootDirectory + BRABEREN_DB_TEMP_SQLCE, RootDirectory + BRABEREN_DB_SQLCE); // point Braberen.sdf to the SQLCE local database

                            string tmpLogFileLoc;
                            // Schema updates run against the file at its final name; the log file
                            // location returned is not used.
                            UpdateBraberenDB(RootDirectory + BRABEREN_DB_SQLCE, RootDirectory, out tmpLogFileLoc);

                            m_eDataProviderType = DataProviderType.SQLCE;
                            DatabaseLocation = RootDirectory + BRABEREN_DB_SQLCE;
                            PostMessageToLogFile("Created new local database", "UpdateDataProviderType");
                        }
                        else
                        {
                            throw new Exception("Cannot obtain schema information from the new database.");
                        }
                    }
            }

            // This runs on every path that does not throw. The connection string is rebuilt from
            // the current provider and location, including values left from before when no
            // database file was found or created.
            this.Connection_String = DBFactory.GetConnectionString(m_eDataProviderType, DatabaseLocation, DBFactory.GetPassword(m_eDataProviderType, DatabaseLocation));
        }

        /// <summary>
        /// Converts the Access database to SQLCE in this order: back up the Access file, create a
        /// fresh SQLCE file from the blank template, copy the data, then rename it to the final
        /// SQLCE name. Only the final delete catches exceptions.
        /// </summary>
        public void ConvertBraberenDatabase(AutoloaderStatusThreadHelper ALThreadHelper, string dbPassword)
        {
            // A previous backup is removed first, then the Access database is zipped with the
            // backup password constant.
            if (File.Exists(RootDirectory + BRABEREN_DB_ACCESS_BACKUP))
            {
                File.Delete(RootDirectory + BRABEREN_DB_ACCESS_BACKUP);
            }

            Zip(RootDirectory + BRABEREN_DB_ACCESS, RootDirectory + BRABEREN_DB_ACCESS_BACKUP, BRABEREN_DB_ACCESS_BACKUP_PASSWORD);
            File.Copy(RootDirectory + BRABEREN_DB_SQLCE_BLANK, RootDirectory + BRABEREN_DB_TEMP_SQLCE, true);
            // Attributes are reset to Normal before the file is compacted and written to, which
            // clears any read-only flag carried over from the template.
            File.SetAttributes(RootDirectory + BRABEREN_DB_TEMP_SQLCE, FileAttributes.Normal);

            string sMessage = string.Empty;
            // CompactDatabase receives both the blank template's password and dbPassword; its
            // message output is not checked.
            DBFactory.CompactDatabase(DataProviderType.SQLCE, RootDirectory + BRABEREN_DB_TEMP_SQLCE, BLANKBRABEREN_DB_PASSWORD, dbPassword, out sMessage);

            // LocalBraberenDBCopy copies the Access data into the temporary SQLCE file using
            // dbPassword, and reports through the log and the thread helper.
            LocalBraberenDBCopy copier = new LocalBraberenDBCopy(RootDirectory + BRABEREN_DB_ACCESS, RootDirectory + BRABEREN_DB_TEMP_SQLCE, this.oLogUtil, ALThreadHelper, dbPassword);
            copier.CopyData();

            // File.Move fails if the SQLCE file already exists, so this expects no SQLCE database
            // at the final name.
            File.Move(RootDirectory + BRABEREN_DB_TEMP_SQLCE, RootDirectory + BRABEREN_DB_SQLCE);

            if (this.DeleteObsoleteFiles)
            {
                try
                {
                    File.Delete(RootDirectory + BRABEREN_DB_ACCESS);
                }
                catch
                {
                    // the file is locked because it's already in use by the application
                }
            }
        }

        public bool UpdateConfiguratorPKVersion(Guid versionID)
        {
            string sSQL;
            DbCommand cmd;
            DbDataAdapter da;
            DataSet ds;
            DataRow dr;

            DbConnection conn = null;
            try
            {
                conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String);
                conn.Open();
                // The configurator's row is selected by ConfiguratorID. When no row exists nothing
                // changes, Update has nothing to send, and the method still returns true.
                sSQL = "select * from Configurators where ConfiguratorID = '" + ConfiguratorID.ToString() + "'";

                cmd = DBFactory.GetCommand(this.m_eDataProviderType, sSQL, conn);
                cmd.CommandType = CommandType.Text;
                da = DBFactory.GetDataAdapter(this.m_eDataProviderType, cmd);
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                // As in UpdateConfiguratorPKDLLList, the key and the command builder let Update
                // write the changed CurrentVersion back.
                DBFactory.GetCommandBuilder(this.m_eDataProviderType, da);
                ds = new DataSet();

                da.Fill(ds, "Configurators");

                if (ds.Tables[0].Rows.Count > 0)
                {
                    dr = ds.Tables[0].Rows[0];
                    dr["CurrentVersion"] = versionID;
                }

                da.Update(ds, "Configurators");
                conn.Close();

                return true;
            }
            catch (Exception ex)
            {
                conn.Close();
                this.oLogUtil.PostMessage("Failed to update local database's Configurators table with latest product knowledge version: " + ex.Message, "AutoloaderLib.UpdateConfiguratorPKVersion");
            }
            return false;
        }
        
        public bool UpdateLocalDatabaseNewPKVersion(Guid versionID, int version, string workingPath, int pkVersion, int LocalDataAccessType, int PKType, int IncrementalPKType, int CompiledDLLType)
        {
            string sSQL;
            DbCommand cmd;
            DbDataAdapter da;
            DataSet ds;
            DataRow dr;

            DbConnection conn = null;
            try
            {
                conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String);
                conn.Open();
                // Selects the Versions row for versionID. With exactly one row it is updated in
                // place; otherwise a new row is filled, and it is added only when no row was
                // found.
                sSQL = "select * from Versions where VersionID = " + DBFactory.GetGuidSyntax(this.m_eDataProviderType, versionID);

                cmd = DBFactory.GetCommand(this.m_eDataProviderType, sSQL, conn);
                cmd.CommandType = CommandType.Text;
                da = DBFactory.GetDataAdapter(this.m_eDataProviderType, cmd);
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                DBFactory.GetCommandBuilder(this.m_eDataProviderType, da);
                ds = new DataSet();

                da.Fill(ds, "Versions");

                if (ds.Tables[0].Rows.Count == 1)
                {
                    dr = ds.Tables[0].Rows[0];
                }
                else
                {
                    dr = ds.Tables[0].NewRow();
                }
                dr["VersionID"] = versionID;
                dr["ConfiguratorID"] = ConfiguratorID;
                dr["Version"] = version;
                dr["WorkingPath"] = workingPath;
                dr["PKVersion"] = pkVersion;
                // The DataRow indexer throws for a column the table lacks, so these writes are
                // skipped on older schemas. Because they share one try, a missing
                // LocalDataAccessType column also skips the three columns after it.
                try
                {
                    dr["LocalDataAccessType"] = LocalDataAccessType;
                    dr["PKType"] = PKType;
                    dr["IncrementalPKType"] = IncrementalPKType;
                    dr["CompiledPKDLLType"] = CompiledDLLType;
                }
                catch
                { }                

                try
                {
                    // LastAccessed gets today's date with no time part; a missing column is
                    // ignored the same way.
                    dr["LastAccessed"] = DateTime.Today;
                }
                catch
                {
                }
                if (ds.Tables[0].Rows.Count == 0)
                {
                    ds.Tables[0].Rows.Add(dr);
                }
                da.Update(ds, "Versions");
                conn.Close();

                return true;
            }
            catch (Exception ex)
            {
                conn.Close();
                this.oLogUtil.PostMessage("Failed to update local database's Versions table with latest product knowledge version: " + ex.Message, "AutoloaderLib.UpdateLocalDatabaseNewPKVersion");
            }
            return false;
        }


        public BrandVersionList GetLocalBrandVersions(int ConfiguratorType, int PKVersion)
        {
            // Only BrandID and BrandName are read, and ConfiguratorType and PKVersion come from
            // the arguments; other BrandVersion fields keep their defaults. No rows gives an empty
            // list; any exception gives null.
            BrandVersionList lBrands = new BrandVersionList();
            string sSQL;
            DbConnection conn = null;
            DbCommand cmd;
            DbDataReader rd = null;

            try
            {
                conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String);
                conn.Open();
                sSQL = "SELECT BrandID, BrandName FROM BrandVersions WHERE ConfiguratorType = " + ConfiguratorType.ToString() + " AND PKVersion = " + PKVersion.ToString();

                cmd = DBFactory.GetCommand(this.m_eDataProviderType, sSQL, conn);
                cmd.CommandType = CommandType.Text;
                rd = cmd.ExecuteReader();
                while (rd.Read())
                {
                    BrandVersion oBrand = new BrandVersion();
                    oBrand.BrandID = Convert.ToInt32(rd["BrandID"]);
                    oBrand.BrandName = rd["BrandName"].ToString();
                    oBrand.ConfiguratorType = ConfiguratorType;
                    oBrand.PKVersion = PKVersion;
                    lBrands.Add(oBrand);
                }
                rd.Close();
                rd.Dispose();
                // rd is cleared after a normal close, so the finally block closes only a reader
                // left open by an exception.
                rd = null;         
            }
            catch
            {
                lBrands = null;
            }
            finally
            {
                if (rd != null)
                {
                    rd.Close();
                    rd.Dispose();
                }
                // The connection is closed if still open and disposed on every path.
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                        conn.Close();
                    }
                    conn.Dispose();
                }
            }
            return lBrands;
        }

        public bool UpdateLocalBrandVersions(BrandVersionList lBrands)
        {
            if (lBrands == null || lBrands.Count == 0)
            {
                // nothing to update
                return true;
            }
            string sSQL;
            DbConnection conn = null;
            DbCommand cmd;
            DbDataAdapter da;
            DataSet ds;
            DataRow dr;

            try
            {
                conn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String);
                conn.Open();
                // Existing rows for this configurator type and PK version are removed first, so
                // the list replaces them rather than adding to them. The select that follows loads
                // the table schema and key for the new rows.
                DeleteFromBrandVersions(conn, lBrands.ConfiguratorType, lBrands.PKVersion);
                sSQL = "SELECT * FROM BrandVersions WHERE ConfiguratorType = " + lBrands.ConfiguratorType.ToString() + " AND PKVersion = " + lBrands.PKVersion.ToString();

                cmd = DBFactory.GetCommand(this.m_eDataProviderType, sSQL, conn);
                cmd.CommandType = CommandType.Text;
                da = DBFactory.GetDataAdapter(this.m_eDataProviderType, cmd);
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                DBFactory.GetCommandBuilder(this.m_eDataProviderType, da);
                ds = new DataSet();

                da.Fill(ds, "BrandVersions");

                // Every row takes ConfiguratorType and PKVersion from the list itself, not from
                // the individual BrandVersion.
                foreach (BrandVersion oBrand in lBrands)
                {
                    dr = ds.Tables[0].NewRow();
                    dr["ConfiguratorType"] = lBrands.ConfiguratorType;
                    dr["PKVersion"] = lBrands.PKVersion;
                    dr["BrandID"] = oBrand.BrandID;
                    dr["BrandPKVersion"] = oBrand.BrandPKVersion;
                    dr["BrandName"] = oBrand.BrandName;
                    dr["PublishVersion"] = oBrand.PublishVersion;
                    dr["CanPurge"] = oBrand.CanPurge;
                    ds.Tables[0].Rows.Add(dr);
                }

                // Update inserts all the added rows. An exception anywhere is logged and returns
                // false, and the finally block closes the connection.
                da.Update(ds, "BrandVersions");
            }
            catch (Exception ex)
            {
                this.oLogUtil.PostMessage("Failed to update local database's BrandVersions table with latest product knowledge version: " + ex.Message, "AutoloaderLib.UpdateLocalBrandVersions");
                return false;
            }
            finally
            {
                if (conn != null)
                {
                    if (conn.State == ConnectionState.Open)
                    {
                        conn.Close();
                    }
                }
            }
            return true;
        }
    }
}
