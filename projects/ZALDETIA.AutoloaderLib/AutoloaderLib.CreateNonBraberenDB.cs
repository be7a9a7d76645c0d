/*
 * Manages the local databases the autoloader keeps next to its files. It creates a client database
 * by copying a blank template, and probes an existing client database, rebuilding it when the file
 * is missing or cannot be opened. It fetches and decrypts the database password from the server
 * and reads schema version numbers, both from the DBSchemaUpdater XML and from the DatabaseVersion
 * and DBVersions tables. It runs schema updates through a process assembly loaded at run time and
 * builds connection strings for the backend client databases. The static methods get their state
 * through the passed AutoloaderLib instance. The instance methods share DatabaseLocation,
 * RootDirectory, m_eDataProviderType, Connection_String and oLogUtil. A version set read from the
 * XML carries LocalCurrentVersion -1 until a local reading replaces it, and UpdateBraberenDB
 * relies on that marker.
 */
namespace ZALDETIA.AutoloaderLib
{
    #region Using Statements
    using System;
    using System.IO;
    using System.Xml;
    using System.Linq;
    using System.Data;
    using System.Data.SQLite;
    using System.Data.SqlClient;
    using System.Reflection;
    using System.Security;
    using System.Security.Cryptography;
    using System.Security.Cryptography.X509Certificates;
    using System.Collections.Generic;
    using System.DirectoryServices;
    using System.Data.Common;
    using System.Windows.Forms;
    using Microsoft.Win32;
    using Ionic.Zip;
    using ZALDETIA.Autoloader;
    using ZALDETIA.Autoloader.Shared;
    #endregion
    public partial class AutoloaderLib
    {
        #region Non-Braberen DB Update Methods
        //this function will copy the blank database file
        //next to the given location to create a blank database
        public static bool CreateNonBraberenDB(string sDatabaseLocation, AutoloaderLib oAutoloaderLib, VersionsSetList versionSets, ref AutoloaderServerSideUpdateRecordList autoloaderUpdateRecords, ref string sExceptionMessage, ref Exception oExceptionThrown, ref bool bObtainedVersionSets)
        {
            // The blank template is looked up in the same folder as the target file, so both paths
            // share this directory.
            string directory = Path.GetDirectoryName(sDatabaseLocation);
            string blankDatabaseName = null;

            // Only OleDb and SQLCE pick a template; any other provider leaves blankDatabaseName
            // null, and File.Exists(null) returns false, so that case is logged and returns false
            // below.
            switch (oAutoloaderLib.DataProviderType)
            {
                case DataProviderType.OleDb:
                    blankDatabaseName = directory + @"\BlankPKVendorClient.mdb";
                    break;
                case DataProviderType.SQLCE:
                    blankDatabaseName = directory + BRABEREN_DB_SQLCE_BLANK;
                    break;
            }

            // A missing template is the only path that returns false; every other outcome of this
            // method returns true.
            if (!File.Exists(blankDatabaseName))
            {
                oAutoloaderLib.PostMessageToLogFile(
                    blankDatabaseName + @" does not exist. On the server, this file must be added to the AutoloaderFiles table in the BrabeRen/FENMERO database and must be added to the list of exceptions in ManifestGenerator, such that the file downloads when AutoloaderUpdater runs.",
                    "Autoloader.UpdateBraberenDB");
                return false;
            }
            else
            {
                try
                {
                    // File.Copy is called without overwrite, so the target must not already exist;
                    // if it does, the copy throws and the catch block below runs.
                    System.IO.File.Copy(blankDatabaseName, sDatabaseLocation);

                    //blank version set writing is disabled for versions > 7
                    if (oAutoloaderLib.DataProviderType == DataProviderType.SQLCE)
                    {
                        string newPassword;
                        // The database path is passed as the brand argument, and the password
                        // method derives the brand from its file name; it throws when the server
                        // does not supply a password, which lands in the catch below.
                        string obtainedBraberenPassword = ObtainBraberenPasswordFromServer(oAutoloaderLib, autoloaderUpdateRecords, sDatabaseLocation);

                        // Compacting re-keys the copied file from the blank template's password to
                        // the server-issued one, so the file can only be opened with the new
                        // password after this step.
                        DBFactory.CompactDatabase(DataProviderType.SQLCE, sDatabaseLocation, BLANKBRABEREN_DB_PASSWORD, obtainedBraberenPassword, out newPassword);
                        // The .dat file is named after the database, e.g. C:\App\FooClient.sdf
                        // gives FooClient.dat in C:\App; the catch block deletes this same name.
                        oAutoloaderLib.CreateBraberenDatFile(directory,
                                                 Path.GetFileNameWithoutExtension(sDatabaseLocation) + ".dat",
                                                 obtainedBraberenPassword);

                        // Sets numbered 7 or lower get a version row written into the new file;
                        // higher sets are only marked -1, so a later update run starts them at
                        // version 1.
                        foreach (VersionsSet vers in versionSets)
                        {
                            if (vers.SetNumber <= 7)
                            {
                                oAutoloaderLib.AddBraberenDatabaseVersionEntry(sDatabaseLocation, vers);
                            }
                            else if (vers.SetNumber > 7)
                            {
                                vers.LocalCurrentVersion = -1;
                            }
                        }
                    }

                    // The local versions are read back from the new file; bObtainedVersionSets is
                    // set only when every earlier step in the try block succeeded.
                    versionSets = oAutoloaderLib.GetLocalBraberenDatabaseSchemaVersions(versionSets, sDatabaseLocation);
                    bObtainedVersionSets = true;
                }
                catch (Exception exception)
                {
                    // On any failure after the copy, both the partly built database and its .dat
                    // file are removed, so a half-keyed file is not left behind.
                    if (File.Exists(sDatabaseLocation))
                    {
                        File.Delete(sDatabaseLocation);
                    }

                    if (File.Exists(Path.Combine(directory, Path.GetFileNameWithoutExtension(sDatabaseLocation) + ".dat")))
                    {
                        File.Delete(Path.Combine(directory, Path.GetFileNameWithoutExtension(sDatabaseLocation) + ".dat"));
                    }

                    // The failure is reported only through these ref parameters, because the
                    // method still returns true after the catch.
                    sExceptionMessage = exception.Message + Environment.NewLine + "The local database has been deleted to avoid invalid data.";
                    oExceptionThrown = exception;
                }
            }

            // A true result means only that the template existed; callers must check
            // oExceptionThrown or sExceptionMessage to learn whether creation succeeded.
            return true;
        }

