/*
 * Checks whether a packed PK version is complete on disk and recorded in the local Versions table,
 * rebuilds a PK version by applying binary patch files to the previous version's files, unzips
 * archives, and manages the local manifest files and a disk-space check. Most other public methods
 * forward to m_oDataAccessModule, passing the shared UpdateServer and SessionID, and create that
 * module through InitDataAccessModule when it is still null. Those wrappers usually catch
 * exceptions, write them with PostMessageToLogFile, and return a neutral value instead of
 * throwing. RootDirectory anchors every local path used here: the pk folders,
 * AutoloaderManifest.xml and the other manifest files.
 */
using System;
using System.IO;
using System.Collections;
using System.Net;
using System.Xml;
using System.Xml.Linq;
using System.Windows.Forms;
using ZALDETIA.Autoloader;
using ZALDETIA.Autoloader.Shared;
using ZALDETIA.AutoloaderLib.Shared;
using System.Data;
using System.Data.Common;
using Ionic.Zip;
using System.DirectoryServices;
using System.Net.Sockets;
using System.Data.SqlClient;
using System.Security.Permissions;
using System.Security;
using System.Security.AccessControl;
using System.Data.SqlServerCe;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        #region public functions

        // Check to see if the PK version, and all of the source databases are available already
        // If not return false, so that the calling app will display the Splash Screen and start the packer/download
        public bool IsPKExist(Guid versionID, string workingPath, int pkVersion, BrandVersionList PKBrandVersions, out BrandVersionList MissingBrands, List<int> BrandsToCheck)
        {
            // MissingBrands stays null unless a brand database file is found missing, so a null
            // value does not mean the check ran.
            MissingBrands = null;
            // The PK folder is built from plain strings, e.g. RootDirectory "C:\Root", workingPath
            // "Data" and pkVersion 12 give "C:\Root\Data\pk12".
            string thisPkFolder = this.RootDirectory + "\\" + workingPath + "\\pk" + pkVersion.ToString();

            bool pkExists = System.IO.Directory.Exists(thisPkFolder);

            // The first selected column, PKVersion, is the one compared with pkVersion below;
            // VersionID is also selected so the command builder can build a delete for the row.
            string sSQL = "SELECT PKVersion, VersionID FROM Versions WHERE VersionID = '" + versionID + "'";

            bool existing = false;
            // The connection, adapter and command builder all come from DBFactory for
            // m_eDataProviderType. The builder is not called directly, but it has to stay alive
            // until adapter.Update runs, because it supplies the delete command that Update uses.
            using (var connection = ZALDETIA.AutoloaderLib.DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String))
            {
                connection.Open();
                using (var adapter = ZALDETIA.AutoloaderLib.DBFactory.GetDataAdapter(this.m_eDataProviderType, sSQL, connection))
                {
                    using (var builder = ZALDETIA.AutoloaderLib.DBFactory.GetCommandBuilder(this.m_eDataProviderType, adapter))
                    {
                        var dataset = new DataSet();
                        adapter.Fill(dataset);
                        // The version is recorded only when exactly one row comes back, its
                        // PKVersion is not DBNull, and it equals pkVersion. For example, a stored
                        // 11 checked against pkVersion 12 leaves existing false.
                        if (dataset.Tables[0].Rows.Count == 1
                            && dataset.Tables[0].Rows[0][0] != System.DBNull.Value
                            && Convert.ToInt32(dataset.Tables[0].Rows[0][0]) == pkVersion)
                        {
                            existing = true;
                        }
                        // When the folder is gone but the row still claims this version, the row
                        // is deleted so the table stops recording a PK that is not on disk. The
                        // local existing flag stays true, but pkExists is false, so the method
                        // still returns false.
                        if (!pkExists)
                        {
                            if (existing)
                            {
                                dataset.Tables[0].Rows[0].Delete();
                                adapter.Update(dataset);
                            }
                        }
                    }
                }
            }

            // This is the return value. It becomes true only when both the folder and the matching
            // row exist, and the first missing brand database sets it back to false.
            bool missingBrandCount = false;

            if (pkExists && existing != false)
            {
                missingBrandCount = true;
                // The second argument tells GetAccessibleBrandVersions whether a BrandsToCheck
                // filter was supplied; the list itself is passed through as well.
                foreach (BrandVersion sRow in GetAccessibleBrandVersions(PKBrandVersions, BrandsToCheck != null, BrandsToCheck))
                {
                    // An empty BrandName means the brand's database sits directly in the pk
                    // folder; otherwise it sits in a subfolder of that name, e.g.
                    // "C:\Root\Data\pk12\B1\ParadigmPlus.mdb".
                    string brandName = string.IsNullOrEmpty(sRow.BrandName) ? string.Empty : ("\\" + sRow.BrandName);
                    // A brand counts as present when either the .mdb or the .db3 database file
                    // exists.
                    if (!System.IO.File.Exists(thisPkFolder + brandName + "\\ParadigmPlus.mdb") && !System.IO.File.Exists(thisPkFolder + brandName + "\\ParadigmPlus.db3"))
                    {
                        // The first missing brand creates the list and forces a false result; each
                        // later missing brand is only added to the list.
                        if (MissingBrands == null)
                        {
                            missingBrandCount = false;
                            MissingBrands = new BrandVersionList();
                        }
                        MissingBrands.Add(sRow);
                    }
                }
            } // clean up pk if it exists but isn't in the dataset, (meaning previously wasn't finished)
            else if (pkExists && existing == false)
            {
                // A folder with no matching row is treated as an unfinished earlier run. It is
                // deleted recursively, and a failed delete is ignored, so the method still returns
                // false.
                try
                {
                    var di = new System.IO.DirectoryInfo(thisPkFolder);
                    di.Delete(true);
                }
                catch
                {
                }
            }
            // False means the folder is absent, the matching row is absent, or at least one
            // accessible brand has no database file.
            return missingBrandCount;
        }

        public bool UserCanInstallBaseCamp()
        {
            bool user_can_install_basecamp = false;

            // All four conditions must hold. User_ID has to parse as a Guid, otherwise the Guid
            // constructor throws out of this method.
            if (!this.DisableBaseCampLink 
                && !IsBaseCampInstalled()
                && !IsUserInternal(new Guid(this.User_ID))
                && IsAnAdministrator())
            {
                user_can_install_basecamp = true;
            }
            return user_can_install_basecamp;
        }

        public CacheTypes GetCacheType()
        {
            if (string.IsNullOrEmpty(DataCacheDirectory))
            {
                return CacheTypes.None;
            }
            else
            {
                // Local is decided by an ordinal, case-sensitive substring test. With
                // RootDirectory "C:\Root", the cache folder "C:\Root\Cache" is Local, while
                // "\\server\share" or "c:\root\Cache" is Network.
                if( DataCacheDirectory.Contains(RootDirectory) )
                {
                    return CacheTypes.Local;
                }
                return CacheTypes.Network;
            }
            
        }

        #endregion

        #region public functions

        public string GetClientsForUser(string sSessionID, Guid gUserID)
        {
            string sValue = "";
            try
            {
                // Module creation sits inside the try here, so a failure to create it is logged
                // and an empty string is returned.
                if (m_oDataAccessModule == null)
                {
                    InitDataAccessModule();
                }
                sValue = m_oDataAccessModule.GetClientsForUser(this.UpdateServer, sSessionID, gUserID);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.GetClientsForUser");
            }
            return sValue;
        }

        public void GetThrottleInfo(string sSessionID, string sClientIds, ref bool bClientException, ref bool bUsingThrottling, ref bool bMaxThrottleExceeded, ref string sEmail)
        {
            int iMaxThrottleCount = 0;
            string sThrottleProfile = "";
            // The flags are cleared before any work, so callers see false for each of them if the
            // module call throws; sEmail keeps whatever the module had written by then.
            // InitDataAccessModule is called outside the try and can throw to the caller.
            bClientException = false;
            bUsingThrottling = false;
            bMaxThrottleExceeded = false;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                m_oDataAccessModule.GetAutoloaderThrottleSettings(this.UpdateServer, sSessionID, ref iMaxThrottleCount, ref sEmail, ref sThrottleProfile, ref bUsingThrottling);

                // Throttling applies only when the server has it enabled and its profile matches
                // m_sAutoloaderThrottlingProfile, compared without regard to case.
                if (bUsingThrottling && (sThrottleProfile.ToLower() == m_sAutoloaderThrottlingProfile.ToLower()))
                {
                    bClientException = m_oDataAccessModule.GetAutoloaderThrottleClientExceptions(this.UpdateServer, sSessionID, sClientIds);
                    // A client on the exception list skips the count check, so
                    // bMaxThrottleExceeded stays false for it.
                    if (!bClientException)
                    {
                        int iCount = 0;
                        iCount = m_oDataAccessModule.GetAutoloaderThrottleRecordCount(UpdateServer, sSessionID);

                        // Reaching the limit counts as exceeding it: with a maximum of 50 and a
                        // count of 50, the flag is set and the notification mail goes to the
                        // address from the server settings.
                        if (iCount >= iMaxThrottleCount)
                        {
                            bMaxThrottleExceeded = true;
                            SendMailForThrottling(sEmail, "Updates were available but Throttling is enabled for this environment and max throttling count has been exceeded.");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.SendDownloadInformation");
            }
        }

        public void InsertOrUpdateAutoloaderThrottleRecord(string sUpdateServer, string sSessionID, string sMachineID, int Progress)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                this.m_oDataAccessModule.InsertOrUpdateAutoloaderThrottleRecord(sUpdateServer, sSessionID, sMachineID, Progress);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.InsertOrUpdateAutoloaderThrottleRecord");
            }
        }

        public void InsertAutoloaderServerSideRecords(AutoloaderServerSideUpdateRecordList records)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                this.m_oDataAccessModule.InsertAutoloaderServerSideRecords(this.UpdateServer, records.SessionID, records.GetSerialization());
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.InsertAutoloaderServerSideRecords");
            }
        }

        public void InsertAutoloaderSession(string UpdateServer, string SessionID, Guid UserID, Guid MachineID, DateTime StartTime)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                m_oDataAccessModule.InsertAutoloaderSession(UpdateServer, SessionID, UserID, MachineID, StartTime);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.InsertAutoloaderSession");
            }
        }

        public void UpdateAutoloaderSession(string UpdateServer, string SessionID, AutoloaderProgressStatusTypes Status, DateTime EndTime)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                // The status is sent as its enum number: InProgress 0, Successful 1, Unsuccessful
                // 2.
                m_oDataAccessModule.UpdateAutoloaderSession(UpdateServer, SessionID, Convert.ToInt32(Status), EndTime);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.UpdateAutoloaderSession");
            }
        }

        public string GetInternalIPAddress()
        {
            string theIPAddress = string.Empty;
            // DNS lookup failures are not caught here and reach the caller.
            IPHostEntry myIPHostEntry = Dns.GetHostEntry(Dns.GetHostName());
            foreach (IPAddress theIPAddr in myIPHostEntry.AddressList)
            {
                if (theIPAddr.AddressFamily == AddressFamily.InterNetwork)
                {
                    theIPAddress = theIPAddr.ToString();
                    break;
                }
            }

            // An IPv6 address is returned only when the host has no IPv4 address at all. An empty
            // string means neither kind was found.
            if (string.IsNullOrEmpty(theIPAddress))
            {
                foreach (IPAddress theIPAddr in myIPHostEntry.AddressList)
                {
                    if (theIPAddr.AddressFamily == AddressFamily.InterNetworkV6)
                    {
                        theIPAddress = theIPAddr.ToString();
                        break;
                    }
                }
            }

            return theIPAddress;
        }

        public void GetListOfAllowablePK(string sUpdateServer, string sSessionID, out List<int> lAllowable)
        {
            // The list starts empty, and it stays empty if the module throws before assigning it;
            // module creation runs outside the try and can throw to the caller.
            lAllowable = new List<int>();
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                this.m_oDataAccessModule.GetListOfAllowablePK(sUpdateServer, sSessionID, out lAllowable);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.Message, "AutoloaderLib.GetListOfAllowablePK");
            }
        }

        public bool ApplyPKPatchFiles(string PatchFolderName, int ThisVersionNumber, int PreviousVersionNumber, int BrandID, IEnumerable<BrandVersion> BrandVersions)
        {
            // This overload drops the failure text and returns only the success flag.
            string FailureReason = string.Empty;
            return ApplyPKPatchFiles(PatchFolderName, ThisVersionNumber, PreviousVersionNumber, BrandID, BrandVersions, ref FailureReason);
        }
        public bool ApplyPKPatchFiles(string PatchFolderName, int ThisVersionNumber, int PreviousVersionNumber, int BrandID, IEnumerable<BrandVersion> BrandVersions, ref string FailureReason)
        {
            bool bIsAllPatched = true;
            int iErrorNumber = 0;
            // The folder is walked depth-first: every qualifying subfolder is patched before the
            // files of this folder, and the first failure anywhere ends the whole call.
            if (!Directory.Exists(PatchFolderName))
            {
                FailureReason = "The patch folder name, " + PatchFolderName + ", does not exist.";
                return false;
            }

            var di = new DirectoryInfo(PatchFolderName);

            foreach (var subdir in di.GetDirectories())
            {
                bool isExpectedFolder = true;
                // When patching the base brand (BrandID 0), subfolders named after a brand with a
                // non-zero BrandID are skipped. For example, a BrandVersion with BrandID 3 and
                // name "B3" keeps folder "B3" out of the run. For any other BrandID, every
                // subfolder is descended.
                if (BrandID == 0)
                {
                    foreach (BrandVersion mRow in BrandVersions)
                    {
                        if (mRow.BrandID != 0)
                        {
                            if (subdir.Name == mRow.BrandName)
                            {
                                isExpectedFolder = false;
                                break;
                            }
                        }
                    }
                }
                if (isExpectedFolder)
                {
                    bIsAllPatched = ApplyPKPatchFiles(subdir.FullName, ThisVersionNumber, PreviousVersionNumber, BrandID,
                                                      BrandVersions, ref FailureReason);

                    // A failing subfolder returns at once, and the FailureReason it set is passed
                    // up unchanged.
                    if (!bIsAllPatched)
                    {
                        return false;
                    }
                }
            }

            // Every failure path has returned by this point, so this branch is always taken.
            if (bIsAllPatched)
            {
                foreach (var file in di.GetFiles())
                {
                    if (file.Extension.ToLower() == ".patch")
                    {
                        bool fileSuccessfullyPatched = false;

                        // The previous version's file is found by rewriting the patch path. For
                        // example, with ThisVersionNumber 12 and PreviousVersionNumber 11,
                        // "C:\R\pk12\D\app.12.dll.patch" becomes "C:\R\pk12\D\app.11.dll.patch",
                        // then "C:\R\pk12\D\app.11.dll", and after the pk step
                        // "C:\R\pk11\D\app.11.dll". Each Replace changes every match anywhere in
                        // the path.
                        string replaceString = "." + PreviousVersionNumber.ToString() + ".";
                        string searchString = "." + ThisVersionNumber.ToString() + ".";

                        string PrevVersionFileName = file.FullName.Replace(searchString, replaceString);
                        PrevVersionFileName = PrevVersionFileName.Replace(".patch", "");

                        string replaceStr = "pk" + PreviousVersionNumber.ToString();
                        string searchStr = "pk" + ThisVersionNumber.ToString();

                        PrevVersionFileName = PrevVersionFileName.Replace(searchStr, replaceStr);
                        // searchStr holds no ".patch", so PatchFolderToRemove equals searchStr,
                        // e.g. "pk12". The replace on the next path therefore leaves the patch
                        // file's full name as it is.
                        string PatchFolderToRemove = searchStr.Replace(".patch", "");
                        // Output goes to the patch file's folder with ".patch" removed from its
                        // path, e.g. "C:\R\pk12\D.patch" becomes "C:\R\pk12\D". The folder is
                        // created when it is missing.
                        string destFileDir = file.DirectoryName.Replace(".patch", "");

                        if (!Directory.Exists(destFileDir))
                        {
                            Directory.CreateDirectory(destFileDir);
                        }
                        string PatchFileName = file.FullName.Replace(searchStr, PatchFolderToRemove);

                        // The rebuilt file keeps the new version's name without the suffix, e.g.
                        // "C:\R\pk12\D\app.12.dll".
                        string NewFileName = file.FullName.Replace(".patch", "");

                        // When the previous version's file is missing, no patch is attempted and
                        // the file counts as failed.
                        if (File.Exists(PrevVersionFileName))
                        {
                            try
                            {
                                fileSuccessfullyPatched = ApplyPatch(PrevVersionFileName, NewFileName, PatchFileName,
                                                                     out iErrorNumber);
                            }
                            catch (Exception ex)
                            {
                                fileSuccessfullyPatched = false;
                                FailureReason = "Exception happened within ApplyPatch: " + ex.ToString();
                            }
                        }

                        if (!fileSuccessfullyPatched)
                        {
                            // With no error number and no message yet, the failure is reported as
                            // the missing previous file. Otherwise the text is prefixed with the
                            // code, e.g. "Error Number: 5. ...".
                            if (iErrorNumber == 0 && string.IsNullOrEmpty(FailureReason))
                            {
                                FailureReason = "File " + PrevVersionFileName + " does not exist.";
                            }
                            else
                            {
                                FailureReason = "Error Number: " + iErrorNumber + ". " + FailureReason;
                            }

                            return false;
                        }

                        bIsAllPatched = true;
                    }
                    else
                    {
                        // Files without the .patch extension are copied as they are into the same
                        // destination folder, overwriting any existing copy, and the copy is then
                        // checked for existence.
                        string destFileDir = file.DirectoryName.Replace(".patch", "");

                        if (!Directory.Exists(destFileDir))
                        {
                            Directory.CreateDirectory(destFileDir);
                        }
                        string newFile = destFileDir + @"\" + file.Name;
                        file.CopyTo(newFile , true);
                        if (!File.Exists(newFile))
                        {
                            FailureReason = "Non-patch file " + newFile + " does not exist.";
                            return false;
                        }
                    }
                }
            }
            return bIsAllPatched;
        }

        private bool ApplyPatch(string sPreviousVersionFile, string sNewName, string sPatchFileName, out int ErrorNumber)
        {
            ErrorNumber = 0;
            bool pversion = false;
            // The MSDelta object from ZALDETIABinaryDiff writes sNewName from the previous file
            // and the patch. Its ErrorNumber is read only when ApplyPatch returns false.
            var binarydiff = new ZALDETIABinaryDiff.MSDelta();
            pversion = binarydiff.ApplyPatch(sPreviousVersionFile, sPatchFileName, sNewName);
            if (!pversion)
            {
                ErrorNumber = binarydiff.ErrorNumber;
            }
            return pversion;
        }

        private bool IsSccmExceptionFile(string fileName)
        {
            bool isExceptionFile = false;
            if (!string.IsNullOrEmpty(fileName))
            {
                // Leading and trailing backslashes are trimmed, e.g. "\bin\app.exe\" becomes
                // "bin\app.exe". A null or empty name is never an exception file.
                fileName = fileName.Trim(new []{'\\'});
                if (null != SccmExceptionFiles && SccmExceptionFiles.Count > 0)
                {
                    // The exact-name check lowercases only the file name, so it can match only
                    // list entries that are stored in lowercase.
                    isExceptionFile = SccmExceptionFiles.Contains(fileName.ToLower());
                }
                if (!isExceptionFile && null != SccmExceptionFilePatterns && SccmExceptionFilePatterns.Count > 0)
                {
                    // The regular-expression patterns are tried only when the exact-name check
                    // fails, and they ignore case; the first match ends the search.
                    foreach (string pattern in SccmExceptionFilePatterns)
                    {
                        if (Regex.IsMatch(fileName, pattern, RegexOptions.IgnoreCase))
                        {
                            isExceptionFile = true;
                            break;
                        }
                    }
                }
            }
            return isExceptionFile;
        }

        public bool CopyFileChunkFromCache(string cacheFile, string destinationFilePath, int fileSize)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                return m_oDataAccessModule.CopyFileChunkFromCache(cacheFile, destinationFilePath, fileSize);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.CopyFileChunkFromCache");
                return false;
            }
        }

        public AutoloaderReturnCode SaveAutoLoaderUpdateLogging(AutoLoaderUpdateLogList records)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                return m_oDataAccessModule.SaveAutoLoaderUpdateLogging(this.UpdateServer, records.SessionID,
                                                                       records.GetSerialization());
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.SaveAutoLoaderUpdateLogging");
                return AutoloaderReturnCode.UnableToGetDataFromRemoteServer;
            }
        }

        private static int SortByZipfile(ZipFileStruct x, ZipFileStruct y)
        {
            // The version is padded to six digits so string order follows numeric order, e.g.
            // "a.zip000009" sorts before "a.zip000010", while unpadded "a.zip9" would sort after
            // "a.zip10".
            var sx = x.FileName + x.Version.ToString("000000");
            var sy = y.FileName + y.Version.ToString("000000");
            return sx.CompareTo(sy);
        }

        public static void UnzipFiles(string ZipFile, string Destination)
        {
            using (Ionic.Zip.ZipFile zips = Ionic.Zip.ZipFile.Read(ZipFile))
            {
                zips.UseZip64WhenSaving = Zip64Option.AsNecessary;
                foreach (ZipEntry entry in zips)
                {
                    // Every entry is checked just before it is extracted. An entry that would land
                    // outside Destination throws and stops the loop, and entries already extracted
                    // stay on disk.
                    if (!IsEntryInsideFolder(Destination, entry.FileName))
                    {
                        throw new InvalidDataException("Zip entry " + entry.FileName + " in " + ZipFile + " would be extracted outside of " + Destination + ".");
                    }
                    // Existing files at the destination are replaced without a prompt.
                    entry.Extract(Destination, ExtractExistingFileAction.OverwriteSilently);
                }
            }
        }

        private static bool IsEntryInsideFolder(string baseFolder, string entryName)
        {
            // An empty base folder resolves to the current directory.
            string root = Path.GetFullPath(string.IsNullOrEmpty(baseFolder) ? "." : baseFolder);
            // The trailing separator stops a sibling folder from passing the prefix test, e.g.
            // "C:\Dest\" does not prefix "C:\Destination\x.txt".
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            // GetFullPath resolves ".." segments, so "..\x.txt" under "C:\Dest\" becomes
            // "C:\x.txt" and fails the check. A rooted entry name replaces the root in
            // Path.Combine and fails the check too.
            string target = Path.GetFullPath(Path.Combine(root, entryName));
            return target.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Get the manifest files from the server then determine if there are any
        /// differences between the files on the server and the files here on the
        /// client.  If there aren't any then the update does not need to continue.
        /// </summary>
        /// <param name="ForceNewManifest"></param>
        /// <param name="SkipAutoloaderUpdater"></param>
        /// <param name="ExitCode"></param>
        /// <param name="ErrorMessages">error message TSV</param>
        /// <returns></returns>
        public bool SetupManifestFiles(bool ForceNewManifest, bool SkipAutoloaderUpdater, ref int ExitCode, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections)
        {
            bool res = false;
            bool deactivated = false;
            string sError = "";
            string result = "";
            // The same manifest path is checked by the one-day test, rewritten below, read by
            // CheckManifestNode and removed by DeleteManifests.
            string sFullPath = RootDirectory + "\\AutoloaderManifest.xml";
            // UserID and MachineID must parse as Guids, otherwise the constructor throws before
            // any work is done.
            var userID = new Guid(this.UserID);
            var machineID = new Guid(this.MachineID);

            // Unless a new manifest is forced, a local manifest created within the last 24 hours
            // ends the method with true, and nothing is fetched from the server.
            if (!ForceNewManifest)
            {
                //Check to see if the manifest is less than 1 day old.
                if (System.IO.File.Exists(sFullPath))
                {
                    if (System.IO.File.GetCreationTime(sFullPath) >= System.DateTime.Now.AddDays(-1))
                    {
                        res = true;
                        return res;
                    }
                }
            }

            // GetServerManifest fills result with the server manifest text and sets deactivated;
            // both are used on the failure path below.
            if (GetServerManifest(ref result, userID, ref deactivated))
            {
                // Data cache options are loaded only when this instance is not used by the cache
                // manager.
                if (!m_bForCacheManager)
                {
                    LoadDataCacheOptions(userID, machineID, this.RunningFromService);

                    // A missing or empty cache directory is fatal only when running from the
                    // service, where it returns false with NoNetworkPathAvailable. Otherwise the
                    // update goes on without a cache.
                    if (string.IsNullOrEmpty(this.DataCacheDirectory) || !Directory.Exists(this.DataCacheDirectory))
                    {
                        if (this.RunningFromService)
                        {
                            ExitCode = (int)AutoLoaderCheckExistingRegistryReturnCode.NoNetworkPathAvailable;
                            return false;
                        }
                    }
                    else
                    {
                        // Old cache locks are cleared only when the cache directory exists.
                        ClearOldCacheLocks();
                    }
                }

                var cacheValidationErrors = new AutoloaderServerSideUpdateRecordList(this.SessionID);
                var missingFileError = new AutoloaderServerSideUpdateRecordList(this.SessionID);
                // CompareAllManifests returns the manifest text to store locally and collects
                // validation and missing-file records in the two lists.
                sError = CompareAllManifests(result, this.RootDirectory, SkipAutoloaderUpdater, false, this, ref ErrorMessages, ref FailedSections, ref cacheValidationErrors, ref missingFileError);
                // Each cache validation error is written to the log file and also sent to the
                // server, then the list is cleared.
                if (cacheValidationErrors.Count > 0)
                {
                    foreach (AutoloaderServerSideUpdateRecord rec in cacheValidationErrors)
                    {
                        this.PostMessageToLogFile(rec.Error.Trim(), "Autoloader.CacheValidationError");
                    }
                    this.InsertAutoloaderServerSideRecords(cacheValidationErrors);
                    cacheValidationErrors.Clear();
                }
                if (missingFileError.Count > 0)
                {
                    this.InsertAutoloaderServerSideRecords(missingFileError);
                    missingFileError.Clear();
                }
                // An empty comparison result leaves res false even though the server manifest was
                // retrieved, and the local manifest is then left untouched.
                if (sError != "")
                {
                    res = true;
                    // The old manifest is deleted rather than overwritten, and the new file's
                    // creation time is set explicitly for the one-day check above.
                    var fi = new FileInfo(sFullPath);
                    if (fi.Exists)
                    {
                        fi.Delete();
                    }

                    StreamWriter sw = fi.CreateText();
                    sw.Write(sError);
                    sw.Close();
                    System.IO.File.SetCreationTime(sFullPath, System.DateTime.Now);
                }
            }
            else
            {
                // ExitCode changes only when no manifest text came back and the server reported
                // the autoloader as deactivated; otherwise the caller's value is kept.
                res = false;

                PostMessageToLogFile("Cannot get ServerManifest.xml from the server.", "Autoloader.StartAutoloaderManually");
                if (string.IsNullOrEmpty(result))
                {
                    if( deactivated)
                    {
                        ExitCode = (int)AutoLoaderCheckExistingRegistryReturnCode.InvalidAutoloaderStatus;
                    }
                }
            }
            return res;
        }


        public bool IsEnoughDiskSpace(clsMachineInfo machineInfo, ref string result)
        {
            bool enough = false;
            //this does not work for windows 98 since it would not find WIN32_LOGICALDISK, in this case, just bypass it.
            if (machineInfo.OSName.IndexOf("98") > 0)
            {
                return true;
            }

            // With no logical disk information, the space check is skipped and treated as enough.
            if (machineInfo.LogicalDisks.Count == 0)
            {
                return true;
            }

            string driveLetter = this.RootDirectory;
            // The drive is the first two characters of RootDirectory, e.g. "C:\Root" gives "C:".
            // It must equal LogicalDiskName exactly; when no disk matches, enough stays false and
            // the reported free space is 0.
            driveLetter = driveLetter.Substring(0, 2);

            int diskspace = 0;

            for (int i = 0; i < machineInfo.LogicalDisks.Count; i++)
            {
                LogicalDisk ld = (LogicalDisk)machineInfo.LogicalDisks[i];
                if (ld.LogicalDiskName == driveLetter)
                {
                    // Missing free-space text or "Not Available" is treated as enough space.
                    if (!string.IsNullOrEmpty(ld.LogicalDiskFreeSpace) && ld.LogicalDiskFreeSpace != "Not Available")
                    {
                        string str = "";
                        // Free space is expected as text such as "12,345 MB". Text without "MB"
                        // ends the search with enough still false.
                        int pos = ld.LogicalDiskFreeSpace.IndexOf("MB");
                        if (pos > 0)
                        {
                            str = ld.LogicalDiskFreeSpace.Remove(ld.LogicalDiskFreeSpace.IndexOf("MB"), 2);
                            if (str != null && str.Length > 0)
                            {
                                //remove thousands
                                int pos2 = str.IndexOf(",");
                                if (pos2 > 0)
                                {
                                    // Only the first comma is removed: "12,345 " becomes "12345 ",
                                    // which parses to 12345, but "1,234,567 " becomes "1234,567 ",
                                    // which fails to parse.
                                    str = str.Remove(str.IndexOf(","), 1);
                                }
                                try
                                {
                                    diskspace = System.Convert.ToInt32(str.Trim());
                                    // The megabyte count is divided by KILO_BITS, rounded to one
                                    // decimal place, and must be strictly greater than
                                    // MIN_DISK_SPACE.
                                    float freespace = diskspace / KILO_BITS;
                                    freespace = (float)Math.Round((decimal)freespace, 1);
                                    //convert MB to GB
                                    if (freespace > MIN_DISK_SPACE)
                                    {
                                        enough = true;
                                    }
                                }
                                catch
                                {
                                    // A value that cannot be parsed is treated as enough space
                                    // rather than blocking the update.
                                    enough = true;
                                }
                                break;
                            }
                            else
                            {
                                enough = true;
                                break;
                            }
                        }
                        else
                        {
                            break;
                        }
                    }
                    else
                    {
                        enough = true;
                        break;
                    }
                }

            }


            if (!enough)
            {

                string msg = "WARNING: To safely get an update, your machine should have at least 100 MB of disk space available on the " + driveLetter + " drive.  ";
                msg += "You currenly have " + diskspace.ToString() + " MB available.";
                PostMessageToLogFile(msg, "AutoloaderLib.IsEnoughDiskSpace");
                // The caller passes result as a format string: {0} receives MIN_DISK_SPACE_STR,
                // {1} the drive and {2} the free megabytes that were parsed.
                result = string.Format(result, MIN_DISK_SPACE_STR, driveLetter, diskspace.ToString());
            }
            else
            {
                PostMessageToLogFile("The machine has more than 100 MB of disk space in " + driveLetter + " drive to run autoloader.", "AutoloaderLib.IsEnoughDiskSpace");
            }
            return enough;
        }

        /// <summary>
        ///  Check manifest if particular node is open or closed
        /// </summary>
        /// <param name="nodeType"></param>
        /// <returns></returns>
        public bool CheckManifestNode(NodeTypes nodeType)
        {
            bool bStatus = false;
            try
            {
                string sManifestLocation = System.IO.Path.Combine(RootDirectory, "AutoloaderManifest.xml");
                var fi = new System.IO.FileInfo(sManifestLocation);
                if (fi.Exists)
                {
                    var manifest = new System.Xml.XmlDocument();
                    manifest.Load(sManifestLocation);

                    if (manifest.DocumentElement != null)
                    {
                        // GetNodeName gives the path of the node to select under the manifest's
                        // root element.
                        XmlNode node = manifest.DocumentElement.SelectSingleNode(nodeType.GetNodeName());
                        if (node != null)
                        {
                            XmlNode xmlStatus = node.Attributes["status"];
                            if (xmlStatus != null && !string.IsNullOrEmpty(xmlStatus.Value))
                            {
                                // Only a status attribute equal to "open", in any case, gives
                                // true. A missing file, node or attribute, any other value, or a
                                // load error gives false.
                                bStatus = (xmlStatus.Value.Equals("open", System.StringComparison.InvariantCultureIgnoreCase)) ? true : false;
                            }
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                PostMessageToLogFile("Error occurred trying to check the manifest node: " + ex.Message, "Autoloader.CheckManifestNode");
            }
            return bStatus;
        } // end CheckManifestNode

        /// <summary>
        /// Deletes existing manifest files so above function is forced to update.
        /// </summary>
        public void DeleteManifests(bool bDeleteAlStatus)
        {
            // Removing AutoloaderManifest.xml defeats the one-day check in SetupManifestFiles, so
            // its next call fetches the server manifest again.
            var fi = new FileInfo(RootDirectory + "\\AutoloaderManifest.xml");
            if (fi.Exists)
            {
                fi.Delete();
            }
            fi = new FileInfo(RootDirectory + "\\ConfiguratorManifest.xml");
            if (fi.Exists)
            {
                fi.Delete();
            }
            fi = new FileInfo(RootDirectory + "\\PKManifest.xml");
            if (fi.Exists)
            {
                fi.Delete();
            }

            // AutoloaderStatus.xml is deleted only on request; the three manifest files are
            // deleted on every call.
            if (bDeleteAlStatus)
            {
                fi = new FileInfo(RootDirectory + "\\AutoloaderStatus.xml");
                if (fi.Exists)
                {
                    fi.Delete();
                }
            }
            fi = null;
        }

        public void WriteCacheManagerSessionData(DateTime startTime, DateTime endTime, Guid userID)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                // MachineID must parse as a Guid. The current DataCacheDirectory, UpdateServer and
                // SessionID are recorded with the session times.
                this.m_oDataAccessModule.WriteCacheManagerSessionData(startTime, endTime, userID, new Guid(this.MachineID), this.DataCacheDirectory, this.UpdateServer, this.SessionID);
            }
            catch (Exception ex)
            {
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.WriteCacheManagerSessionData");
            }
        }

        /// <summary>
        /// Check if the cache folder contains any files
        /// </summary>
        /// <param name="directoryPath">Path of the directory to check</param>
        /// <returns>Flag if directory is empty or not</returns>
        public bool CheckIfCacheFolderEmpty(string directoryPath)
        {
            // count of number of files in the directory
            int countOfFiles = 0;

            bool result = false;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            // True only when the count succeeds and finds zero files. A failed count gives false,
            // the same as a folder that has files, and exceptions are not caught here.
            if (m_oDataAccessModule.GetFileCount(ref countOfFiles, directoryPath, string.Empty) ==
                    AutoloaderCacheCode.Success)
            {
                if (countOfFiles == 0)
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Gets the images' release versions
        /// </summary>
        /// <param name="zipFileNames">zip file names</param>
        /// <returns>list of object containing zipfilenames and releaseversions</returns>
        public ImageReleaseVersionsList GetImageReleaseVersions(IEnumerable<string> zipFileNames)
        {
            string serializedImageReleaseVersionList = string.Empty;
            ImageReleaseVersionsList imageReleaseVersionList = new ImageReleaseVersionsList();

            // An empty name list returns an empty result without creating the module or calling
            // the server.
            if (zipFileNames.Count() > 0)
            {
                if (m_oDataAccessModule == null)
                {
                    InitDataAccessModule();
                }

                // The names are joined with commas, e.g. "a.zip" and "b.zip" give "a.zip,b.zip".
                // Aggregate would throw on an empty sequence, which the count check rules out.
                var selectedZipFileNames = zipFileNames.Aggregate((s1, s2) => s1 + "," + s2);

                var returnCode = m_oDataAccessModule.GetImageReleaseVersions(selectedZipFileNames, ref serializedImageReleaseVersionList, this.UpdateServer, this.SessionID);
                if (returnCode == AutoloaderReturnCode.Success)
                {
                    // A failed call or an empty reply returns the empty list, with a log message
                    // that tells the two cases apart.
                    if (!string.IsNullOrEmpty(serializedImageReleaseVersionList))
                    {
                        imageReleaseVersionList.LoadSerialization(serializedImageReleaseVersionList);
                    }
                    else
                    {
                        PostMessageToLogFile(ZALDETIA.AutoloaderLib.Resources.Strings.NoImageVersionsAreAvailableToPurge, "AutoloaderLib.GetImageReleaseVersions");
                    }
                }
                else
                {
                    PostMessageToLogFile(ZALDETIA.AutoloaderLib.Resources.Strings.FailedToGetImageReleaseVersionFromServer, "AutoloaderLib.GetImageReleaseVersions");
                }
            }

            return imageReleaseVersionList;
        }

        /// <summary>
        /// Finds all the directories in the path in the cache
        /// that contains PK files and returns them.
        /// </summary>
        /// <param name="directoryPath">specified path</param>
        /// <param name="subDirectories">sub directories as an output</param>
        /// <returns>result of the operation</returns>
        public bool FindPKDirectoriesInCache(string directoryPath, ref IEnumerable<string> subDirectories)
        {
            bool returnValue = true;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                // On any exception, subDirectories keeps the value the caller passed in. The flags
                // (false, false) differ from the (false, true) and (true, true) used for the image
                // searches below.
                subDirectories = m_oDataAccessModule.FindDirectoriesInCache(directoryPath, false, false);
            }
            catch (DirectoryNotFoundException)
            {
                returnValue = false;
                PostMessageToLogFile("Directory not found: " + directoryPath, "AutoloaderLib.FindPKDirectoriesInCache");
            }
            catch(Exception ex)
            {
                returnValue = false;
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.FindPKDirectoriesInCache");
            }            

            //return the result of the operation.
            return returnValue;
        }

        /// <summary>
        /// Finds all the directories in the path in the cache
        /// that contains images files and returns them.
        /// </summary>
        /// <param name="cachePath">specified path</param>
        /// <param name="managedDirectories">managed directories as an output</param>
        /// <param name="manualDirectories">manual directories as an output</param>
        /// <returns></returns>
        public bool FindImagesDirectoriesInCache(string cachePath, ref IEnumerable<string> managedDirectories, ref IEnumerable<string> manualDirectories)
        {
            bool returnValue = true;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                // Each search has its own DirectoryNotFoundException handler, so a missing folder
                // for one search is only logged. The other search still runs and the method still
                // returns true.
                try
                {
                    managedDirectories = m_oDataAccessModule.FindDirectoriesInCache(cachePath, false, true);
                }
                catch (DirectoryNotFoundException dnfex)
                {
                    PostMessageToLogFile(dnfex.Message, "AutoloaderLib.FindImagesDirectoriesInCache");
                }

                // Like the managed search, a failed manual search leaves manualDirectories as the
                // caller passed it.
                try
                {
                    manualDirectories = m_oDataAccessModule.FindDirectoriesInCache(cachePath, true, true);
                }
                catch (DirectoryNotFoundException dnfex)
                {
                    PostMessageToLogFile(dnfex.Message, "AutoloaderLib.FindImagesDirectoriesInCache");
                }
            }
            catch (Exception ex)
            {
                returnValue = false;
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.FindImagesDirectoriesInCache");
            }

            //return the result of the operation.
            return returnValue;
        }

        /// <summary>
        /// Deletes folders in the cache
        /// </summary>
        /// <param name="foldersToDelete">folders to delete</param>
        /// <returns>result</returns>
        public bool TryDeletingFoldersInCache(IEnumerable<string> foldersToDelete)
        {
            // No files are passed, so only the given folders are deleted.
            return TryDeletingFilesFoldersInCache(foldersToDelete, new List<string>());
        }

        /// <summary>
        /// Deletes folders/files in the cache
        /// </summary>
        /// <param name="foldersToDelete">folders to delete</param>
        /// <param name="filesToDelete">files to delete</param>
        /// <returns>result</returns>
        public bool TryDeletingFilesFoldersInCache(IEnumerable<string> foldersToDelete, IEnumerable<string> filesToDelete)
        {
            bool returnValue = true;
            string debugMessages = string.Empty;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                //try to delete the folders in the cache.
                returnValue = m_oDataAccessModule.TryDeletingFilesFoldersInCache(foldersToDelete, filesToDelete, out debugMessages);
                // The module's debug messages are logged after every call that does not throw,
                // whether or not the deletes succeeded.
                PostMessageToLogFile(debugMessages, "AutoloaderLib.TryDeletingFilesFoldersInCache");
            }
            catch (Exception ex)
            {
                returnValue = false;
                PostMessageToLogFile(ex.ToString(), "AutoloaderLib.TryDeletingFilesFoldersInCache");
            }

            //return the status.
            return returnValue;  
        }

        /// <summary>
        /// Gets PKs that need to be archived and purged based on the definition on the server for the
        /// maximum that should still exist on the network cache.
        /// </summary>
        /// <param name="inputParams"></param>
        /// <param name="outputParams"></param>
        /// <returns></returns>
        public bool GetCacheManagerPKTargets(string inputParams, ref string outputParams)
        {
            // A null or empty input returns false before the module is created or the server is
            // called.
            bool result = true;

            //Is passed in a list of PKVersion to Brand BrandVersion definitions to compare with the server
            if (string.IsNullOrEmpty(inputParams))
                return false;

            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            try
            {
                var retVal = this.m_oDataAccessModule.GetCacheManagerPKTargets(inputParams, ref outputParams, this.UpdateServer, this.SessionID);
                // A success code with empty output still counts as failure, so a true result
                // always comes with non-empty outputParams.
                if (retVal != AutoloaderReturnCode.Success || string.IsNullOrEmpty(outputParams))
                {
                    result = false;
                }
            }
            catch (Exception ex)
            {
                result = false;
                this.PostMessageToLogFile(ex.ToString(), "AutoloaderLib.GetPKsToArchive");
            }

            //return the result of the operation.            
            return result;
        }

        #endregion // public functions

        #region private classes & functions

        #endregion // private functions 

        /// <summary>
        /// UpdateAutoloaderSession sends these as their numbers, so the explicit values are what
        /// the server receives.
        /// </summary>
        public enum AutoloaderProgressStatusTypes
        {
            InProgress = 0,
            Successful = 1,
            Unsuccessful = 2,
        }

        public enum PKManifestFileType
        {
            ZipFiles = 0,
            PatchFiles = 1,
            UnzippedFiles = 2,
            Manual = 3,
            PatchManual = 4,
        }

    } // AutoloaderLib class
} // ZALDETIA.AutoloaderLib namespace
