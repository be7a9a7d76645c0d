using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using ZALDETIA.Autoloader;

namespace ZALDETIA.AutoloaderLib {
    /// <summary>
    /// Entry point into library for the autoloader client configurator updater interface.
    /// Exposes methods for checking if there is a new version of a product and if so, carrying out the upgrade.
    /// /// On the client side we have three levels of information that we need to consider:
    /// 
    /// 1) The Braberen Local database
    /// 2) The Reporting.mdb file
    /// 3) The autoloaders which themselves have a configurator database, as well as product knowledge folders that they
    ///    need to update.
    /// 
    /// This class assumes that we know which database needs to be updated. So from a conceptual standpoint it is the caller's
    /// job to figure out exactly which database it wants to update. Another way to look at it is that there is a different
    /// cache and a different instance of the Autoloader class for each database.
    /// 
    /// This is kind of inefficient as it turns out we need two autoloader instances as far as the Braberen data entry
    /// installation goes - one for autoloader specific information and the second to handle updating of the global local
    /// database information.
    /// </summary>
    public partial class AutoloaderLib {
        /// <summary>
        /// Gets an incremental update from the web service without chunking.
        /// </summary>
        /// <param name="fileChunkNZip"></param>
        /// <param name="UpdateID"></param>
        /// <returns></returns>
        public bool GetSqlToAccessIncrementalUpdateNoChunkedNZipped(ref byte[] fileChunkNZip, int UpdateID)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            //Try to get the file from the web service
            byte[] retArray = this.m_oDataAccessModule.GetSqlToAccessIncrementalUpdateNoChunkNZip(UpdateID, UpdateServer, SessionID);
            if (retArray != null)
            {
                fileChunkNZip = retArray;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting incremental update " + UpdateID,
                    "AutoloaderLib.GetSqlToAccessIncrementalUpdateNoChunkedNZipped");
                return false;
            }
        }


        public bool GetSqlToAccessIncrementalUpdateChunkedNZipped(ref byte[] fileChunkNZip, int UpdateID, int ChunkNumber,
            string CacheFileLocation, ref bool FileInCache, bool Base64, out DownloadSources DownloadSource)
        {
            DownloadSource = DownloadSources.None;
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            //Try to get the file from the web service
            int intDownloadSource = 0;
            byte[] retArray = this.m_oDataAccessModule.GetSqlToAccessIncrementalUpdateChunkNZipFromCacheOrServer(UpdateID, UpdateServer, SessionID,
                ChunkNumber, CacheFileLocation, ref FileInCache, Base64, out intDownloadSource);
            DownloadSource = (DownloadSources)intDownloadSource;
            if (retArray != null)
            {
                fileChunkNZip = retArray;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting zip and chunk for incremental update " + UpdateID,
                    "AutoloaderLib.GetSqlToAccessIncrementalUpdateChunkedNZipped");
                return false;
            }
        }

        public bool GetSqlToAccessChunkedNZipped(ref byte[] fileChunkNZip, string DatabaseName, string TableName, Guid FilterRecord,
            bool IsInternalUser, string Version, int ChunkNumber, string CacheFileLocation, ref bool FileInCache, bool Base64, out DownloadSources DownloadSource)
        {
            DownloadSource = DownloadSources.None;
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            //Try to get the file from the web service
            int intDownloadSource = 0;
            byte[] retArray = this.m_oDataAccessModule.GetSqlToAccessFileChunkNZipFromCacheOrServer(DatabaseName, TableName, IsInternalUser, FilterRecord,
                Version, UpdateServer, SessionID, ChunkNumber, CacheFileLocation, ref FileInCache, Base64, out intDownloadSource);
            DownloadSource = (DownloadSources)intDownloadSource;
            if (retArray != null)
            {
                fileChunkNZip = retArray;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting zip and chunk for database " + DatabaseName + "." + TableName + " Filter: " + FilterRecord.ToString() + " Version: " + Version, 
                    "AutoloaderLib.GetSqlToAccessChunkedNZipped");
                return false;
            }
        }

        /// <summary>
        /// Returns a chunk of the given file - does not specify backup (.bak) file or not so this will not work to release updates
        /// It looks like this is never used, so anything using this should be refactored to use the
        /// GetChunkedNCompressed with 8 parameters.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="FileZipType"></param>
        /// <param name="DownloadSource"></param>
        /// <returns></returns>
        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, ref int FileZipType, out DownloadSources DownloadSource)
        {
            // An empty second file name means only fileName is requested, with no pipe-joined
            // pair.
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, "", ref FileZipType, false, out DownloadSource);
        }

        /// <summary>
        /// Returns a chunk of the given file
        /// 
        /// To request a single file from the server, setup fileName and set filename2 to empty
        /// (or no value at all, i.e. a 5 argument form exists for this function)
        /// 
        /// To request multiple files from the server, say a .bak and .mdb file - specify
        /// the two names in fileName and filename2 and place a | between them. The number
        /// of file chunks will be (size of first file + size of second file)/CHUNK_SIZE
        /// it is expected that clients iterating over the number of file chunks somehow
        /// split/distinguish the first file from the second file.
        /// 
        /// It looks like this is never used, so anything using this should be refactored to use the
        /// GetChunkedNCompressed with 8 parameters.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="filename2"></param>
        /// <param name="FileZipType"></param>
        /// <param name="DownloadSource"></param>
        /// <returns></returns>
        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, string filename2, ref int FileZipType, out DownloadSources DownloadSource)
        {
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, filename2, ref FileZipType, false, out DownloadSource);
        }

        /// <summary>
        /// Returns a chunk of the given file
        /// 
        /// To request a single file from the server, setup fileName and set filename2 to empty
        /// (or no value at all, i.e. a 5 argument form exists for this function)
        /// 
        /// To request multiple files from the server, say a .bak and .mdb file - specify
        /// the two names in fileName and filename2 and place a | between them. The number
        /// of file chunks will be (size of first file + size of second file)/CHUNK_SIZE
        /// it is expected that clients iterating over the number of file chunks somehow
        /// split/distinguish the first file from the second file.
        /// 
        /// It looks like this is never used, so anything using this should be refactored to use the
        /// GetChunkedNCompressed with 8 parameters.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="filename2"></param>
        /// <param name="FileZipType"></param>
        /// <param name="UseDataCache"></param>
        /// <param name="DownloadSource"></param>
        /// <returns></returns>
        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, string filename2, ref int FileZipType,
            bool UseDataCache, out DownloadSources DownloadSource)
        {
            AutoloaderReturnCode arc = AutoloaderReturnCode.Success;
            bool FileInCache = false;

            // The return code and cache flag are locals here, so callers of this overload never
            // learn why a download failed.
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, filename2, ref FileZipType,
                UseDataCache, ref FileInCache, out DownloadSource, ref arc, false);
        }

        /// <summary>
        /// Returns a chunk of the given file
        /// 
        /// To request a single file from the server, setup fileName and set filename2 to empty
        /// (or no value at all, i.e. a 5 argument form exists for this function)
        /// 
        /// To request multiple files from the server, say a .bak and .mdb file - specify
        /// the two names in fileName and filename2 and place a | between them. The number
        /// of file chunks will be (size of first file + size of second file)/CHUNK_SIZE
        /// it is expected that clients iterating over the number of file chunks somehow
        /// split/distinguish the first file from the second file.
        /// 
        /// It looks like this is never used, so anything using this should be refactored to use the
        /// GetChunkedNCompressed with 8 parameters.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="filename2"></param>
        /// <param name="FileZipType"></param>
        /// <param name="UseDataCache"></param>
        /// <param name="FileInCache"></param>
        /// <param name="DownloadSource"></param>
        /// <param name="autoloaderRC"></param>
        /// <param name="useGlobalDataCache"></param>
        /// <returns></returns>
        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, string filename2, ref int FileZipType,
    bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref AutoloaderReturnCode autoloaderRC, bool useGlobalDataCache)
        {
            // Web-server downloads are allowed unless the instance's cache role is
            // UpdateFromCacheOnly. This is the only place the older overloads set that flag.
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, filename2, ref FileZipType,
                 UseDataCache, ref FileInCache, out DownloadSource, ref autoloaderRC, useGlobalDataCache, CacheRole != CacheRoles.UpdateFromCacheOnly);
        }

        /// <summary>
        /// Returns a chunk of the given file
        /// 
        /// To request a single file from the server, setup fileName and set filename2 to empty
        /// (or no value at all, i.e. a 5 argument form exists for this function)
        /// 
        /// To request multiple files from the server, say a .bak and .mdb file - specify
        /// the two names in fileName and filename2 and place a | between them. The number
        /// of file chunks will be (size of first file + size of second file)/CHUNK_SIZE
        /// it is expected that clients iterating over the number of file chunks somehow
        /// split/distinguish the first file from the second file.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="filename2"></param>
        /// <param name="FileZipType"></param>
        /// <param name="UseDataCache"></param>
        /// <param name="FileInCache"></param>
        /// <param name="DownloadSource"></param>
        /// <param name="autoloaderRC"></param>
        /// <param name="useGlobalDataCache"></param>
        /// <param name="allowDownloadFromWebServer"></param>
        /// <returns></returns>
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, string filename2, ref int FileZipType,
            bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref AutoloaderReturnCode autoloaderRC, bool useGlobalDataCache,
            bool allowDownloadFromWebServer)
        {
            DownloadSource = DownloadSources.None;

            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            string strDelimiter = "|";

            string fileToGet = fileName;
            if (filename2 != null && filename2 != "")
            {
                fileToGet += strDelimiter + filename2;
            }

            //Try to get the file from the web service
            int intDownloadSource = 0;
            // The pipe-joined name asks the module for both files as one chunk sequence, so the
            // chunk count covers their combined size and the caller must split the result itself.
            fileChunkNCompress = this.m_oDataAccessModule.GetFileChunkNCompress(fileToGet, index, ref FileZipType, UpdateServer, SessionID,
                UseDataCache, ref FileInCache, out intDownloadSource, ref autoloaderRC, useGlobalDataCache, allowDownloadFromWebServer);
            //if there is a null ref then dump the cache and try again.  Only do this once
            if (autoloaderRC == AutoloaderReturnCode.WebServerDownloadNotAllowed || autoloaderRC == AutoloaderReturnCode.AccessingFileDuringUpdate)
            {
                return false;
            }

            // An empty array counts as a failure just like null, so a zero-length chunk from the
            // cache also triggers the second attempt.
            if ((fileChunkNCompress == null) || (fileChunkNCompress.Length == 0))
            {
                oLogUtil.PostMessage("Reattempting download for file " + fileName + ".", "AutoloaderLib.GetChunkedNCompressed");
                FileInCache = false;
                // The retry turns off both the data cache and the global data cache, so a bad
                // cached chunk cannot be returned again. FileInCache is reset first because this
                // call sets it afresh. The web-server permission still holds, so with a cache-only
                // role the retry may also come back empty.
                fileChunkNCompress = this.m_oDataAccessModule.GetFileChunkNCompress(fileToGet, index, ref FileZipType, UpdateServer, SessionID,
                    false, ref FileInCache, out intDownloadSource, ref autoloaderRC, false, allowDownloadFromWebServer);
                // Only AccessingFileDuringUpdate is checked after the retry. Any other code is
                // left in autoloaderRC for the caller, and the result is judged by null alone.
                if (autoloaderRC == AutoloaderReturnCode.AccessingFileDuringUpdate)
                {
                    return false;
                }
            }

            // DownloadSource reflects whichever call ran last, so after a retry it describes the
            // second attempt, not the first.
            DownloadSource = (DownloadSources)intDownloadSource;
            // An empty but non-null array from the retry still returns true here.
            if (fileChunkNCompress != null)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a chunk of the given file
        /// 
        /// To request a single file from the server, setup fileName and set filename2 to empty
        /// (or no value at all, i.e. a 5 argument form exists for this function)
        /// 
        /// To request multiple files from the server, say a .bak and .mdb file - specify
        /// the two names in fileName and filename2 and place a | between them. The number
        /// of file chunks will be (size of first file + size of second file)/CHUNK_SIZE
        /// it is expected that clients iterating over the number of file chunks somehow
        /// split/distinguish the first file from the second file.
        /// 
        /// The call to GetChunkedNCompressed with 7 parameters is preferred - because it
        /// guarantees that the DownloadSource field will be filled out. 
        /// 
        /// We have retained this with the Autoloader return code because it is still used
        /// in the Installation Manager (the AutoloaderUpdate window) and we need to track
        /// the error codes so we know if an installation is definitely needed.
        /// </summary>
        /// <param name="fileChunkNCompress"></param>
        /// <param name="fileName"></param>
        /// <param name="index"></param>
        /// <param name="filename2"></param>
        /// <param name="FileZipType"></param>
        /// <param name="UseDataCache"></param>
        /// <param name="FileInCache"></param>
        /// <param name="Arc"></param>
        /// <returns></returns>
        [Obsolete]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, string fileName, int index, string filename2, ref int FileZipType,
            bool UseDataCache, ref bool FileInCache, ref AutoloaderReturnCode Arc)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            string strDelimiter = "|";

            string fileToGet = fileName;
            if (filename2 != null && filename2 != "")
            {
                fileToGet += strDelimiter + filename2;
            }

            //Try to get the file from the web service
            fileChunkNCompress = this.m_oDataAccessModule.GetFileChunkNCompress(fileToGet, index, ref FileZipType, UpdateServer, SessionID, UseDataCache, ref FileInCache,
                ref Arc);
            if (fileChunkNCompress != null)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public bool GetFileChunked(ref FileStream fileStream, string fileName)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            int intTotalFileSize = 0;
            AutoloaderReturnCode arc = this.m_oDataAccessModule.GetFileSize(ref intTotalFileSize, fileName, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.Success)
            {
                return false;
            }

            byte[] FileBytes;
            int chunkSize = CHUNK_SIZE;
            // Each pass requests CHUNK_SIZE bytes from offset index, and the last pass is cut down
            // to the remainder. For example, a 2500-byte file with a 1024-byte chunk gives offsets
            // 0, 1024 and 2048, and the last request is 452 bytes. A total size of 0 skips the
            // loop, so the stream is flushed and closed empty.
            for (int index = 0; index < intTotalFileSize; index += chunkSize)
            {
                //Adjust the return file if it needs  to be smaller to complete
                //the file size
                if (index + chunkSize > intTotalFileSize)
                {
                    chunkSize = intTotalFileSize - index;
                }

                FileBytes = this.m_oDataAccessModule.GetFileChunk(fileName, index, chunkSize, UpdateServer, SessionID);

                //Write the chunk to the stream if we got it
                if (FileBytes != null)
                {
                    // A short chunk would leave a gap and shift every later byte in the stream, so
                    // any length mismatch aborts the whole download.
                    if (FileBytes.Length != chunkSize)
                    {
                        oLogUtil.PostMessage("Failed getting chunk " + index + " for file " + fileName,
                        "AutoloaderLib.GetFileChunked");
                        // Early returns leave the caller's stream open and partly written. Only
                        // the success path closes it.
                        return false;
                    }
                    fileStream.Write(FileBytes, 0, chunkSize);
                }
                else
                {
                    oLogUtil.PostMessage("Failed getting chunk " + index + " for file " + fileName,
                        "AutoloaderLib.GetFileChunked");
                    return false;
                }
            }

            //Flush and close the stream for good measure
            fileStream.Flush();
            // The stream passed in is closed here on success, so the caller must not write to it
            // afterwards.
            fileStream.Close();

            return true;
        }

        [Obsolete]
        public int GetCurrentBraberenDBVersion()
        {
            return GetCurrentDBVersion(DatabaseLocation);
        }

        public int GetCurrentReportingDBVersion()
        {
            // Which version reader is used depends on what ReportingDatabaseIsSQLite finds under
            // RootDirectory. The Access file is read by path, while the SQLite file needs a
            // password fetched from the server.
            if (ReportingDatabaseIsSQLite(RootDirectory))
                return GetCurrentReportingSQLiteDBVersion();
            else
                return GetCurrentDBVersion(this.RootDirectory + "\\Reporting.mdb");
        }

        private int GetCurrentReportingSQLiteDBVersion()
        {
            // The password fetched here is kept in m_sReportingDBPwd, and CreateReportingDatFile
            // reuses it without asking the server again.
            if (m_oDataAccessModule.GetReportingDBPassword(out m_sReportingDBPwd, UpdateServer, SessionID) == AutoloaderReturnCode.Success)
            {
                string sReportingSQLiteDB = "\\Reporting.db3";
                return GetSQLiteCurrentDBVersion(sReportingSQLiteDB, LocalDatabaseHelper.BuildSQLiteConnectionString(RootDirectory + sReportingSQLiteDB, m_sReportingDBPwd));
            }
          
            //-1 if an error was encountered, so that getting the real reporting DB version is attempted.
            //This could be reached if the web service returned an error.
            return -1;
        }


        public void PerformDBCompact()
        {
            //Ok, now compact and repair the database
            string szErrorString;

            try
            {
                // Compaction errors come back through szErrorString. Exceptions are turned into a
                // message that includes the stack trace. Either way the text is logged, even when
                // it is empty on success.
                DBFactory.CompactDatabase(m_eDataProviderType, DatabaseLocation, out szErrorString);
            }
            catch (Exception oException)
            {
                szErrorString = "Failed to compact and repair Braberen database before update: " +
                    oException.Message + System.Environment.NewLine + oException.StackTrace + System.Environment.NewLine +
                    (oException.InnerException != null ? oException.InnerException.Message : "");
            }
            PostMessageToLogFile(DatabaseLocation + ": " + szErrorString, "AutoloaderLib.PerformDBCompact");
        }


        public void CreateBraberenDatFile(string directory, string passwordFileName, string password)
        {
            LocalDatabaseHelper.SaveBraberenLocalDBPasswordToFile(directory + "\\" + passwordFileName, password);
        }

        public void CreateReportingDatFile(string directory)
        {
            // The server is asked for the password only if none is cached. If that request fails,
            // no file is written and the caller gets no error.
            if (String.IsNullOrEmpty(m_sReportingDBPwd))
                if (m_oDataAccessModule.GetReportingDBPassword(out m_sReportingDBPwd, UpdateServer, SessionID) != AutoloaderReturnCode.Success)
                    return;

            LocalDatabaseHelper.SaveReportLocalDBPasswordToFile(Path.Combine(directory, "reporting.dat"), m_sReportingDBPwd);
        }

        public void UpdateLocalDBTableVersion(string dbName, string dbPath, string tableName, int newVersion, DBStruct db)
        {
            try
            {
                //Determine the database type from the input parameter
                DataProviderType eDataProviderType = DBFactory.GetDataProviderType(RootDirectory + dbPath);
                // dbPath is passed twice, and the provider type is taken from RootDirectory plus
                // dbPath.
                string strDBConnection = BuildSQLToAccessDBConnection(dbPath, dbPath, db.PasswordAccessKey);
                using (IDbConnection oConnection = DBFactory.GetConnection(eDataProviderType, strDBConnection))
                {
                    oConnection.Open();
                    // The version column is named after the table, so tableName must match a
                    // column prefix in DBVersions. Because it is concatenated into the SQL, a name
                    // that does not match makes the query throw, and the catch logs that throw.
                    String CurrentVersionColumnName = tableName + "_Version";
                    String strSQL = "SELECT ID, " + CurrentVersionColumnName + " FROM DBVersions WHERE ID = 1";



                    using (DbCommand oCommand = DBFactory.GetCommand(eDataProviderType, strSQL, oConnection))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataAdapter oDataAdapter = DBFactory.GetDataAdapter(eDataProviderType, (IDbCommand)oCommand))
                        {
                            // The command builder is created but never used by name. Its presence
                            // lets the adapter generate the update command for the two selected
                            // columns, which requires ID to serve as the key.
                            using (var cb = DBFactory.GetCommandBuilder(eDataProviderType, (IDbDataAdapter)oDataAdapter))
                            {
                                DataSet oDataSet = new DataSet();

                                oDataAdapter.Fill(oDataSet);

                                // The value is only written when the row exists and already holds
                                // a version. A NULL column stays NULL, and Update then sends no
                                // change.
                                if (oDataSet.Tables[0].Rows.Count == 1 && oDataSet.Tables[0].Rows[0][1] != DBNull.Value)
                                {
                                    oDataSet.Tables[0].Rows[0][1] = newVersion;
                                }

                                //Send the updated database back to the database
                                oDataAdapter.Update(oDataSet);
                            }
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                oLogUtil.PostMessage("Failed to read DBVersions table from " + dbName + ": " + exc.Message,
                    "AutoloaderLib.UpdateLocalDBTableVersion");
                return;
            }
        }


        /// <summary>
        /// Calls the other version of GetCurrentConfiguratorVer using the preset member variable that is
        /// initialized in the constructor of the AutoloaderLib class.
        /// </summary>
        /// <returns></returns>
        public int GetCurrentConfiguratorVer()
        {
            return GetCurrentConfiguratorVer(ConfiguratorID);
        }

        /// <summary>
        /// This function finds the configurator type based on the configurator ID
        /// </summary>
        /// <param name="configuratorID">GUID uniquely identifying an Autoloader configuration from the Autoloader fraameowk</param>
        /// <returns></returns>
        public int GetConfiguratorType(Guid configuratorID)
        {
            string szQuery;
            DbCommand oCommand;
            DbDataReader oReader;
            int intConfiguratorType = 0;

            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            // The GUID literal syntax comes from DBFactory because it differs by provider. Here
            // the other queries in this class inline the GUID as a quoted string.
            szQuery = "select ConfiguratorType from Configurators where ConfiguratorID = " + DBFactory.GetGuidSyntax(m_eDataProviderType, configuratorID);
            oCommand = DBFactory.GetCommand(m_eDataProviderType, szQuery, oConnection);
            oCommand.CommandType = CommandType.Text;
            oReader = oCommand.ExecuteReader();
            if (oReader.Read())
            {
                intConfiguratorType = oReader.GetInt32(0);
            }
            else
            {
                //There is no configurator row matching the args, so bail out with false - could not get the information
                oLogUtil.PostMessage("Failed to get local configurator type", "AutoloaderLib.GetConfiguratorType");
                // 0 doubles as "not found", so callers cannot tell a missing configurator from a
                // type stored as 0.
                intConfiguratorType = 0;
            }
            oReader.Close();
            oConnection.Close();

            return intConfiguratorType;
        }


        /// <summary>
        /// Queries the local Autoloader framework database for the maximum configurator version for a given configurator
        /// </summary>
        /// <param name="configuratorID"></param>
        /// <returns></returns>
        public int GetCurrentConfiguratorVer(Guid configuratorID)
        {
            string szQuery;
            DbCommand oCommand;
            DbDataReader oReader;
            int intVersion;

            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            // max() over no rows still returns one row holding NULL, so the IsDBNull branch is the
            // usual "no versions" path. Both cases yield 0.
            szQuery = "select max(Version) from Versions where ConfiguratorID = '" + configuratorID.ToString() + "'";
            oCommand = DBFactory.GetCommand(m_eDataProviderType, szQuery, oConnection);
            oCommand.CommandType = CommandType.Text;
            oReader = oCommand.ExecuteReader();
            if (oReader.Read())
            {
                if (!oReader.IsDBNull(0))
                {
                    intVersion = oReader.GetInt32(0);
                }
                else
                {
                    oLogUtil.PostMessage("Failed to get local configurator version", "AutoloaderLib.GetCurrentConfiguratorVer");
                    intVersion = 0;
                }
            }
            else
            {
                //There is no configurator row matching the args, so bail out with false - could not get the information
                oLogUtil.PostMessage("Failed to get local configurator version", "AutoloaderLib.GetCurrentConfiguratorVer");
                intVersion = 0;
            }
            oReader.Close();
            oConnection.Close();

            return intVersion;
        }

        /// <summary>
        /// Calls the other version of GetCurrentPKVer using the preset member variable that is initialized
        /// in the constructor of the AutoloaderLib class.
        /// </summary>
        /// <returns></returns>
        public int GetCurrentPKVer()
        {
            return GetCurrentPKVer(ConfiguratorID);
        }


        /// <summary>
        /// Queries the local Autoloader framework database for the maximum product knowledge version for a given configurator
        /// </summary>
        /// <param name="configuratorID">GUID uniquely identifying an Autoloader configuration from the Autoloader fraameowk</param>
        /// <returns></returns>
        public int GetCurrentPKVer(Guid configuratorID)
        {
            string szQuery;
            DbCommand oCommand;
            DbDataReader oReader;
            int intVersion;

            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            // As with the configurator version, MAX returns NULL when no rows match, and the
            // result is then 0.
            szQuery = "select max(PKVersion) from Versions where ConfiguratorID = '" + configuratorID.ToString() + "'";
            oCommand = DBFactory.GetCommand(m_eDataProviderType, szQuery, oConnection);
            oCommand.CommandType = CommandType.Text;
            oReader = oCommand.ExecuteReader();
            if (oReader.Read())
            {
                if (!oReader.IsDBNull(0))
                {
                    intVersion = oReader.GetInt32(0);
                }
                else
                {
                    oLogUtil.PostMessage("Failed to get local configurator version", "AutoloaderLib.GetCurrentPKVer");
                    intVersion = 0;
                }
            }
            else
            {
                //There is no configurator row matching the args, so bail out with false - could not get the information
                oLogUtil.PostMessage("Failed to get local product knowledge version", "AutoloaderLib.GetCurrentPKVer");
                intVersion = 0;
            }
            oReader.Close();
            oConnection.Close();

            return intVersion;
        }

        /// <summary>
        /// Queries the local autoloader client database for a current product knowledge version.
        /// </summary>
        /// <param name="configuratorID">GUID uniquely identifying an Autoloader configuration from the Autoloader fraameowk</param>
        /// <param name="pkNumber">int identifying the product knowledge version to query the local client database for</param>
        /// <returns></returns>
        public Guid IsCurrentPKVerExist(Guid configuratorID, int pkNumber)
        {
            string szQuery;
            DbCommand oCommand;
            DbDataReader oReader;
            Guid oVersionID = Guid.Empty;

            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            // Only the first matching row is read. Guid.Empty is returned when none exists, and
            // that is the value callers test against.
            szQuery = "SELECT * FROM Versions WHERE ConfiguratorID = '" + configuratorID.ToString() + "' AND PKVersion = " + pkNumber.ToString();
            oCommand = DBFactory.GetCommand(m_eDataProviderType, szQuery, oConnection);
            oCommand.CommandType = CommandType.Text;
            oReader = oCommand.ExecuteReader();
            if (oReader.Read())
            {
                // The cast assumes the provider returns VersionID as a Guid.
                oVersionID = (Guid)oReader["VersionID"];
            }
            else
            {
                oLogUtil.PostMessage("Failed to find local product knowledge version #" + pkNumber.ToString(), "AutoloaderLib.GetCurrentPKVer");
            }

            oReader.Close();
            oConnection.Close();

            return oVersionID;
        }

        /// <summary>
        /// Gets the most recent configurator and product knowledge information from the server
        /// </summary>
        /// <param name="configuratorID"></param>
        /// <param name="userID"></param>
        /// <param name="configuratorVersion"></param>
        /// <param name="workingPath"></param>
        /// <param name="pkVersion"></param>
        /// <returns></returns>
        public bool GetMostRecentConfiguratorPKInformation(ref int configuratorVersion, ref string workingPath, ref int pkVersion,
            ref bool UserHasAccessToAllBrands, ref int[] UserBrands, Guid configuratorID, Guid UserID)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            AutoloaderReturnCode arc =
                this.m_oDataAccessModule.GetCurrentConfiguratorPKInformation(ref configuratorVersion, ref workingPath, ref pkVersion, ref UserHasAccessToAllBrands, ref UserBrands, configuratorID, UserID, true, UpdateServer, SessionID);
            if (arc == AutoloaderReturnCode.Success)
            {
                return true;
            }
            {
                oLogUtil.PostMessage("Failed to get latest configurator version from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentConfiguratorVer");
                return false;
            }
        }

        public bool GetCurrentTransformationPKInformation(out SynchronizedPKBrandVersionInfoList ReturnList)
        {
            ReturnList = new SynchronizedPKBrandVersionInfoList();

            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            string serializedString = "";
            AutoloaderReturnCode arc = this.m_oDataAccessModule.GetCurrentTransformationPKInformation(ref serializedString, UpdateServer, SessionID);
            if (arc == AutoloaderReturnCode.Success)
            {
                // The list is filled only on success. On failure the caller still gets the empty
                // list created at the top, never null.
                ReturnList.LoadSerialization(serializedString);
                return true;
            }
            {
                oLogUtil.PostMessage("Failed to get latest transformation PK info from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentConfiguratorVer");
                return false;
            }
        }

        public bool GetMostRecentConfiguratorVer(ref int configuratorVersion, ref string workingPath, Guid UserID)
        {
            return GetMostRecentConfiguratorVer(ref configuratorVersion, ref workingPath, ConfiguratorID, UserID);
        }

        public bool GetMostRecentConfiguratorVer(ref int configuratorVersion, ref string workingPath, Guid configuratorID, Guid UserID)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            AutoloaderReturnCode arc =
                this.m_oDataAccessModule.GetCurrentConfiguratorVersion(ref configuratorVersion, ref workingPath,
                configuratorID, UserID, UpdateServer, SessionID);
            if (arc == AutoloaderReturnCode.Success)
            {
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed to get latest configurator version from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentConfiguratorVer");
                return false;
            }
        }

        [Obsolete]
        public bool GetMostRecentBraberenDBVersion(ref int dbVersion)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            AutoloaderReturnCode arc =
                this.m_oDataAccessModule.GetCurrentBraberenDBVersion(ref dbVersion,
                UpdateServer, SessionID);
            if (arc == AutoloaderReturnCode.Success)
            {
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed to get latest braberen database version from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentBraberenDBVersion");
                return false;
            }
        }


        public void GetMostRecentReportingDBVersionAndPKVendors(out bool reportingSuccess, out int reportingVersion,
            out bool vendorSuccess, out string[] vendorBackendNames)
        {
            reportingSuccess = false;
            reportingVersion = 0;
            vendorSuccess = false;
            vendorBackendNames = null;

            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return;
            }

            AutoloaderReturnCode reportingAutoloaderRC = AutoloaderReturnCode.Unknown;
            AutoloaderReturnCode vendorAutoloaderRC = AutoloaderReturnCode.Unknown;

            // The two results are independent. One out flag may be true while the other is false,
            // and vendorBackendNames stays null unless the module sets it.
            this.m_oDataAccessModule.GetReportingDBVersionAndPKVendors(ref reportingAutoloaderRC, ref reportingVersion, ref vendorAutoloaderRC,
                ref vendorBackendNames, UpdateServer, SessionID);


            if (reportingAutoloaderRC == AutoloaderReturnCode.Success)
            {
                reportingSuccess = true;
            }
            else
            {
                oLogUtil.PostMessage("Failed to get latest reporting database version from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentReportingDBVersionAndPKVendors");
                reportingSuccess = false;
            }

            if (vendorAutoloaderRC == AutoloaderReturnCode.Success)
            {
                vendorSuccess = true;
            }
            else
            {
                oLogUtil.PostMessage("Failed to get the latest PK vendor list from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentReportingDBVersionAndPKVendors");
                vendorSuccess = false;
            }
        }

        public bool GetBrandVersions(ref BrandVersionList BrandVersions, Guid gConfiguratorID, int iPKVersion, Guid gUserID)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            // Unlike its siblings, this method does not check the session first. An empty
            // serialized string counts as success and leaves BrandVersions unchanged.
            string serializedString = string.Empty;
            AutoloaderReturnCode arc =
                this.m_oDataAccessModule.GetBrandVersions(ref serializedString, gConfiguratorID, iPKVersion, gUserID,
                    UpdateServer, SessionID);

            if (arc == AutoloaderReturnCode.Success)
            {
                if (!string.IsNullOrEmpty(serializedString))
                {
                    BrandVersions.LoadSerialization(serializedString);
                }

                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed to get brand version information from server " + UpdateServer,
                    "AutoloaderLib.GetBrandVersions");
                return false;
            }
        }

        public bool GetMostRecentPKVer(ref int pkVersion, Guid UserID)
        {
            return GetMostRecentPKVer(ref pkVersion, ConfiguratorID, UserID);
        }

        public bool GetMostRecentPKVer(ref int pkVersion, Guid configuratorID, Guid UserID)
        {
            //Initialize the proxy if it has not already been done
            if (this.m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            //Check if the session has gotten lost - this will happen if the web service is restarted
            if (!IsSessionIdValid())
            {
                return false;
            }

            AutoloaderReturnCode arc =
                this.m_oDataAccessModule.GetCurrentPKVersion(ref pkVersion, configuratorID, UserID, true, UpdateServer, SessionID);
            if (arc == AutoloaderReturnCode.Success)
            {
                return true;
            }
            {
                oLogUtil.PostMessage("Failed to get latest product knowledge version from server " + UpdateServer,
                    "AutoloaderLib.GetMostRecentPKVer");
                return false;
            }
        }

        /// <summary>
        /// Queries the local Autoloader framework database for the maximum product knowledge version for the given configurator type.
        /// </summary>
        /// <param name="configuratorType"></param>
        /// <returns></returns>
        public int GetCurrentPKVersion(Int32 configuratorType)
        {
            int verInfo = 0;

            DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
            oConnection.Open();

            // Only the version that Configurators.CurrentVersion points at is read. If several
            // configurators share the type, the first row returned wins, and no match yields 0.
            string queryString =
                "Select Versions.PKVersion FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID where Configurators.CurrentVersion = Versions.VersionID AND Configurators.ConfiguratorType = "
                + configuratorType.ToString();
            DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, queryString, oConnection);
            DbDataReader oReader = oCommand.ExecuteReader();
            if (oReader.Read())
            {
                verInfo = oReader.GetInt32(0);
            }
            oReader.Close();
            oConnection.Close();
            return verInfo;
        }

        /// <summary>
        /// Marks the PK version brand versions as okay to remove.  
        /// It will invert the logic for all the elements in neededVersions
        /// </summary>
        /// <param name="configuratorID"></param>
        /// <param name="neededVersions"></param>
        /// <param name="currentVersion">Current PK Version on the local workstation</param>
        /// <returns></returns>
        public bool MarkPKBrandVersionsForPurging(int configuratorID, PKBrandDependenciesList neededVersions, int currentVersion)
        {
            bool bolReturnValue = true;
            try
            {
                using (DbConnection oConnection = DBFactory.GetConnection(m_eDataProviderType, Connection_String))
                {
                    oConnection.Open();
                    using (DbDataAdapter dataAdapter = DBFactory.GetDataAdapter(m_eDataProviderType, "", oConnection))
                    {
                        using (DataSet oBrandVersionDataSet = GetAllPKBrandVersions(configuratorID, dataAdapter, oConnection))
                        {
                            foreach (DataRow oBrandVersionRow in oBrandVersionDataSet.Tables[0].Rows)
                            {
                                // A row for the workstation's current PK version is never
                                // purgeable, whatever neededVersions says.
                                if (oBrandVersionRow.Field<int>("BrandPKVersion").Equals(currentVersion))
                                {
                                    //We do not include the current PK version on the local machine
                                    oBrandVersionRow["CanPurge"] = 0;
                                    continue;
                                }
                                //The function FindAll evidently does not work because the predicate must evaluate to true on
                                //all elements in the list when the expression is complemented.
                                PKBrandDependencies oBrandDependencies = neededVersions.Find(version => version.PKVersion == Convert.ToInt32(oBrandVersionRow["BrandPKVersion"]));

                                // A row becomes purgeable when its PK version is not in
                                // neededVersions at all, or when that version does not list the
                                // row's brand.
                                if (oBrandDependencies == null || !oBrandDependencies.Brands.Contains((int)oBrandVersionRow["BrandID"]))
                                {
                                    //!brand not in PK version so we mark it for deletion
                                    //!brand not in list so we mark it for deletion
                                    oBrandVersionRow["CanPurge"] = 1;

                                }
                                else
                                {
                                    oBrandVersionRow["CanPurge"] = 0;
                                }
                            }
                            //We need to mark Brandversions as okay to purge
                            string sqlStatement = "UPDATE BrandVersions SET CanPurge = ? WHERE ConfiguratorType = ? AND PKVersion = ? AND BrandID = ?";
                            dataAdapter.UpdateCommand = DBFactory.GetCommand(m_eDataProviderType, sqlStatement, oConnection);
                            DbParameter parameter = DBFactory.GetParameter(m_eDataProviderType);
                            parameter.SourceColumn = "CanPurge";
                            dataAdapter.UpdateCommand.Parameters.Add(parameter);
                            parameter = DBFactory.GetParameter(m_eDataProviderType);
                            // ConfiguratorType is a fixed value rather than a source column, so
                            // every row updates under the configuratorID passed in, which is also
                            // the value used to load the rows.
                            parameter.Value = configuratorID;
                            dataAdapter.UpdateCommand.Parameters.Add(parameter);
                            parameter = DBFactory.GetParameter(m_eDataProviderType);
                            parameter.SourceColumn = "PKVersion";
                            dataAdapter.UpdateCommand.Parameters.Add(parameter);
                            parameter = DBFactory.GetParameter(m_eDataProviderType);
                            parameter.SourceColumn = "BrandID";
                            dataAdapter.UpdateCommand.Parameters.Add(parameter);

                            // Only rows whose CanPurge value actually changed produce an UPDATE.
                            // The table name must match the one used in GetAllPKBrandVersions.
                            dataAdapter.Update(oBrandVersionDataSet, "BrandVersions");
                        }
                    }
                }
            }
            catch (Exception oException)
            {
                // Any failure, including one in the update, is reported as false. Rows already
                // written stay written, because no transaction is used.
                PostMessageToLogFile(oException.ToString(), "GetAllPKBrandVersions");
                bolReturnValue = false;
            }
            return bolReturnValue;
        }


        /// <summary>
        /// Gets the a list of the PKBrandVersions on the workstation.
        /// </summary>
        /// <param name="configuratorType"></param>
        /// <param name="dataAdapter"></param>
        /// <param name="oConnection"></param>
        /// <returns></returns>
        private DataSet GetAllPKBrandVersions(int configuratorType, DbDataAdapter dataAdapter, DbConnection oConnection)
        {
            DataSet oDataSet = new DataSet();
            try
            {
                if (dataAdapter == null)
                {
                    dataAdapter = new SqlDataAdapter();
                }

                if (oConnection.State != ConnectionState.Open)
                {
                    oConnection.Open();
                }

                String strSQL = "SELECT * FROM BrandVersions WHERE ConfiguratorType = " + configuratorType;
                using (DbCommand oCommand = DBFactory.GetCommand(m_eDataProviderType, strSQL, oConnection))
                {
                    oCommand.CommandType = CommandType.Text;
                    // AddWithKey loads the primary key, so the changed rows can be matched when
                    // the caller runs its update.
                    dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    dataAdapter.SelectCommand = oCommand;
                    dataAdapter.Fill(oDataSet, "BrandVersions");
                }
            }
            catch (Exception oException)
            {
                // Errors are only logged, and an empty DataSet is returned. The caller's Tables[0]
                // then throws, and its own catch handles that.
                PostMessageToLogFile(oException.ToString(), "GetAllPKBrandVersions");
            }

            return oDataSet;
        }

        /// <summary>
        /// Gets the most recent n versions and then compares the ones appropriate for this instance to our instance
        /// </summary>
        /// <param name="oConnection"></param>
        /// <param name="configuratorType"></param>
        /// <param name="numberToGet"></param>
        /// <returns></returns>
        public PKBrandDependenciesList GetTopPKBrandVersions(DbConnection oConnection, int configuratorType, int numberToGet)
        {
            PKBrandDependenciesList PKVersions = new PKBrandDependenciesList();
            try
            {
                if (oConnection.State != ConnectionState.Open)
                {
                    oConnection.Open();
                }
                String strSQLBrands = "SELECT BrandID FROM Brands";
                using (DbCommand oCommandBrands = DBFactory.GetCommand(m_eDataProviderType, strSQLBrands, oConnection))
                {
                    oCommandBrands.CommandType = CommandType.Text;
                    using (DbDataReader oBrandDataReader = oCommandBrands.ExecuteReader())
                    {
                        while (oBrandDataReader.Read())
                        {
                            // SQL Server takes TOP n while the other provider takes TOP (n). Only
                            // rows where PKVersion equals BrandPKVersion count, newest first, so
                            // each brand keeps up to numberToGet of its own versions.
                            string strSQL = "Select TOP " + (m_eDataProviderType == DataProviderType.SQLServer ? numberToGet.ToString() : "(" + numberToGet + ")") + " PKVersion, BrandPKVersion, BrandID FROM [BrandVersions] WHERE ConfiguratorType = "
                                                + configuratorType + " AND BrandID = " + oBrandDataReader["BrandID"].ToString() + " AND PKVersion = BrandPKVersion ORDER BY PKVersion DESC";
                            // When numberToGet is 0 or less no query runs, and the result is an
                            // empty list.
                            if (numberToGet > 0)
                            {
                                PKBrandDependenciesList setOfPKVersions;
                                if (RunPKBrandDependenciesQuery(oConnection, strSQL, out setOfPKVersions))
                                {
                                    foreach (PKBrandDependencies oPKDep in setOfPKVersions)
                                    {
                                        // AddBrands merges brands from each brand's query under
                                        // their PK version, so one PK version collects every brand
                                        // whose top-n includes it.
                                        PKVersions.AddBrands(oPKDep.PKVersion, oPKDep.Brands);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception oException)
            {
                PostMessageToLogFile(oException.ToString(), "GetTopPKBrandVersions");
            }
             
            return PKVersions;
        }
    }
}