        //this method will validate that the vendor database can be opened
        //and recreate it from the blank database if not
        private static void CheckAndReCreateVenderDB(string sDatabaseLocation, VersionsSetList versionSets, AutoloaderLib oAutoloaderLib, ref AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
        {
            // Set when the client file is missing or cannot be opened; it stays false for any file
            // named Braberen.
            bool bRecreateClientDB = false;
            // The comparison is case-insensitive on the file name only, so any Braberen file in
            // any folder is never probed or recreated here.
            if (Path.GetFileNameWithoutExtension(sDatabaseLocation).ToLower() != "braberen")
            {
                if (!File.Exists(sDatabaseLocation))
                {
                    bRecreateClientDB = true;
                }
                else
                {
                    // The provider is inferred from the file itself, and the password is looked up
                    // for that path before an open is attempted.
                    DataProviderType Type = DBFactory.GetDataProviderType(sDatabaseLocation);
                    DbConnection objConnection = null;
                    try
                    {
                        string strPsSw = DBFactory.GetPassword(Type, sDatabaseLocation);
                        objConnection = DBFactory.GetConnection(Type, DBFactory.GetConnectionString(Type, sDatabaseLocation, strPsSw));
                        // Opening the connection is the whole health check: any exception, whether
                        // from the password lookup, the connection string or the open, marks the
                        // file for recreation.
                        objConnection.Open();
                    }
                    catch (Exception)
                    {
                        bRecreateClientDB = true;
                    }
                    finally
                    {
                        // The connection is closed whether the open succeeded or failed; a null
                        // check covers the case where GetConnection itself threw.
                        if (objConnection != null)
                        {
                            objConnection.Close();
                        }
                    }
                }
            }
            // A corrupt file is logged and deleted before the blank copy is made, because
            // File.Copy in the creation path will not overwrite an existing file.
            if (bRecreateClientDB)
            {
                if (File.Exists(sDatabaseLocation))
                {
                    oAutoloaderLib.PostMessageToLogFile(sDatabaseLocation + " is corrupt. It will be deleted and copied from BlankPKVendorClient.mdb.", "Autoloader.UpdateBraberenDB");
                    File.Delete(sDatabaseLocation);
                }
                else
                {
                    oAutoloaderLib.PostMessageToLogFile(sDatabaseLocation + " does not exist. It will be copied from BlankPKVendorClient.mdb.", "Autoloader.UpdateBraberenDB");
                }
                //overwrite this database with the blank
                CreateNonBraberenDB(sDatabaseLocation, versionSets, oAutoloaderLib, obtainBraberenPasswordRecords);
            }
        }
        #endregion

        #region Braberen DB Update Methods
        // Gets the password
        public static string ObtainBraberenPasswordFromServer(AutoloaderLib oAutoloaderLib, AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords, string brandName)
        {
            string sEncryptedPassword = string.Empty;
            // The update record for the password step is fetched by its UpdateTypes value. The
            // brand is the file name with every "Client" removed, e.g. C:\App\FooClient.sdf gives
            // Foo.
            AutoloaderServerSideUpdateRecord ObtainBraberenPasswordUpdateRecord = obtainBraberenPasswordRecords.GetUpdateRecord(Convert.ToInt32(UpdateTypes.ObtainBraberenPassword));
            //the brand is the database file name without the Client suffix
            ObtainBraberenPasswordUpdateRecord.RecordBrandProcessed(Path.GetFileNameWithoutExtension(brandName).Replace("Client", ""));

            //get the password through service transaction...
            if (oAutoloaderLib.DataAccessModule.GetBraberenDBPassword(out sEncryptedPassword, oAutoloaderLib.SessionID) == AutoloaderReturnCode.Success)
            {
                // The server returns Base64 text, which is decoded and then decrypted with the
                // Rijndael provider under BRABEREN_PASSWORD_KEY. A Base64 format error propagates
                // as an exception, and the record is not marked finished in that case.
                var encryptedPassword = new Data(Convert.FromBase64String(sEncryptedPassword));
                string sPassword = new Symmetric(Symmetric.Provider.Rijndael, true) { Key = new Data(BRABEREN_PASSWORD_KEY) }.Decrypt(encryptedPassword).Text;
                obtainBraberenPasswordRecords.RecordUpdateFinished(ObtainBraberenPasswordUpdateRecord);

                //return password decrypted
                return sPassword;
            }
            else if (oAutoloaderLib.DataAccessModule.GetBraberenDBPassword(out sEncryptedPassword, oAutoloaderLib.SessionID) == AutoloaderReturnCode.Success)
            {
                // Reached only when the first request did not return Success and the same request,
                // made once more, did; the decoding and recording steps match the first branch.
                var encryptedPassword = new Data(Convert.FromBase64String(sEncryptedPassword));
                string sPassword = new Symmetric(Symmetric.Provider.Rijndael, true) { Key = new Data(BRABEREN_PASSWORD_KEY) }.Decrypt(encryptedPassword).Text;
                obtainBraberenPasswordRecords.RecordUpdateFinished(ObtainBraberenPasswordUpdateRecord);

                //return password decrypted
                return sPassword;
            }
            else
            {
                // Both requests failed, so the error is recorded on the update record before
                // throwing; CreateNonBraberenDB catches this exception and cleans up.
                string sMessage = "Unable to obtain password information from the server";
                obtainBraberenPasswordRecords.RecordUpdateError(ObtainBraberenPasswordUpdateRecord, sMessage);

                throw new Exception(sMessage);
            }
        }

        //this function will return a list of all the <Version> elements
        //from the DB schema updater xml
        private static VersionsSetList ReadHighestVersionFromDBSchemaUpdaterXML(out bool SuccessfullyReadDBSchemaUpdaterXML, string DBSchemaUpdaterXMLFilePath)
        {
            // The out flag is cleared first, so any exception from Load leaves it false and makes
            // the method return null.
            SuccessfullyReadDBSchemaUpdaterXML = false;

            XmlDocument DbSchemaUpdater = new XmlDocument();
            // A null resolver stops the XmlDocument from fetching external DTDs or entities
            // referenced by the file.
            DbSchemaUpdater.XmlResolver = null;
            try
            {
                DbSchemaUpdater.Load(DBSchemaUpdaterXMLFilePath);
                SuccessfullyReadDBSchemaUpdaterXML = true;
            }
            catch
            {
                //do nothing.  false means that we couldn't do it
            }

            // A null result tells callers the XML could not be loaded, as opposed to an empty
            // list, which means it loaded but had no usable sets.
            if (!SuccessfullyReadDBSchemaUpdaterXML)
            {
                return null;
            }

            VersionsSetList SchemaUpdaterhighestVersions = new VersionsSetList();
            // The path is relative to the root element, so only Versions elements under a Database
            // child of the root are read.
            XmlNodeList DatabaseVersionsNodesList = DbSchemaUpdater.DocumentElement.SelectNodes("Database/Versions");
            foreach (XmlNode DatabaseVersionsNode in DatabaseVersionsNodesList)
            {
                XmlElement DatabaseVersionsElement = DatabaseVersionsNode as XmlElement;
                if (DatabaseVersionsElement != null)
                {
                    XmlNode DatabaseVersionsSetAttribute = DatabaseVersionsElement.Attributes.GetNamedItem("set");
                    // A Versions element without a set attribute counts as set 0, while one whose
                    // set value is not an integer is skipped entirely.
                    int iSetNumber = 0;
                    if (DatabaseVersionsSetAttribute == null)
                    {
                        iSetNumber = 0;
                    } // ( DatabaseVersionsSetAttribute == null
                    else
                    {
                        if (!Int32.TryParse(DatabaseVersionsSetAttribute.Value, out iSetNumber))
                        {
                            continue;
                        }
                    }

                    // Picks the last Version child in document order, not the largest number; e.g.
                    // Number values 1, 5, 3 give 3. A non-numeric Number on that element drops the
                    // whole set.
                    XmlElement LastVersion = DatabaseVersionsElement.SelectSingleNode("(Version)[last()]") as XmlElement;
                    if (LastVersion != null)
                    {
                        string SetNumber = LastVersion.GetAttribute("Number");
                        int iNumber;
                        if (Int32.TryParse(SetNumber, out iNumber))
                        {
                            VersionsSet oNewVersionSet = new VersionsSet();
                            oNewVersionSet.SetNumber = iSetNumber;
                            oNewVersionSet.HighestCurrentVersion = iNumber;
                            // -1 means the local version is not yet known; e.g. set="2" whose last
                            // Version is Number="9" yields SetNumber 2, HighestCurrentVersion 9,
                            // LocalCurrentVersion -1.
                            oNewVersionSet.LocalCurrentVersion = -1;

                            SchemaUpdaterhighestVersions.Add(oNewVersionSet);
                        }
                    }
                }
            }
            return SchemaUpdaterhighestVersions;
        }
        #endregion

        #region Generic DB Helper Methods
        public string GetPKVendorClientDBLocation(DataProviderType type, string backendName)
        {
            // Without a known Braberen location there is no folder to place the client database
            // in.
            if (DatabaseLocation == null)
            {
                return null;
            }

            string name = GetPKVendorClientMDBName(type, backendName);
            // Example: DatabaseLocation C:\App\Braberen.sdf and backend "Foo" give
            // C:\App\FooClient plus the provider's extension.
            return Path.GetDirectoryName(DatabaseLocation) + @"\" + name;
        }

        public string GetPKVendorClientMDBConnectionString(DataProviderType type, string backendName)
        {
            if (DatabaseLocation == null)
            {
                return null;
            }
            string path = GetPKVendorClientDBLocation(type, backendName);
            // The password is looked up for the same client path the connection string points at.
            return DBFactory.GetConnectionString(type, path, DBFactory.GetPassword(type, path));
        }

        public string GetPKVendorClientMDBName(DataProviderType type, string backendName)
        {
            // The extension is chosen by the provider type, so the same backend name gives
            // different file names for different providers.
            string extension = DBFactory.GetDbFileExtension(type, true);
            return backendName + "Client" + extension;
        }

        public bool ReportingDatabaseIsSQLite(string directory)
        {
            // Only the presence of Reporting.db3 in the folder is tested; the file is not opened.
            return File.Exists(Path.Combine(directory, "Reporting.db3"));
        }

        private int GetSQLiteCurrentDBVersion(string databaseName, string connectionString)
        {
            // Results: the highest CurrentVersion found, 0 if the reader returns no row, or -1
            // after any exception, which is also logged.
            int currentDBVersion = 0;

            try
            {
                using (SQLiteConnection connection = new SQLiteConnection(connectionString))
                {
                    connection.Open();
                    // MAX with no GROUP BY yields one row; on an empty table its value is NULL,
                    // which Convert.ToInt32 rejects, so the catch sets -1.
                    using (SQLiteCommand command = new SQLiteCommand("SELECT MAX(CurrentVersion) FROM DatabaseVersion", connection))
                    {
                        using (SQLiteDataReader dataReader = command.ExecuteReader())
                        {
                            if (dataReader.Read())
                            {
                                currentDBVersion = Convert.ToInt32(dataReader[0]);
                            }
                            else
                            {
                                currentDBVersion = 0;
                                oLogUtil.PostMessage("Failed to get local " + databaseName + " version",
                                    "AutoloaderLib.GetSQLiteCurrentDBVersion");
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // -1 separates an unreadable database from a real version number, which starts at
                // 0.
                currentDBVersion = -1;
                oLogUtil.PostMessage(
                    "Failed to read DatabaseVersion table from " + databaseName + ": " + exception.Message,
                    "AutoloaderLib.GetSQLiteCurrentDBVersion");
            }

            return currentDBVersion;
        }

        //this function will modify the Braberen database path and perform any applicable upates
        private bool UpdateBraberenDB(string databaseLocation, string RootDirectory, out string ErrorMessage)
        {
            // The error text stays empty whenever the method returns false for reasons other than
            // an exception, such as unreadable schema information.
            ErrorMessage = string.Empty;

            //Get DBSchemaUpdates.xml
            //First we need the DBSchemaUpdater.xml
            string DBSchemaUpdaterXMLFilePath = RootDirectory + "\\DBSchemaUpdater.xml";

            //Then we read the <Database> element from the xml
            bool bReadBraberenSchemaInfoSuccessfully = false;
            bool bAllDBUpdatingSuccessful = false;
            // Each returned set pairs the XML's highest version with the local one; a failed read
            // or null list makes the method return false.
            VersionsSetList BraberenSchemaVersions = GetBraberenDatabaseSchemaUpdateInformation(out bReadBraberenSchemaInfoSuccessfully, databaseLocation, RootDirectory + "\\DBSchemaUpdater.xml", null);

            //if not, we can't continue
            if (bReadBraberenSchemaInfoSuccessfully)
            {
                // got good DB version data..
                if (BraberenSchemaVersions != null)
                {
                    VersionsSetList versionSetsForDBUpdatesNeedApplying = new VersionsSetList();

                    foreach (VersionsSet eachSet in BraberenSchemaVersions)
                    {
                        // Sets whose local version equals the highest are kept as well, e.g.
                        // highest 12 and local 12 still run the process from 12 to 12; only sets
                        // where the local version is already higher are dropped.
                        if (eachSet.HighestCurrentVersion >= eachSet.LocalCurrentVersion)
                        {
                            versionSetsForDBUpdatesNeedApplying.Add(eachSet);
                        }
                    }

                    // With nothing to apply, the database counts as up to date and the result is
                    // true.
                    if (versionSetsForDBUpdatesNeedApplying.Count > 0)
                    {
                        ///////////////////////////
                        //Loading AutoloaderProcess.dll
                        ///////////////////////////
                        string ProcessAssemblyFilePath = RootDirectory + @"\AutoloaderProcess.dll";

                        //row updates script executed after all schema updates
                        string DBRowsUpdaterXMLFilePath = RootDirectory + @"\DBRowsUpdater.xml";

                        // The assembly is loaded from the root directory by path, so a missing or
                        // unloadable DLL is caught and its exception text becomes ErrorMessage.
                        IAutoloaderProcess ProcessDll = null;
                        try
                        {
                            // The assembly must expose ZALDETIA.Autoloader.PostProcess implementing
                            // IAutoloaderProcess. CreateInstance returns null if the type is
                            // absent, which skips all updates and returns false with no
                            // ErrorMessage.
                            ProcessDll = (IAutoloaderProcess)Assembly.LoadFrom(ProcessAssemblyFilePath).CreateInstance("ZALDETIA.Autoloader.PostProcess");
                        }
                        catch (System.Exception ex)
                        {
                            bAllDBUpdatingSuccessful = false;
                            ProcessDll = null;
                            ErrorMessage = ex.ToString();
                        }

                        if (ProcessDll != null)
                        {
                            // Sets run in list order, and the loop stops at the first set that
                            // reports failure, so later sets are left unapplied.
                            foreach (VersionsSet eachVersionSet in versionSetsForDBUpdatesNeedApplying)
                            {
                                try
                                {
                                    int iStartingDBVersion;
                                    // -1 marks a set with no local record, as set by
                                    // ReadHighestVersionFromDBSchemaUpdaterXML or by
                                    // CreateNonBraberenDB for sets above 7, so its updates
                                    // start at version 1.
                                    if (eachVersionSet.LocalCurrentVersion == -1)
                                    {
                                        iStartingDBVersion = 1;
                                    }
                                    else
                                    {
                                        iStartingDBVersion = eachVersionSet.LocalCurrentVersion;
                                    }
                                    // Each call passes both XML paths, the start and end versions
                                    // and the set number; the returned bool becomes the overall
                                    // result.
                                    bAllDBUpdatingSuccessful = ProcessDll.RunProcess(
                                            databaseLocation
                            //returns true if it went through all <Update>s
                                            , DBRowsUpdaterXMLFilePath
                                            , DBSchemaUpdaterXMLFilePath
                                            , iStartingDBVersion
                                            , eachVersionSet.HighestCurrentVersion
                                            , eachVersionSet.SetNumber
                                            , null);
                                }
                                catch (System.Exception ex)
                                {
                                    bAllDBUpdatingSuccessful = false;
                                    ErrorMessage = ex.ToString();
                                }
                                // An exception in RunProcess is handled like a false return: the
                                // message is kept and the remaining sets are skipped.
                                if (!bAllDBUpdatingSuccessful)
                                {
                                    break;
                                }
                            }
                        }
                    }
                    else
                    {
                        bAllDBUpdatingSuccessful = true;
                    }
                }
            }

            // True only when every selected set returned true, or when no set needed updates.
            return bAllDBUpdatingSuccessful;
        }

        /// <returns>local database schema version number, or -1 if unable to tell</returns>
        private int GetCurrentDBVersion(string FullPathToDataBase)
        {
            // Results: the max CurrentVersion, 0 when the reader gives no row, or -1 on any
            // exception, including a NULL maximum from an empty table, which GetInt32 cannot read.
            int iDBVersionResult = 0;

            // The provider type is inferred from the file path each time it is needed, and the
            // password is fetched for that path.
            string CONN_STRING = DBFactory.GetConnectionString(DBFactory.GetDataProviderType(FullPathToDataBase), FullPathToDataBase, DBFactory.GetPassword(DBFactory.GetDataProviderType(FullPathToDataBase), FullPathToDataBase));
            DbCommand docmd = null;
            DbDataReader sqlReader = null;
            DbConnection objConnection = null;

            try
            {
                objConnection = DBFactory.GetConnection(DBFactory.GetDataProviderType(FullPathToDataBase), CONN_STRING);
                objConnection.Open();
                string SQLQuery1 = "select max(CurrentVersion) from DatabaseVersion";
                docmd = DBFactory.GetCommand(DBFactory.GetDataProviderType(FullPathToDataBase), SQLQuery1, objConnection);
                docmd.CommandType = CommandType.Text;
                sqlReader = docmd.ExecuteReader();
                // Only the first row is read; the query returns a single aggregate value.
                if (sqlReader.Read())
                {
                    iDBVersionResult = sqlReader.GetInt32(0);
                }
                else
                {
                    oLogUtil.PostMessage("Failed to get local " + FullPathToDataBase + " version", "AutoloaderLib.GetCurrentBraberenDBVersion");
                    iDBVersionResult = 0;
                }
            }
            catch (Exception ex)
            {
                // The log source here differs from the one used in the no-row branch, so the two
                // messages appear under different names.
                iDBVersionResult = -1;
                oLogUtil.PostMessage("Failed to read DatabaseVersion table from " + FullPathToDataBase + ": " + ex.Message, "AutoloaderLib.GetCurrentDBVersion");
            }
            finally
            {
                // Closing in finally releases the file whether the query succeeded or threw.
                if (objConnection != null)
                    objConnection.Close();

            }
            return iDBVersionResult;
        }

#region GetLocalDBTableVersion()
        private int GetLocalDBTableVersion(string dbName, string dbPath, string tableName)
        {
            // Guid.Empty selects the row with ID 1 in the overload below, instead of a row matched
            // by GUID_KEY.
            return GetLocalDBTableVersion(dbName,dbPath,tableName,Guid.Empty);
        }
        private int GetLocalDBTableVersion(string dbName, string dbPath, string tableName, Guid SubTableKey)
        {
            // Starts at -1 so that a missing row, a NULL value or any error all return -1.
            int iDBTableVersionResult = -1;
            DbConnection objConnection = null;
            try
            {
                // The root directory and dbPath are joined by plain concatenation, so dbPath must
                // begin with its own separator.
                string dbFullPath = RootDirectory + dbPath;
                DataProviderType type = DBFactory.GetDataProviderType(dbFullPath);
                string CONN_STRING = DBFactory.GetConnectionString(type, dbFullPath, DBFactory.GetPassword(type, dbFullPath));


                objConnection = DBFactory.GetConnection(type, CONN_STRING);
                objConnection.Open();

                // The column is named after the table, e.g. tableName Orders reads Orders_Version
                // from DBVersions.
                string sTableVersionColName = tableName + "_Version";

                //query to use to the local database dbName.  make it in the appropriate sql dialect
                string SQLQuery = "SELECT " + sTableVersionColName + " FROM DBVersions";
                // A non-empty key is written into the WHERE clause in the Guid's default
                // hyphenated text form; otherwise the query targets ID 1.
                if (SubTableKey != Guid.Empty)
                {
                    SQLQuery += " WHERE GUID_KEY ='" + SubTableKey + "'";
                }
                else
                {
                    SQLQuery += " WHERE ID = 1 ";
                }

                DbCommand Command = DBFactory.GetCommand(type, SQLQuery, objConnection);
                Command.CommandType = CommandType.Text;
                DbDataReader oReader = Command.ExecuteReader();
                if (oReader.Read())
                {
                    // A NULL version column leaves the result at -1, the same value used for
                    // errors.
                    if (!oReader.IsDBNull(0))
                    {
                        iDBTableVersionResult = oReader.GetInt32(0);
                    }
                }
            }
            catch (Exception ex)
            {
                // The error is logged under the dbName passed in, not the path.
                iDBTableVersionResult = -1;
                oLogUtil.PostMessage("Failed to read DBVersions table from " + dbName + ": " + ex.Message,
                    "AutoloaderLib.GetLocalDBTableVersion");
            }
            finally
            {
                if (objConnection != null)
                {
                    objConnection.Close();
                }
            }

            return iDBTableVersionResult;
        }
#endregion

        public string BuildSQLToAccessDBConnection(string dbPath, string passwordDBPath, string dbPasswordAccessKey)
        {
            string theConnection = String.Empty;

            // The provider type comes from the file extension of dbPath; a provider other than
            // OleDb or SQLite returns an empty string.
            switch (DBFactory.GetDataProviderType(dbPath))
            {
                case DataProviderType.OleDb:
                    // OleDb files are opened with a fixed password string, not one read from any
                    // table.
                    theConnection = DBFactory.GetConnectionString(DataProviderType.OleDb, RootDirectory + dbPath, "PLACEHOLDER_DB_PASSWORD");
                    break;
                case DataProviderType.SQLite:
                    // The SQLite password is not passed in; it is read from the local Braberen
                    // database under dbPasswordAccessKey.
                    theConnection = LocalDatabaseHelper.BuildSQLiteConnectionString(RootDirectory + dbPath, LocalDatabaseHelper.GetSQLToAccessPasswordFromDB(m_eDataProviderType, Connection_String, passwordDBPath, dbPasswordAccessKey));
                    break;

            }


            // The empty default is returned when the switch matched no case.
            return theConnection;
        }

        public string BuildSQLToAccessDBConnection(string dbPath, string dbPassword)
        {
            // Unlike the overload above, the SQLite password is passed in directly and no database
            // lookup happens.
            string theConnection = String.Empty;

            switch (DBFactory.GetDataProviderType(dbPath))
            {
                case DataProviderType.OleDb:
                    theConnection = DBFactory.GetConnectionString(DataProviderType.OleDb, RootDirectory + dbPath, "PLACEHOLDER_DB_PASSWORD");
                    break;
                case DataProviderType.SQLite:
                    theConnection = LocalDatabaseHelper.BuildSQLiteConnectionString(RootDirectory + dbPath, dbPassword);
                    break;

            }


            return theConnection;

        }

        /// <summary>
        /// Gets wether the sql to access password specified in the database StructureList matches what is stored in the local WorkingTripleServices database in the LocalDatabases table
        /// </summary>
        /// <param name="db">backend database that the sql to access password is for</param>
        /// <returns></returns>
        public bool SQLToAccessPasswordMatchesLocalBraberen(DBStruct db)
        {
            //we can't control the passwords on sql or orale, just return that correct password was given
            if (db.DatabaseType == DataProviderType.OleDb)
                return true;

            // The stored password is read from the local Braberen database by DBPath and
            // PasswordAccessKey, then compared ordinally and case-sensitively with the one in the
            // struct.
            string password = LocalDatabaseHelper.GetSQLToAccessPasswordFromDB(m_eDataProviderType, Connection_String, db.DBPath, db.PasswordAccessKey);
            return db.Password.Equals(password);
        }

        /// <summary>
        /// Updates the localbraberen.mdb  or Braberen.sdf (if CE was chosen to be in localized braberen) with the SQL to access database password.
        /// </summary>
        /// <param name="db">Local sql to access database and its password</param>
        public void UpdateLocalBraberenSQLToAccessPassword(DBStruct db)
        {
            // MS_ACCESS entries store nothing, matching the check in
            // SQLToAccessPasswordMatchesLocalBraberen.
            if (db.DatabaseType == DataProviderType.OleDb)
                return;

            // The password is stored under the same DBPath and PasswordAccessKey pair that
            // SQLToAccessPasswordMatchesLocalBraberen reads.
            LocalDatabaseHelper.SaveSQLToAccessPasswordToDB(m_eDataProviderType, Connection_String, db.DBPath, db.Password, db.PasswordAccessKey);
        }

        /// <summary>
        /// reads all records of the DBVersions table in the given local database.
        /// </summary>
        /// <returns>the DBVersions records, empty if the database doesn't exist or can't be read</returns>
        private DBVersions GetLocalDBVersionsTable(string dbName, string dbPath, string dbPasswordAccessKey)
        {
            // An empty table object is returned both when the file is absent and when reading
            // fails before any row is added.
            DBVersions DBVersionsTable = new DBVersions();

            string dbFullPath = RootDirectory + dbPath;

            // Existence is tested on the full path, while the provider type and connection string
            // below are built from the relative dbPath.
            if (!File.Exists(dbFullPath))
            {
                return DBVersionsTable;
            }

            try
            {
                DataProviderType type = DBFactory.GetDataProviderType(dbPath);
                // dbPath is passed as both the database path and the password-lookup path, so the
                // SQLite password is read under this database's own entry.
                string CONN_STRING = BuildSQLToAccessDBConnection(dbPath, dbPath, dbPasswordAccessKey);

                //query to grab all versions
                string SQLQuery = "SELECT * FROM DBVersions";

                using (IDbConnection conn = DBFactory.GetConnection(type, CONN_STRING))
                {
                    conn.Open();
                    using (IDbCommand docmd = DBFactory.GetCommand(type, SQLQuery, conn))
                    {
                        docmd.CommandType = CommandType.Text;
                        // Sets a timeout of 900 seconds for reading the whole DBVersions table.
                        docmd.CommandTimeout = 900;

                        using (IDataReader oReader = docmd.ExecuteReader())
                        {
                            // Column names are read once, so every row is walked with the same
                            // column list.
                            List<string> columns = GetColumnsFromDataReader(oReader);

                            while (oReader.Read())
                            {
                                Guid guid = Guid.Empty;
                                // A NULL GUID_KEY leaves the record keyed by Guid.Empty.
                                if (oReader["GUID_KEY"] != System.DBNull.Value)
                                {
                                    guid = DBFactory.GetGUID(type, oReader["GUID_KEY"]);
                                }

                                DBVersionsRecord newRecord = new DBVersionsRecord(guid);

                                bool typeFound = false;

                                foreach (string column in columns)
                                {
                                    // GUID_TYPE sets the filter type and GUID_KEY is skipped.
                                    // Every other column, ID included, becomes a table version
                                    // entry named after the column.
                                    if (column == "GUID_TYPE")
                                    {
                                        if (oReader[column] != System.DBNull.Value)
                                        {
                                            newRecord.FilterType = (SQLToAccessFilterType)Convert.ToInt32(oReader[column]);
                                            typeFound = true;
                                        }
                                    }
                                    else if (column != "GUID_KEY")
                                    {
                                        // A NULL version cell is stored as -1 rather than being
                                        // skipped, so each record has one entry per column.
                                        int version = -1;
                                        if (oReader[column] != System.DBNull.Value)
                                        {
                                            version = Convert.ToInt32(oReader[column]);
                                        }

                                        DBTableVersion newTableVersion = new DBTableVersion(column, version);
                                        newRecord.AddTableVersion(newTableVersion);
                                    }
                                }
                                // A keyed row with no GUID_TYPE value defaults to Client; e.g.
                                // GUID_KEY g, GUID_TYPE NULL and Orders_Version 4 gives record g,
                                // filter Client, and Orders_Version 4.
                                if (!typeFound && guid != Guid.Empty)
                                {
                                    newRecord.FilterType = SQLToAccessFilterType.Client;
                                }
                                // Records are added as they are read, so if a later row throws,
                                // the rows read before it are still returned.
                                DBVersionsTable.AddVersionRecord(newRecord);
                            }
                        }
                    }
                }
            }
            catch (Exception OCX)
            {
                // The error is only logged; the caller cannot tell a failed read from an empty
                // table.
                oLogUtil.PostMessage("Failed to read DBVersions table from " + dbName + ": " + OCX.Message, "AutoloaderLib.GetLocalDBVersionsTable");
            }

            return DBVersionsTable;
        }

        /// <summary>
        /// Names are collected in ordinal order, matching the reader's column positions.
        /// </summary>
        private List<string> GetColumnsFromDataReader(IDataReader oReader)
        {
            List<string> columnNames = new List<string>();

            for (int i = 0; i < oReader.FieldCount; i++)
            {
                columnNames.Add(oReader.GetName(i));
            }

            return columnNames;
        }

        //processes the given node and then all of its children recursively
        private void ProcessTree(XmlNode node)
        {
            //check and make sure we don't have an empty node tag
            if (node != null)
            {
                // Each node is handled before its children, and children are visited in document
                // order, giving a depth-first walk whose recursion depth equals the tree depth.
                ProcessNode(node);
            }
            // If there are children, then process them...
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
#endregion
    }
}
