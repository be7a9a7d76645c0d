/*
 * Builds a per-user copy of the application's databases in the terminal server profile directory
 * at login. It also builds the main SQL CE database from a blank template when that database is
 * absent. The public entry runs the sync on a worker thread handed to ASITBox.Show and reads the
 * result back from the shared parameter object. The sync reads MDBFileList.txt from the
 * application folder and LastUpdated.txt from the profile, and it stops early when the autoloader
 * timestamp has not moved and the user's BrabeRen database exists. Otherwise it creates, compacts,
 * schema-updates and table-syncs the profile Braberen.mdb, then copies or schema-updates each
 * listed file as DetermineCopyFileHandling decides, deletes vendor client files and rewrites
 * LastUpdated.txt. A separate helper looks for Autoloader processes started from this executable's
 * folder.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Linq;
using System.IO;
using System.Globalization;
using System.Diagnostics;

using ZALDETIA.AutoloaderLib;
using TormeVex;
using TormeVex.TerminalServer;
using WeltaRia;
using WeltaRia.Log;
using WeltaRia.WebCommon;
using WeltaRia.WebCommon.Encryption;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationPrefs;
using ZALDETIA.User;
using LogUtility = WeltaRia.Log.LogUtility;

namespace ZALDETIA.ApplicationObject
{
    /// <summary>
    /// All members are static, and the class keeps no state between calls; the only lasting side
    /// effect is the static ApplicationPrefs.PreferencesDirectory set during a sync.
    /// </summary>
    internal class TerminalServicesStartup
    {
        /// <summary>
        /// One parsed entry of LastUpdated.txt: a database path relative to the application folder,
        /// plus the root file's creation and last-write times as they were when that path was last
        /// recorded. The times are used to tell whether the root file has changed since the last
        /// sync.
        /// </summary>
        internal class LastUpdatedFileInfo
        {
            /// <summary>
            /// Compared case-insensitively against MDBFileList.txt entries, and against a backslash
            /// plus the root database file name.
            /// </summary>
            public string DatabaseRelativePath;
            /// <summary>
            /// Parsed with current-culture DateTime.TryParse, so an unparsable value becomes
            /// DateTime.MinValue, which never equals a real file time and so forces a recopy.
            /// </summary>
            public DateTime RootFileLastWriteTime;
            public DateTime RootFileCreationTime;

            public LastUpdatedFileInfo(string DatabaseRelativePath, DateTime RootFileCreationTime, DateTime RootFileLastWriteTime)
            {
                this.DatabaseRelativePath = DatabaseRelativePath;
                this.RootFileCreationTime = RootFileCreationTime;
                this.RootFileLastWriteTime = RootFileLastWriteTime;
            }
        }

        /// <summary>
        /// Carries input to the worker thread and its result back. The thread writes Success, and
        /// the caller reads it after ASITBox.Show returns.
        /// </summary>
        public class TerminalServicesStartupParameters
        {
            public TerminalServicesStartupParameters(clsApplicationObject appObject, IEnumerable<string> customTablesToSync)
            {
                this.AppObject = appObject;
                this.CustomTablesToSync = customTablesToSync;
                // Starts false, so any path where the worker never assigns it reports failure.
                this.Success = false;
            }
            public clsApplicationObject AppObject;
            /// <summary>
            /// Extra table names to copy from the root database into the profile database; null
            /// adds none.
            /// </summary>
            public IEnumerable<string> CustomTablesToSync;
            public bool Success;
        }

        /// <summary>
        /// Outcome of DetermineCopyFileHandling for one file listed in MDBFileList.txt.
        /// </summary>
        private enum MainDirectoryCopyFileHandling
        {
            /// <summary>
            /// Copy the root file into the profile when the profile copy is absent or its recorded
            /// root timestamps differ.
            /// </summary>
            CopyFile,
            /// <summary>
            /// Nothing is copied: the file is the main database, which is handled elsewhere, or the
            /// configuration flags it as shared.
            /// </summary>
            SkipFile,
            /// <summary>
            /// A vendor client database. An .MDB copy in the profile root is created from a blank
            /// if needed and schema-updated; it is never copied from the root.
            /// </summary>
            PKVendorDatabase
        }

        /// <summary>
        /// These file names carry a leading backslash so they can be appended straight to a folder
        /// path.
        /// </summary>
        private const string BRABEREN_DB_SQLCE = @"\Braberen.sdf";
        private const string BRABEREN_DB_PASSWORD_FILE = @"\Braberen.dat";
        private const string BRABEREN_DB_PASSWORD_FILE_TEMP = @"\Braberen-temp.dat";
        private const string BRABEREN_DB_TEMP_SQLCE = @"\Braberen-temp.sdf";
        private const string BRABEREN_DB_SQLCE_BLANK = @"\BlankBraberen.sdf";

        /// <summary>
        /// Highest schema set number recorded into a newly built Braberen.sdf.
        /// HandleMissingMainBrabeRenSDF skips sets numbered higher than this.
        /// </summary>
        private const int BRABEREN_DB_SET_3027 = 7;
        private const string BRABEREN_DB_ACCESS = @"\Braberen.mdb";
        private const string BRABEREN_DB_ACCESS_BACKUP = @"\Braberen.mdb.bak.zip";
        private const string BRABEREN_DB_ACCESS_BACKUP_PASSWORD = "<backup-password>";
        private const string BLANKBRABEREN_DB_PASSWORD = "<blank-db-password>";

        /// <summary>
        /// Written in TerminalServerDatabaseDirectory by the worker thread; GetLogFilePath returns
        /// the same location.
        /// </summary>
        private const string LOG_FILE_NAME = "TLogin.log";


        /// <summary>
        /// Returns true at once outside a terminal session, or when the shared app folder setting
        /// is off. Otherwise it runs the sync on a named thread passed to ASITBox.Show together
        /// with the two caption texts and the parameter object.
        /// </summary>
        internal static bool DoTerminalServicesStartupProcessing(TerminalServicesStartupParameters param, string runningTerminalServicesStartupProcessing, string terminalServicesLoginCaption)
        {
            bool returnValue;

            // don't worry about this if we're not using terminal services or we're not sharing out designated database files.
            if (TerminalServer.IsTerminalSession() == false 
                || param.AppObject.AppConfig.UseSharedAppFolderForTerminalServices == false)
            {
                returnValue = true;
            }
            else
            {
                ASITBox.Show(new Thread(DoTerminalServicesStartupProcessingThread) { Name = "TerminalServicesStartupProcessing" }, runningTerminalServicesStartupProcessing, terminalServicesLoginCaption, param);                

                // Success is written by DoTerminalServicesStartupProcessingThread. It stays false
                // if that thread threw or never assigned it.
                returnValue = param.Success;
            }

            return returnValue;
        }

        /// <summary>
        /// Same folder and file name that the worker thread's LogUtility writes to, so callers can
        /// locate the sync log.
        /// </summary>
        internal static string GetLogFilePath(clsApplicationConfiguration appConfig)
        {
            return Path.Combine(appConfig.TerminalServerDatabaseDirectory, LOG_FILE_NAME);
        }

        /// <summary>
        /// This builds Braberen.sdf from BlankBraberen.sdf when the main database doesn't
        /// exist and the user database points at it. It works through temp files and moves them
        /// into place. It throws if no schema information can be read from the new copy.
        /// </summary>
        internal static void HandleMissingMainBrabeRenSDF(clsApplicationConfiguration appConfig, bool sharedAppFolderInTermServices, string appPath)
        {
            if (sharedAppFolderInTermServices)
            {
                // If the the Needed DB is NOT the LocalUserDatabase. we don't need to do anything.
                return;
            }

            if (File.Exists(appConfig.LocalUserDatabase))
            {
                // If the user DB already exists, this is just a normal run and we don't need to do anything.
                return;
            }

            // Both sides go through Path.GetFullPath, so relative and absolute spellings of the
            // same location compare equal, ignoring case.
            string fullPathLocalUserDB = Path.GetFullPath(appConfig.LocalUserDatabase);
            string fullPathMainSDF = Path.GetFullPath(appPath + @"\" + BRABEREN_DB_SQLCE);

            // A database is only built here when the configured user database resolves to
            // Braberen.sdf in the application folder. Any other location is left alone.
            if (!string.Equals(fullPathLocalUserDB, fullPathMainSDF, StringComparison.OrdinalIgnoreCase))
            {
                // the user database and the SDF is not in the same location. Just exit.
                return;
            }

            // Okay, the 3 checks are done. We know that we need to create the database.
            if (!File.Exists(appPath + @"\" + BRABEREN_DB_SQLCE_BLANK))
            {
                // BlankBraberen.sdf could not be found, so there is nothing to create the database from.
                return;
            }

            // The blank template's password is written to the temp password file, so this value
            // has to be the one that opens BlankBraberen.sdf.
            string dbPassword = BLANKBRABEREN_DB_PASSWORD;
            // Delete file so we can copy blank
            if (File.Exists(appPath + @"\" + BRABEREN_DB_TEMP_SQLCE))
            {
                // A temp database left over from an earlier run is removed first; the copy below
                // overwrites in any case.
                File.Delete(appPath + @"\" + BRABEREN_DB_TEMP_SQLCE);
            }
            // copy the blank
            File.Copy(appPath + @"\" + BRABEREN_DB_SQLCE_BLANK, appPath + @"\" + BRABEREN_DB_TEMP_SQLCE, true);
            // set the password
            LocalDatabaseHelper.SaveBraberenLocalDBPasswordToFile(appPath + @"\" + BRABEREN_DB_PASSWORD_FILE_TEMP, dbPassword);

            // let's get the DBSchemaUpdater.xml and get the schema information.
            VersionsSetList schemaInformation = ZALDETIA.LocalDataAccess.clsDataAccessStatic.GetBraberenDatabaseSchemaUpdateInformation(appPath + @"\" + BRABEREN_DB_TEMP_SQLCE, appPath + @"\DBSchemaUpdater.xml");

            // we need the schema information to move forwards.
            if (schemaInformation != null)
            {
                // add sets to the DB
                foreach (VersionsSet item in schemaInformation)
                {
                    // Sets numbered above BRABEREN_DB_SET_3027 are not recorded into the new
                    // database.
                    if (item.SetNumber > BRABEREN_DB_SET_3027)
                    {
                        // ignore set numbers greater than BRABEREN_DB_SET_3027.
                        continue;
                    }
                    // Records each set numbered 7 or lower as a version entry in the temp database
                    // before any rows are updated.
                    ZALDETIA.LocalDataAccess.clsDataAccessStatic.AddBraberenDatabaseVersionEntry(appPath + @"\" + BRABEREN_DB_TEMP_SQLCE, item);
                }
                // move the files into place.
                if (File.Exists(appPath + @"\" + BRABEREN_DB_PASSWORD_FILE))
                {
                    File.Delete(appPath + @"\" + BRABEREN_DB_PASSWORD_FILE);
                }
                // The old password file is deleted first because File.Move throws when the
                // destination exists.
                File.Move(appPath + @"\" + BRABEREN_DB_PASSWORD_FILE_TEMP, appPath + @"\" + BRABEREN_DB_PASSWORD_FILE);
                // This move fails if Braberen.sdf already exists. The earlier check only found
                // the user database path missing, and that path equals this one.
                File.Move(appPath + @"\" + BRABEREN_DB_TEMP_SQLCE, appPath + @"\" + BRABEREN_DB_SQLCE);

                // update the rows
                string updateError;
                // Runs the schema and row updaters on the moved database with no set limit,
                // because a null maxSetNumber means every qualifying set is applied.
                UpdateBraberenDB(appPath + @"\" + BRABEREN_DB_SQLCE, appPath, out updateError, null);

            }
            else
            {
                // Thrown after the blank has already been copied, so Braberen-temp.sdf and
                // Braberen-temp.dat remain on disk. The next run deletes the temp database before
                // copying again.
                throw new Exception("Cannot obtain schema information from the new database.");
            }
        }

        /// <summary>
        /// Returns true and names the first match when either Autoloader or AutoloaderUpdater runs
        /// from the same folder as this process; Autoloader is checked first.
        /// conflictingProcessName is left untouched when neither is found.
        /// </summary>
        internal static bool IsAutoloaderRunning(ref string conflictingProcessName)
        {
            bool returnValue = false;
            try
            {
                // Only this executable's own folder is compared, taken from the current process's
                // MainModule once here.
                var myPaths = new List<string> {
                Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName),
                };
                // One snapshot of all processes is shared by both name checks, so both look at the
                // same moment in time.
                var processes = Process.GetProcesses();

                if (!returnValue && GetProcessesByNameAndDirectory("Autoloader", processes, myPaths).Count != 0)
                {
                    conflictingProcessName = "Autoloader";
                    returnValue = true;
                }

                if (!returnValue && GetProcessesByNameAndDirectory("AutoloaderUpdater", processes, myPaths).Count != 0)
                {
                    conflictingProcessName = "AutoloaderUpdater";
                    returnValue = true;
                }
            }
            catch (Exception Ex)
            {
                // Any failure, including reading this process's MainModule, surfaces as an
                // exception with the message DiagnosticsError and the original exception as
                // InnerException.
                throw new Exception("DiagnosticsError", Ex);
            }
            
            return returnValue;
        }

        /// <summary>
        /// This function essentially gives us "Process.GetProcessesByName" and a directory check still make sure we only
        /// see processes running from a specific directory.
        /// </summary>
        /// <param name="processName"></param>
        /// <param name="processes"></param>
        /// <param name="pathsToCheck">A list of folders you want us to cross reference processes within. </param>
        /// <returns></returns>
        private static List<Process> GetProcessesByNameAndDirectory(string processName, Process[] processes, List<string> pathsToCheck)
        {
            var returnList = new List<Process>();

            foreach (Process localProcess in processes)
            {
                string path = null;
                    try
                    {                        
                        // Reading MainModule can throw for processes in other sessions or at a
                        // higher privilege level, and ProcessName for one that has exited since the
                        // list was taken. Those processes are skipped rather than failing the whole scan.
                        if (string.Equals(localProcess.ProcessName, processName, StringComparison.OrdinalIgnoreCase))
                            path = localProcess.MainModule.FileName;
                    }
                    catch
                    { }                    

                    // A null path means the name differed or the module could not be read; either
                    // way the process is not matched.
                    if(path != null)
                    {                        
                        string fileDirInfo = Path.GetDirectoryName(path);
                        
                        foreach (var dirInfo in pathsToCheck)
                        {
                            // Both sides come from Path.GetDirectoryName, so the folders compare
                            // without trailing separators, ignoring case. A process running from a
                            // subfolder does not match.
                            if (string.Equals(dirInfo, fileDirInfo, StringComparison.OrdinalIgnoreCase))
                            {
                                returnList.Add(localProcess);
                                // Stops at the first matching folder, so a process is added at
                                // most once even if the list holds duplicate folders.
                                break;
                            }
                        }
                    }                    
            }
            return returnList;
        }

        /// <summary>
        /// Worker thread body. It opens the sync log, runs the sync and stores the outcome in
        /// param.Success, so the caller only sees the result through that field.
        /// </summary>
        private static void DoTerminalServicesStartupProcessingThread(object data)
        {
            TerminalServicesStartupParameters param = (TerminalServicesStartupParameters)data;
            LogUtility log = null;

            try
            {
                // If this constructor throws, log stays null and the exception is recorded
                // nowhere, but Success is still set false below.
                log = new LogUtility(param.AppObject.AppConfig.TerminalServerDatabaseDirectory, LOG_FILE_NAME, useBlockLock: false, defaultLogLevel: LogUtility.LogLevel.DEBUG);
                param.Success = DoTerminalServicesStartupProcessing(param.AppObject.AppConfig, param.AppObject.User, param.CustomTablesToSync, param.AppObject.AppPath, log);
            }
            catch (Exception ex)
            {
                // Any exception from the sync counts as failure. Logging the exception is guarded
                // as well, so a broken log cannot escape the thread.
                param.Success = false;
                if (log != null)
                {
                    try
                    {
                        log.PostMessage(ex);
                    }
                    catch
                    { }
                }
            }
        }

        /// <summary>
        /// Returns false when MDBFileList.txt, BlankBrabeRen.tsdb or BlankPKVendorClient.mdb is
        /// absent, or when a schema update or table copy fails; exceptions go to the caller.
        /// LastUpdated.txt is rewritten only after every listed file is handled, so a failed run is
        /// repeated in full at the next login.
        /// </summary>
        private static bool DoTerminalServicesStartupProcessing(clsApplicationConfiguration appConfig, clsUser user, IEnumerable<string> customTerminalServicesSyncTables, string applicationPath, LogUtility log)
        {
            log.PostMessage("Start - login terminal service");

            log.PostMessage("Root directory is: " + applicationPath);

            // Tables always copied from the root database into the profile database after its
            // schema update. The HashSet drops duplicate custom names using its default
            // case-sensitive comparer.
            HashSet<string> TablesToCopy = new HashSet<string>();

            TablesToCopy.Add("Versions");
            TablesToCopy.Add("PKDLLList");
            TablesToCopy.Add("BrandVersions");
            TablesToCopy.Add("PKDependencies");
            TablesToCopy.Add("Localizations");
            TablesToCopy.Add("Configurators");
            TablesToCopy.Add("SynchronizedPKBrandVersionInfo");
            TablesToCopy.Add("SQLToAccessDatabaseInfo");

            if (customTerminalServicesSyncTables != null)
            {
                TablesToCopy.UnionWith(customTerminalServicesSyncTables);
            }

            // First line is the autoloader's last-run time in invariant culture. The remaining
            // non-empty lines are database paths relative to the application folder.
            string MDBFileList = Path.Combine(applicationPath, "MDBFileList.txt");

            List<string> DatabaseRelativePaths;
            DateTime AutoloaderLastRanTime;

            if (!File.Exists(MDBFileList))
            {
                log.PostMessage("The required file " + MDBFileList + " was not found.");
                return false;
            }

            // DateTime.Parse on the first line throws FormatException for an unreadable timestamp,
            // which ends the worker thread with Success false.
            ProcessMDBFileListTxt(MDBFileList, out AutoloaderLastRanTime, out DatabaseRelativePaths);
            string UserProfileDirectory = appConfig.TerminalServerDatabaseDirectory;

            // The profile folder and its Configurators\PP\PP1 subfolder are created before
            // anything is written there. The PK folder cleanup in
            // ProcessLocalBraberenDatabaseForTerminalServicesStartup lists PP1, so that folder has
            // to exist first.
            DirectoryInfo UserDirectory = new DirectoryInfo(UserProfileDirectory);
            if (!UserDirectory.Exists)
            {
                UserDirectory.Create();
            }

            var UserProfileConfiguratorDirectory = new DirectoryInfo(UserProfileDirectory + "\\Configurators\\PP\\PP1");
            if (!UserProfileConfiguratorDirectory.Exists)
            {
                UserProfileConfiguratorDirectory.Create();
            }

            string UserProfileBrabeRenMDB = UserProfileDirectory + BRABEREN_DB_ACCESS;

            // When both reporting databases are in the profile, the .mdb one is deleted and the
            // .db3 one is kept.
            if (File.Exists(UserProfileDirectory + "\\Reporting.db3") && File.Exists(UserProfileDirectory + "\\Reporting.mdb"))
            {
                File.Delete(UserProfileDirectory + "\\Reporting.mdb");
            }

            // The static preferences folder is pointed at the profile before Load, so the user's
            // preferences are read from there. It stays set for the rest of the process.
            ApplicationPrefs.ApplicationPrefs.PreferencesDirectory = UserProfileDirectory + "\\";
            if (user != null)
            {
                user.ApplicationPreferences.Load();
            }

            string LastUpdatedLocation = UserProfileDirectory + "\\LastUpdated.txt";

            DateTime LastRanTimeStamp;
            List<LastUpdatedFileInfo> ProfileDirectoryFileInfo;

            // An absent LastUpdated.txt yields DateTime.MinValue and an empty list, so the
            // timestamp check below never exits early on a user's first login.
            ProcessLastUpdatedTxt(LastUpdatedLocation, out LastRanTimeStamp, out ProfileDirectoryFileInfo);

            // The root list's timestamp can fall behind or equal the user's saved one, which means
            // the autoloader has not run since the last sync. In that case the profile is current,
            // but only if the user's BrabeRen database still exists. If it is missing,
            // processing falls through and rebuilds it.
            if (LastRanTimeStamp >= AutoloaderLastRanTime)
            {
                // bail because there is no need to do anything.
                if (File.Exists(appConfig.LocalBrabeRenDatabase))
                {
                    log.PostMessage("According to file timestamps, no updates are needed.");
                    log.PostMessage("End - login terminal service");
                    return true;
                }
                else
                {
                    log.PostMessage("Autoloader last ran timestamps match, but the local BrabeRen database does not exist.");
                }
            }

            // The root copy of the local BrabeRen database is found by file name in the
            // application folder, preferring the .sdf twin. For example, a configured
            // ...\Braberen.mdb, with Braberen.sdf present in the application folder, gives that
            // Braberen.sdf.
            string LocalCPDatabaseLocation = Path.Combine(applicationPath, Path.GetFileName(appConfig.LocalBrabeRenDatabase));

            if (File.Exists(LocalCPDatabaseLocation.Replace(".mdb", ".sdf")))
                LocalCPDatabaseLocation = LocalCPDatabaseLocation.Replace(".mdb", ".sdf");

            // Last four characters, such as .sdf or .mdb. DetermineCopyFileHandling uses them to
            // build the expected vendor client file names.
            string LocalCPFileExtension = LocalCPDatabaseLocation.Substring(LocalCPDatabaseLocation.Length - 4, 4);

            PKVendorList PKVendors;
            List<string> sqlToAccessSqliteDatabases;
            // Besides building the profile database, this yields the active PK vendors and the
            // SQLite paths from SQLToAccessDatabaseInfo that the per-file loop below needs.
            if (!ProcessLocalBraberenDatabaseForTerminalServicesStartup(LocalCPDatabaseLocation, 
                                                                            log, 
                                                                            UserProfileDirectory, 
                                                                            applicationPath, 
                                                                            TablesToCopy, 
                                                                              ProfileDirectoryFileInfo, 
                                                                              out PKVendors, 
                                                                              out sqlToAccessSqliteDatabases))
                return false;

            List<string> FileLineTextsForSync = new List<string>();
            // Every listed path is handled in file order; a return false partway through leaves
            // LastUpdated.txt as it was.
            foreach (string LocalDatabaseRelativePath in DatabaseRelativePaths)
            {
                LastUpdatedFileInfo oUserProfileCopyFileInfo = null;
                // Linear search for this path's saved timestamps. Without a match the record stays
                // null, and the copy check falls back to MinValue.
                foreach (LastUpdatedFileInfo searchUserProfileCopyFileInfo in ProfileDirectoryFileInfo)
                {
                    if (searchUserProfileCopyFileInfo.DatabaseRelativePath.Equals(LocalDatabaseRelativePath, StringComparison.OrdinalIgnoreCase))
                    {
                        oUserProfileCopyFileInfo = searchUserProfileCopyFileInfo;
                        break;
                    }
                }

                // Folder part of the relative path: \Configurators\PP\PP1\PK42\ParadigmPlus.mdb
                // gives \Configurators\PP\PP1\PK42, and \Braberen.mdb gives an empty string, which
                // is the profile root. A path with no backslash makes Substring throw.
                string RemoteDatabaseFolder = LocalDatabaseRelativePath.Substring(0, LocalDatabaseRelativePath.LastIndexOf("\\"));
                DirectoryInfo Directory = new DirectoryInfo(UserProfileDirectory + RemoteDatabaseFolder);
                if (!Directory.Exists)
                {
                    Directory.Create();
                }

                string RemoteFileSourcePath = applicationPath + LocalDatabaseRelativePath;
                FileInfo RemoteFileSource = new FileInfo(RemoteFileSourcePath);
                string FileName = RemoteFileSource.Name;

                FileInfo RemoteFileDestination = new FileInfo(UserProfileDirectory + LocalDatabaseRelativePath);

                // The root source path is passed as the parameter named userProfileFilePath; only
                // its PP1 and \PK parts are read there.
                MainDirectoryCopyFileHandling FileHandling = DetermineCopyFileHandling(appConfig, 
                                                                                       FileName,
                                                                                        RemoteFileSourcePath, 
                                                                                        PKVendors, 
                                                                                        LocalCPFileExtension, 
                                                                                        LocalDatabaseRelativePath,
                                                                                        sqlToAccessSqliteDatabases);
                if (FileHandling == MainDirectoryCopyFileHandling.PKVendorDatabase)
                {
                    // The profile vendor database sits directly in the profile root and takes the
                    // listed file's name with its extension replaced by .MDB. For example,
                    // FooClient.sdf becomes FooClient.MDB in the profile folder.
                    FileInfo vendorDBUserProfileFileInfo = new FileInfo(UserProfileDirectory + "\\" + FileName.Substring(0, FileName.Length - 4) + ".MDB");
                    string vendorDBUserProfileFilePath = vendorDBUserProfileFileInfo.FullName;
                    if (!vendorDBUserProfileFileInfo.Exists)
                    {
                        // could not find vendor database. Get blank one and put it into the user profile directory.
                        // It should soon have the proper data in it.

                        string BlankPKVendorClientLocation = Path.Combine(applicationPath, "BlankPKVendorClient.mdb");
                        if (!File.Exists(BlankPKVendorClientLocation))
                        {
                            log.PostMessage("Unable to create terminal service PK vendor database. BlankPKVendorClient.mdb not found.");
                            return false;
                        }

                        // Copies without overwrite; the target was just found absent.
                        File.Copy(BlankPKVendorClientLocation, vendorDBUserProfileFileInfo.FullName);
                    }

                    log.PostMessage("Performing schema update on " + vendorDBUserProfileFilePath);
                    string UpdateError;
                    // Every schema set is applied, with no set limit. UpdateError is empty when
                    // the updater failed without throwing, so only the path is logged.
                    if (!UpdateBraberenDB(vendorDBUserProfileFilePath, applicationPath, out UpdateError, null))
                    {
                        string msg = "An error occurred while updating " + vendorDBUserProfileFilePath;
                        if (UpdateError.Length > 0)
                        {
                            msg += " " + UpdateError;
                        }
                        log.PostMessage(msg);
                        return false;
                    }
                }
                else if (FileHandling == MainDirectoryCopyFileHandling.CopyFile)
                {
                    // below we want to verify the version of the file in the root database directory and the local profile directory
                    if (RemoteFileSource.Exists)
                    {
                        // With no saved record both times are MinValue, so any existing root file
                        // counts as changed and is copied.
                        DateTime LastUpdatedCreationTime = (oUserProfileCopyFileInfo == null) ? DateTime.MinValue : oUserProfileCopyFileInfo.RootFileCreationTime;
                        DateTime LastUpdatedLastWriteTime = (oUserProfileCopyFileInfo == null) ? DateTime.MinValue : oUserProfileCopyFileInfo.RootFileLastWriteTime;

                        // Times are compared as current-culture ToString text, which drops
                        // fractions of a second. Only a change that shows up in the displayed
                        // value triggers a copy.
                        if (RemoteFileDestination.Exists == false 
                            || RemoteFileSource.CreationTime.ToString() != LastUpdatedCreationTime.ToString()
                            || RemoteFileSource.LastWriteTime.ToString() != LastUpdatedLastWriteTime.ToString())
                        {
                            // Clearing the attributes first stops a read-only profile copy from
                            // blocking the overwrite.
                            if (RemoteFileDestination.Exists)
                            {
                                RemoteFileDestination.Attributes = FileAttributes.Normal;
                            }
                            
                            log.PostMessage("Copying file (" + LocalDatabaseRelativePath + ") to user profile directory.");

                            // Copy the database file
                            RemoteFileSource.CopyTo(UserProfileDirectory + LocalDatabaseRelativePath, true);
                            // Refresh is needed because RemoteFileDestination cached the file
                            // state from before the copy.
                            RemoteFileDestination.Refresh();

                            RemoteFileDestination.Attributes = FileAttributes.Normal;                            
                            // The profile copy takes the root file's times. The change check
                            // itself reads the times saved in LastUpdated.txt, not these.
                            RemoteFileDestination.CreationTime = RemoteFileSource.CreationTime;
                            RemoteFileDestination.LastWriteTime = RemoteFileSource.LastWriteTime;
                        }
                    }
                }
                // Record the root file timestamps for the sync mechanism, even if the copy is not done.
                string FileLine = LocalDatabaseRelativePath + "#" + RemoteFileSource.CreationTime.ToString() + "#" + RemoteFileSource.LastWriteTime.ToString();
                // The format is path#creation#lastwrite with current-culture times. A listed root
                // file that does not exist is recorded too, with the fixed default time that
                // FileInfo reports for absent files.
                FileLineTextsForSync.Add(FileLine);
            }

            //need to delete vendor DBs that have no 'Backend' versions.
            DeleteInvalidPKVendorLocalDatabasesFromProfileDirectory(PKVendors, UserProfileDirectory);

            // Update last updated textfile

            SaveLastUpdatedTxt(LastUpdatedLocation, AutoloaderLastRanTime, FileLineTextsForSync);

            // Optional diagnostics. It reads two strings from the profile Braberen.mdb and logs
            // their string hash codes. Any failure is ignored and does not change the result.
            if (appConfig.EnableConfiguratorPreferencesHashcodeLogging)
            {
                try
                {
                    string gcHashCode = string.Empty;
                    string cpHashCode = string.Empty;
                    ZALDETIA.LocalDataAccess.clsDataAccessStatic.GetConfiguratorPreferencesGlobalChanges(UserProfileBrabeRenMDB, new Guid("201891C3-47B7-4B32-926F-68FA57E4834F"), out gcHashCode, out cpHashCode);
                    log.PostMessage("After login for terminal service: " + "HashCode for Configurator Global Changes is " + gcHashCode.GetHashCode().ToString() + ", HashCode for Configurator Preferences is " + cpHashCode.GetHashCode().ToString());
                }
                catch
                {
                }
            }

            log.PostMessage("End - login terminal service");
            return true;
        }

        /// <summary>
        /// For each active vendor it deletes the profile's BackendName plus Client.sdf, and also
        /// BackendName plus Client.mdb when the vendor does not use a client database. Delete
        /// failures are ignored, and a null list does nothing.
        /// </summary>
        private static void DeleteInvalidPKVendorLocalDatabasesFromProfileDirectory(PKVendorList oPKVendors, string sUserProfileDirectory)
        {
            if (oPKVendors != null)
            {
                string sFile;

                foreach (PKVendor oPKVendor in oPKVendors)
                {
                    if (oPKVendor.UsesClientDatabase == false)
                    {
                        sFile = sUserProfileDirectory + "\\" + oPKVendor.BackendName + "Client.mdb";
                        if (File.Exists(sFile))
                        {
                            try
                            {
                                File.Delete(sFile);
                            }
                            catch
                            {
                            }
                        }
                    }
                    sFile = sUserProfileDirectory + "\\" + oPKVendor.BackendName + "Client.sdf";
                    if (File.Exists(sFile))
                    {
                        try
                        {
                            File.Delete(sFile);
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Decides for each listed file name, ignoring case. PKVendorDatabase is chosen for an
        /// active vendor's client database, SkipFile for the main database or one the configuration
        /// flags as shared, and CopyFile for anything else.
        /// </summary>
        private static MainDirectoryCopyFileHandling DetermineCopyFileHandling(clsApplicationConfiguration appConfig, 
                                                                                string fileName, 
                                                                                string userProfileFilePath,
                                                                                PKVendorList pkVendors, 
                                                                                string rootLocalDatabaseFileExtension,
                                                                                string relativeFilePath,
                                                                                List<string> sqlToAccessSqliteDatabases)
        {
            bool tableFileAttributes = false;
            bool dbField = false;
            SharedDatabasesForTerminalServices sharedDB = appConfig.SharedDatabasesForTerminalServices;
            switch (fileName.ToUpper())
            {
                // The main and blank BrabeRen databases are never copied here; the profile
                // Braberen.mdb is built and synced separately.
                case "BRABEREN.MDB":
                case "BRABEREN.SDF":
                case "BLANKBRABEREN.SDF":
                    tableFileAttributes = true;
                    break;
                case "REPORTING.MDB":
                case "REPORTING.DB3":
                    // With the flag set the file is skipped; without it the file is copied into
                    // the profile.
                    if (sharedDB.HasFlag(SharedDatabasesForTerminalServices.Reporting))
                    {
                        tableFileAttributes = true;
                    }
                    break;
                case "PARADIGMPLUSPARTS.MDB":
                case "PARADIGMPLUSPARTS.DB3":
                    if (sharedDB.HasFlag(SharedDatabasesForTerminalServices.ParadigmPlusParts))
                    {
                        tableFileAttributes = true;
                    }
                    break;
                case "STOCKUNITS.MDB":
                case "STOCKUNITS.DB3":
                    if (sharedDB.HasFlag(SharedDatabasesForTerminalServices.Inventory))
                    {
                        tableFileAttributes = true;
                    }
                    break;
                case "PARADIGMPLUS.MDB":
                case "PARADIGMPLUS.DB3":
                    // ParadigmPlus databases count as shared only under a PP1 path with a \PK
                    // folder. The digits after the "\PK" past PP1, up to the next backslash, are the PK
                    // version. For example, "...\PK42\ParadigmPlus.mdb" gives 42, which must reach
                    // the configured minimum with the Catalog flag set. A non-numeric folder name
                    // is treated as shared.
                    if (userProfileFilePath.ToUpper().Contains("PP1") && userProfileFilePath.ToUpper().Contains(@"\PK"))
                    {
                        string sVersion;

                        sVersion = userProfileFilePath.Substring(userProfileFilePath.ToUpper().IndexOf("PP1"));
                        sVersion = sVersion.Substring(sVersion.ToUpper().IndexOf(@"\PK") + 3);
                        // The folder name ends at the next backslash, just before the file name.
                        sVersion = sVersion.Substring(0, sVersion.IndexOf(@"\"));

                        int iVersion;
                        if (int.TryParse(sVersion, out iVersion))
                        {
                            // For example, with a minimum of 40 and Catalog set, PK42 is skipped.
                            // In the same setup PK30 is copied, and so is PK42 when Catalog is not
                            // set.
                            if (iVersion >= appConfig.TerminalServicesSharedPKDatabaseMinimumPKVersion && sharedDB.HasFlag(SharedDatabasesForTerminalServices.Catalog))
                            {
                                tableFileAttributes = true;
                            }
                        }
                        else
                        {
                            tableFileAttributes = true;
                        }
                    }
                    break;
                default:
                    // Names containing .STOCKUNITS. or .PARADIGMPLUSPARTS. follow the same flags
                    // as the plain file names above.
                    if (fileName.ToUpper().Contains(".STOCKUNITS."))
                    {
                        if (sharedDB.HasFlag(SharedDatabasesForTerminalServices.Inventory))
                        {
                            tableFileAttributes = true;
                        }
                    }
                    else if (fileName.ToUpper().Contains(".PARADIGMPLUSPARTS."))
                    {
                        if (sharedDB.HasFlag(SharedDatabasesForTerminalServices.ParadigmPlusParts))
                        {
                            tableFileAttributes = true;
                        }
                    }
                    else
                    {
                        if (pkVendors != null)
                        {
                            // determine if this is one of our PK vendor custom databases
                            foreach (PKVendor oPKVendor in pkVendors)
                            {
                                // For example, BackendName Foo with a root extension of .sdf
                                // matches FooClient.sdf in any case. A vendor with
                                // UsesClientDatabase false never matches.
                                if (oPKVendor.UsesClientDatabase 
                                    && string.Equals(fileName, oPKVendor.BackendName + "CLIENT" + rootLocalDatabaseFileExtension, StringComparison.OrdinalIgnoreCase))
                                {
                                    dbField = true;
                                    break;
                                }
                            }
                            // This break leaves the switch, so a vendor match never reaches the
                            // SQLite check below.
                            if (dbField) break;
                        }

                        // If the sqlite database is specified to have a matching access database entry in the SQLToAccessDatabaseInfo table,
                        // then we want to create it in the terminal service folders.

                        if(sqlToAccessSqliteDatabases != null && sharedDB.HasFlag(SharedDatabasesForTerminalServices.CertifiedModCodes) && fileName.EndsWith(".db3", StringComparison.OrdinalIgnoreCase) && sqlToAccessSqliteDatabases.Contains(relativeFilePath, StringComparer.OrdinalIgnoreCase))
                        {
                            // Reached only for a .db3 whose relative path is listed in
                            // SQLToAccessDatabaseInfo, ignoring case, while CertifiedModCodes is
                            // set. Such a file becomes SkipFile and is not copied.
                            tableFileAttributes = true;
                        }
                    }
                    break;
            }
            MainDirectoryCopyFileHandling CopyFileCopyFileHandling;
            // dbField is tested before tableFileAttributes, so a vendor match always yields
            // PKVendorDatabase.
            if (dbField)
            {
                CopyFileCopyFileHandling = MainDirectoryCopyFileHandling.PKVendorDatabase;
            }
            else if (tableFileAttributes)
            {
                CopyFileCopyFileHandling = MainDirectoryCopyFileHandling.SkipFile;
            }
            else
            {
                CopyFileCopyFileHandling = MainDirectoryCopyFileHandling.CopyFile;
            }
            return CopyFileCopyFileHandling;
        }

        /// <summary>
        /// Overwrites LastUpdated.txt. The first line is the root list's timestamp in invariant
        /// culture, followed by one path#creation#lastwrite line per listed file. The next login's
        /// early-exit check compares against this run's MDBFileList.txt timestamp.
        /// </summary>
        private static void SaveLastUpdatedTxt(string LastUpdatedFileLocation, DateTime AutoloaderLastRanTime, IEnumerable<string> FileLineTexts)
        {
            using (TextWriter tw = new StreamWriter(LastUpdatedFileLocation, false))
            {
                tw.WriteLine(AutoloaderLastRanTime.ToString(CultureInfo.InvariantCulture));
                foreach (string line in FileLineTexts)
                {
                    tw.WriteLine(line);
                }
            }
        }

        /// <summary>
        /// Reads back the values SaveLastUpdatedTxt wrote. An absent file gives MinValue and an
        /// empty list.
        /// </summary>
        private static void ProcessLastUpdatedTxt(string LastUpdatedTxtLocation, out DateTime AutoloaderLastRanTimeStamp, out List<LastUpdatedFileInfo> ProfileDirectoryFileInfo)
        {
            AutoloaderLastRanTimeStamp = DateTime.MinValue;
            ProfileDirectoryFileInfo = new List<LastUpdatedFileInfo>();

            if (File.Exists(LastUpdatedTxtLocation))
            {
                using (TextReader tr = new StreamReader(LastUpdatedTxtLocation))
                {
                    string Line;
                    // FirstRun is false only while the first line, the timestamp, is being read.
                    bool FirstRun = false;

                    while (true)
                    {
                        Line = tr.ReadLine();
                        if (Line == null)
                        {
                            break;
                        }

                        if (FirstRun)
                        {
                            // A line with fewer than two '#' separators, including a blank line,
                            // throws IndexOutOfRangeException. Times that do not parse become
                            // MinValue instead.
                            string[] FileInfoSplit = Line.Split('#');
                            string dbRelativePath = FileInfoSplit[0];
                            DateTime.TryParse(FileInfoSplit[1], out DateTime rootFileCreationTime);
                            DateTime.TryParse(FileInfoSplit[2], out DateTime rootFileLastWriteTime);

                            ProfileDirectoryFileInfo.Add(new LastUpdatedFileInfo(dbRelativePath, rootFileCreationTime, rootFileLastWriteTime));                            
                        }
                        else
                        {
                            // The first line has to parse in invariant culture, or DateTime.Parse
                            // throws FormatException.
                            AutoloaderLastRanTimeStamp = DateTime.Parse(Line, CultureInfo.InvariantCulture);
                            FirstRun = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same timestamp first line as LastUpdated.txt, followed by bare relative paths.
        /// </summary>
        private static void ProcessMDBFileListTxt(string MDBFileListTxtLocation, 
            out DateTime AutoloaderLastRanTimeStamp, out List<string> DatabaseRelativePaths)
        {
            DatabaseRelativePaths = new List<string>();
            FileInfo fileInfo = new FileInfo(MDBFileListTxtLocation);
            AutoloaderLastRanTimeStamp = DateTime.MinValue;
            string fileContents;

            // The whole file is read into memory and closed before parsing, so it is not held open
            // while the lines are processed.
            using (StreamReader reader = fileInfo.OpenText())
            {
                fileContents = reader.ReadToEnd();
            }

            bool firstRun = false;

            using (StringReader StrReader = new StringReader(fileContents))
            {

                while (true)
                {
                    string Line = StrReader.ReadLine();
                    if (Line == null)
                    {
                        break;
                    }

                    if (firstRun)
                    {
                        // Blank lines after the timestamp are skipped. Duplicate paths are kept
                        // and are processed once each.
                        if (!string.IsNullOrEmpty(Line))
                        {
                            DatabaseRelativePaths.Add(Line);
                        }
                    }
                    else
                    {
                        // An empty file leaves the timestamp at MinValue with no paths. A first
                        // line that does not parse throws FormatException.
                        AutoloaderLastRanTimeStamp = DateTime.Parse(Line, CultureInfo.InvariantCulture);
                        firstRun = true;
                    }
                }
            }
        }

        /// <summary>
        /// This ensures the profile's Braberen.mdb exists, creating it from
        /// BlankBrabeRen.tsdb when missing. The database is compacted and synced when it is new
        /// or the root file has changed. PK folders with no Catalog version record are removed.
        /// Active vendors and the SQLite paths are read from the root database.
        /// </summary>
        private static bool ProcessLocalBraberenDatabaseForTerminalServicesStartup(string sRootLocalDatabaseFilePath, LogUtility oLog, string UserProfileDirectory, string RootDirectory, IEnumerable<string> TablesToCopy, List<LastUpdatedFileInfo> oUserProfileCopyFileInfo, out PKVendorList PKVendors, out List<string> sqlToAccessSqliteDatabases)
        {
            // Always the .mdb name in the profile, whether the root database is .mdb or .sdf.
            string UserProfileBrabeRenMDB = UserProfileDirectory + BRABEREN_DB_ACCESS;
            bool NeedToUpdateLocalDB = false;
            bool fileLastWriteTimesMatch;
            PKVendors = null;
            sqlToAccessSqliteDatabases = null;

            oLog.PostMessage("Root database is: " + sRootLocalDatabaseFilePath);
            FileInfo RootBraberenMDBInfo = new FileInfo(sRootLocalDatabaseFilePath);

            oLog.PostMessage("User database is: " + UserProfileBrabeRenMDB);
            FileInfo UserBraberenMDBInfo = new FileInfo(UserProfileBrabeRenMDB);

            // okay. We need to pull in the lastest local database.
            if (UserBraberenMDBInfo.Exists)
            {
                bool FoundFileTimestamp = false;
                foreach (LastUpdatedFileInfo UserProfileCopyFileInfo in oUserProfileCopyFileInfo)
                {
                    // The root database's record is keyed by a backslash plus its file name, such
                    // as \Braberen.sdf. It is present only when MDBFileList.txt listed that file
                    // on an earlier run.
                    if (UserProfileCopyFileInfo.DatabaseRelativePath.Equals("\\" + RootBraberenMDBInfo.Name, StringComparison.OrdinalIgnoreCase))
                    {
                        FoundFileTimestamp = true;
                        // True when the saved last-write text differs from the root file's, which
                        // forces the compact and sync below.
                        fileLastWriteTimesMatch = UserProfileCopyFileInfo.RootFileLastWriteTime.ToString() != RootBraberenMDBInfo.LastWriteTime.ToString();
                        if (fileLastWriteTimesMatch)
                        {
                            // ensure we compact and update the below lines of code
                            NeedToUpdateLocalDB = true;
                        }
                        break;
                    }
                }
                if (FoundFileTimestamp == false)
                {
                    // No saved record for the root database also forces an update.
                    NeedToUpdateLocalDB = true;
                }

                if (NeedToUpdateLocalDB == false)
                {
                    oLog.PostMessage("Time stamp of file indicates that local user database updates are not needed");
                }
            }
            else
            {
                // we did not find a local DB, so we need to create a new one.
                // the new one will need to be a copy of BlankBrabeRen.tsdb.
                var blankBraberenTSDB = new FileInfo(RootDirectory + @"\BlankBrabeRen.tsdb");
                if (!blankBraberenTSDB.Exists)
                {
                    oLog.PostMessage("An error occurred, BlankBrabeRen.tsdb could not be found in the base terminal services client");
                    return false;
                }

                oLog.PostMessage("Could not find existing user database - creating a new one");
                // Copies without overwrite; the profile file was found absent above.
                blankBraberenTSDB.CopyTo(UserProfileBrabeRenMDB);

                UserBraberenMDBInfo.Refresh();
                // The attributes are reset so a read-only template does not produce a read-only
                // profile database.
                UserBraberenMDBInfo.Attributes = FileAttributes.Normal;

                NeedToUpdateLocalDB = true;
            }

            
            if (NeedToUpdateLocalDB)
            {
                #region Compact local user Braberen database

                oLog.PostMessage("Start: compact local user database.");

                string error;
                // Compaction goes through the OleDb provider. Its error text is logged whether
                // empty or not, and is then passed into the sync as the starting ErrorMessage.
                DBFactory.CompactDatabase(ZALDETIA.AutoloaderLib.DataProviderType.OleDb, UserBraberenMDBInfo.FullName, out error);

                oLog.PostMessage(error);
                
                oLog.PostMessage("End: compact local user database.");

                #endregion

                #region Updating braberen database

                oLog.PostMessage("Start sync of local user database");

                // Schema-updates the profile database, then copies each table in TablesToCopy from
                // the root database into it.
                if (!UpdateBraberenDB(UserBraberenMDBInfo.FullName, RootBraberenMDBInfo.FullName, RootDirectory, TablesToCopy, ref error))
                {
                    oLog.PostMessage("An error occurred while updating " + UserBraberenMDBInfo.FullName);
                    if (!string.IsNullOrEmpty(error))
                    {
                        oLog.PostMessage(error);
                    }
                    return false;
                }

                oLog.PostMessage("End sync of local user database");

                #endregion
            }

            // cleanup Client directories that do not have entries in the versions tables.
            foreach(string sSubDirPath in Directory.GetDirectories(UserProfileDirectory + "\\Configurators\\PP\\PP1", "PK*", SearchOption.TopDirectoryOnly))
            {
                string sVersion;

                // Strips the PK prefix that the PK* search pattern matched, leaving the version
                // digits.
                sVersion = Path.GetFileName(sSubDirPath).Substring("pk".Length);

                int iVersion = 0;
                // Runs on every call, whether or not the database was updated. For example, with
                // PK42 and PK7 under PP1 and only a Catalog version record for 42, PK42 stays and
                // PK7 is deleted. PKabc and PK0 are left alone, and delete failures are ignored.
                if(int.TryParse(sVersion, out iVersion) && iVersion > 0)
                {
                    if(false == LocalDataAccess.clsDataAccessStatic.MDBHasVersionRecord(UserBraberenMDBInfo.FullName, ConfiguratorTypes.Catalog, iVersion))
                    {
                        try
                        {
                            Directory.Delete(sSubDirPath, true);
                        }
                        catch 
                        { }
                    }
                }
            }

            // Get the list of validated, active PKVendors.
            PKVendors = LocalDataAccess.clsDataAccessStatic.GetActivePKVendors(sRootLocalDatabaseFilePath, false);
            // Both this list and the vendor list come from the root database, not from the profile
            // copy.
            sqlToAccessSqliteDatabases = LocalDataAccess.clsDataAccessStatic.GetSqlToAccessDatabaseInfoPaths(sRootLocalDatabaseFilePath);

            return true;
        }

        /// <summary>
        /// Applies the schema and row updaters to the profile database for each version set it is
        /// behind on, stopping at the first failure. It then copies each named table from the root
        /// database. ErrorMessage keeps whatever the caller passed in unless an exception or a
        /// failed table copy overwrites it.
        /// </summary>
        private static bool UpdateBraberenDB(string PathToUserProfileBrabeRenMDB, 
            string PathToRootBrabeRenMDB, string RootDirectory, 
            IEnumerable<string> TablesToCopy, ref string ErrorMessage)
        {
            string DBSchemaUpdateXmlFileLocation = RootDirectory + "\\DBSchemaUpdater.xml";
            bool success = false;

            var schemaInformation = ZALDETIA.LocalDataAccess.clsDataAccessStatic.GetBraberenDatabaseSchemaUpdateInformation(PathToUserProfileBrabeRenMDB, DBSchemaUpdateXmlFileLocation);
            VersionsSetList schemaInformation_filtered = new VersionsSetList();
            if (schemaInformation != null)
            {
                foreach (VersionsSet verSet in schemaInformation)
                {
                    // This is the case where the versions are at or higher then what the database. If
                    // the database is at a higher set, then we should not be applying it.
                    if (verSet.HighestCurrentVersion >= verSet.LocalCurrentVersion)
                        schemaInformation_filtered.Add(verSet);
                }
            }
            if (schemaInformation_filtered.Count > 0)
            {
                string DBRowsUpdateXmlFileLocation = RootDirectory + "\\DBRowsUpdater.xml";

                PostProcess oPostProcess = new PostProcess();
                foreach (VersionsSet OneVersionSet in schemaInformation_filtered)
                {
                    try
                    {
                        // A LocalCurrentVersion of -1 starts from version 1. For example, Local 5
                        // and Highest 8 run versions 5 to 8, and Local -1 and Highest 3 run 1 to
                        // 3. Local 9 and Highest 8 was already filtered out above.
                        int startVersion = (OneVersionSet.LocalCurrentVersion == -1) ? 1 : OneVersionSet.LocalCurrentVersion;

                        success = oPostProcess.RunProcess(PathToUserProfileBrabeRenMDB,
                                                                        DBRowsUpdateXmlFileLocation,
                                                                        DBSchemaUpdateXmlFileLocation,
                                                                        startVersion,
                                                                        OneVersionSet.HighestCurrentVersion,
                                                                        OneVersionSet.SetNumber,
                                                                        null,
                                                                        string.Empty); // No localization needed for autoloader
                    }
                    catch (Exception Ex)
                    {
                        success = false;
                        ErrorMessage = Ex.ToString();
                    }
                    // Later sets are not attempted after a failure, and the table copy is skipped.
                    if (!success)
                    {
                        break;
                    }
                }
            }
            else
            {
                // Nothing to apply counts as success, including when the schema information is
                // null.
                success = true;
            }

            if (success)
            {
                // Tables are copied only after every set succeeded, and the first failing table
                // ends the method with false.
                foreach (string TableToCopy in TablesToCopy)
                {
                    if (!LocalDataAccess.clsDataAccessStatic.CopyTable(PathToRootBrabeRenMDB, PathToUserProfileBrabeRenMDB, TableToCopy))
                    {
                        ErrorMessage = "Unable to copy " + TableToCopy + " from " + PathToRootBrabeRenMDB + " to " + PathToUserProfileBrabeRenMDB;
                        return false;
                    }
                }
            }

            return success;
        }

        /// <summary>
        /// Schema and row update only, with no table copy. ErrorMessage starts empty and holds
        /// exception text only when RunProcess threw. A null maxSetNumber applies every qualifying
        /// set; otherwise sets numbered above it are skipped.
        /// </summary>
        private static bool UpdateBraberenDB(string databaseLocation, string RootDirectory, out string ErrorMessage, int? maxSetNumber)
        {
            ErrorMessage = string.Empty;

            string DBSchemaUpdateXmlFileLocation = RootDirectory + "\\DBSchemaUpdater.xml";
            bool success = false;

            var schemaInformation = ZALDETIA.LocalDataAccess.clsDataAccessStatic.GetBraberenDatabaseSchemaUpdateInformation(databaseLocation, DBSchemaUpdateXmlFileLocation);
            VersionsSetList schemaInformation_filtered = new VersionsSetList();
            if (schemaInformation != null)
            {
                foreach (VersionsSet verSet in schemaInformation)
                {
                    // This is the case where the versions are at or higher then what the database. If
                    // the database is at a higher set, then we should not be applying it.
                    if (verSet.HighestCurrentVersion >= verSet.LocalCurrentVersion)
                        schemaInformation_filtered.Add(verSet);
                }
            }
            if (schemaInformation_filtered.Count > 0)
            {
                string DBRowsUpdateXmlFileLocation = RootDirectory + "\\DBRowsUpdater.xml";

                PostProcess oPostProcess = new PostProcess();
                foreach (VersionsSet OneVersionSet in schemaInformation_filtered)
                {
                    try
                    {
                        // For example, maxSetNumber 7 with sets 3 and 9 runs set 3 and skips set
                        // 9. A skipped set counts as success, so the loop continues.
                        if (maxSetNumber != null && OneVersionSet.SetNumber > maxSetNumber)
                        {
                            success = true;
                            continue;
                        }

                        // Same start rule as the other overload: a LocalCurrentVersion of -1
                        // starts at version 1.
                        int startVersion = (OneVersionSet.LocalCurrentVersion == -1) ? 1 : OneVersionSet.LocalCurrentVersion;

                        success = oPostProcess.RunProcess(databaseLocation,
                                                                        DBRowsUpdateXmlFileLocation,
                                                                        DBSchemaUpdateXmlFileLocation,
                                                                        startVersion,
                                                                        OneVersionSet.HighestCurrentVersion,
                                                                        OneVersionSet.SetNumber,
                                                                        null,
                                                                        string.Empty); // No localization needed for autoloader
                    }
                    catch (Exception Ex)
                    {
                        success = false;
                        ErrorMessage = Ex.ToString();
                    }
                    if (!success)
                    {
                        break;
                    }
                }
            }
            else
            {
                success = true;
            }

            return success;
        }


    }
}
