/*
 * Reads the attributes of a configuration XML element into this object's settings, and provides
 * helpers for the update process. The helpers rebuild chunked and base64-encoded zip files and
 * extract them, and list configurators from the local database and from the server. Others hash
 * files and check that downloaded package databases exist on disk. ProcessNode fills the fields
 * that InitDataAccessModule passes to DataAccessManager.Init. Because the manager is built only
 * when m_oDataAccessModule is null, those settings take effect only if parsed before the first
 * server call. The server calls share that lazily built manager, UpdateServer and SessionID.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.DirectoryServices;
using System.IO;
using System.Management;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;
using System.Runtime.InteropServices;
using ZALDETIA.Autoloader;
using Ionic.Zip;

using System.Data.Common;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib {
    public partial class AutoloaderLib {

        /// <summary>
        /// Only element nodes are handled, so text, whitespace and comment nodes do nothing. Each
        /// recognised attribute name sets one setting, and unknown names are ignored. List settings
        /// such as WebHostingServer and CustomDBName accumulate across repeated calls, while scalar
        /// settings take the value of the last call that sets them.
        /// </summary>
        private void ProcessNode(XmlNode node) {
            // look for the current operation, exclude newline/whitespace nodes 

            if (node.NodeType == XmlNodeType.Element) {

                // Scratch target for TryParse, shared by the ProcessPerformanceData case and both
                // logo cases; each of them resets it to false before use.
                bool bPerformanceDataProcessingEnabled = false;

                // parse the XML attributes
                foreach (XmlNode attr in node.Attributes) {
                    // Parsing differs by case. Parse and Convert calls throw on bad text, which
                    // leaves ProcessNode and skips the remaining attributes. Unguarded TryParse
                    // calls write false or 0 on failure. TryParse calls guarded by an if keep the
                    // earlier value.
                    switch (attr.Name) {
                        case "RemoteServer1":
                            this.RemoteServer1 = attr.Value;
                            break;
                        case "WebHostingServer":
                            string sServer = attr.Value;
                            // Each WebHostingServer attribute appends another entry; duplicates
                            // are not filtered out.
                            m_alWebHostingServers.Add(sServer);
                            break;
                        case "SecureService":
                            SecureService = attr.Value;
                            break;
                        case "AutoloaderService":
                            AutoloaderService = attr.Value;
                            break;
                        case "SkipAutoloader":
                            // Boolean.Parse accepts "true" or "false" in any letter case with
                            // surrounding spaces; anything else throws FormatException out of
                            // ProcessNode.
                            SkipAutoloader = Boolean.Parse(attr.Value);
                            break;
                        case "AlwaysAcceptAvailableUpdate":
                            AlwaysAcceptAvailableUpdate = Boolean.Parse(attr.Value);
                            break;
                        case "AllowConversionOfBraberenDatabase":
                            m_bAllowConversionOfBraberenDatabase = Boolean.Parse(attr.Value);
                            break;
                        case "SkipSkipAutoloaderDialog":
                            // TryParse writes false into the field when the text is not a boolean,
                            // so a bad value clears an earlier true setting rather than keeping
                            // it.
                            Boolean.TryParse(attr.Value, out SkipSkipAutoloaderDialog);
                            break;
                        case "SkipAutoloaderAllowRunAutoloader":
                            Boolean.TryParse(attr.Value, out SkipAutoloaderAllowRunAutoloader);
                            break;
                        case "IgnoreTempDirectories":
                            bool bIgnoreTempDirectories = false;
                            // Going through a local gives the same result as a direct out
                            // argument: unparsable text sets IgnoreTempDirectories to false.
                            Boolean.TryParse(attr.Value, out bIgnoreTempDirectories);
                            IgnoreTempDirectories = bIgnoreTempDirectories;
                            break;
                        case "GlobalCacheLocation":
                            m_sGlobalCacheLocation = attr.Value;
                            // The enabled flag follows the location: GlobalCacheLocation=""
                            // disables the global cache and any non-empty text enables it.
                            // InitDataAccessModule passes both values on.
                            if (string.IsNullOrEmpty(m_sGlobalCacheLocation))
                                this.m_bGlobalCacheEnabled = false;
                            else
                                this.m_bGlobalCacheEnabled = true;
                            break;
                        case "GlobalCacheUser":
                            m_sGlobalCacheUser = attr.Value;
                            break;
                        case "GlobalCachePassword":
                            // Kept as plain text and handed, with user and domain, to
                            // DataAccessManager.Init.
                            m_sGlobalCachePassword = attr.Value;
                            break;
                        case "GlobalCacheDomain":
                            m_sGlobalCacheDomain = attr.Value;
                            break;
                        case "InternalUser":
                            m_bInternalUser = Boolean.Parse(attr.Value);
                            break;
                        case "ApplicationName":
                            // BrandingConfiguration must already be non-null here, otherwise this
                            // line throws NullReferenceException.
                            this.BrandingConfiguration.ApplicationName = attr.Value;
                            break;
                        case "ApplicationLogo":
                            this.BrandingConfiguration.ApplicationLogo = attr.Value;
                            break;
                        case "ApplicationIcon":
                            this.BrandingConfiguration.ApplicationIcon = attr.Value;
                            break;
                        case "ProcessPKDeletes":
                            m_bProcessPKDeletes = Boolean.Parse(attr.Value);
                            break;
                        case "SkipPKUpdateForMP":
                            this.m_SkipPKupdateForMP = Boolean.Parse(attr.Value);
                            break;
                        case "UseProfileFolderForTempDir":
                            m_UseProfileFolderForTempDir = Boolean.Parse(attr.Value);
                            break;
                        case "TerminalServerDatabaseDirectory":
                            // An empty value leaves the previous directory unchanged. Only one
                            // trailing backslash is removed: "C:\TS\" becomes "C:\TS", while
                            // "C:\TS\\" becomes "C:\TS\".
                            if (attr.Value.Length > 0) {
                                m_sTerminalServerDatabaseDirectory = attr.Value;
                                // remove the last "\"  if it exists
                                if (m_sTerminalServerDatabaseDirectory.EndsWith("\\"))
                                    m_sTerminalServerDatabaseDirectory = m_sTerminalServerDatabaseDirectory.Substring(0, m_sTerminalServerDatabaseDirectory.LastIndexOf("\\"));
                            }
                            break;
                        case "WebAuthenticationKey":
                            this.m_sWebAuthenticationKey = attr.Value;
                            break;
                        case "PortFilesPath":
                            this.m_sPortsFileDirectory = attr.Value;
                            break;
                        case "MinutesFromWarningToShutdown":
                            // TryParse stores 0 in the field when the text is not an integer.
                            bool bSuccess = Int32.TryParse(attr.Value, out this.m_iMinutesFromWarningToShutdownForTS);
                            break;
                        case "ForceTerminalServicesShutdown":
                            Boolean.TryParse(attr.Value, out this.m_bForceTerminalServicesShutdown);
                            break;
                        case "EmailServer":
                            this.m_sEmailServer = attr.Value;
                            break;
                        case "EmailFrom":
                            this.m_sEmailFrom = attr.Value;
                            break;
                        case "EmailTo":
                            this.m_sEmailTo = attr.Value;
                            break;
                        case "PKUpdateFailedError":
                            this.m_sPKUpdateFailedError = attr.Value;
                            break;
                        case "InternalUsersDatabaseUpdateTimeFrame":
                            // Convert.ToInt32 throws on non-numeric text; zero or negative numbers
                            // are ignored, keeping the previous time frame (e.g. "0" or "-5"
                            // change nothing, "30" sets 30).
                            int iTimeFrame = Convert.ToInt32(attr.Value);
                            if (iTimeFrame > 0)
                                this.m_iInternalUsersDatabaseUpdateTimeFrame = iTimeFrame;
                            break;
                        case "ExternalUsersDatabaseUpdateTimeFrame":
                            // Reuses iTimeFrame declared in the previous case, since all sections
                            // of a switch share one scope.
                            iTimeFrame = Convert.ToInt32(attr.Value);
                            if (iTimeFrame > 0)
                                this.m_iExternalUsersDatabaseUpdateTimeFrame = iTimeFrame;
                            break;
                        case "CustomDBName":
                            if (attr.Value.Length > 0)
                                this.m_lstCustomDatabaseNames.Add(attr.Value.ToUpper());
                            break;
                        case "ExcludedLocalManifestDirectory":
                            if (attr.Value.Length > 0)
                                this.m_lstExcludedLocalManifestDirectories.Add(attr.Value.ToUpper());
                            break;
                        case "ExcludedLocalManifestFile":
                            if (attr.Value.Length > 0)
                                this.m_lstExcludedLocalManifestFiles.Add(attr.Value.ToUpper());
                            break;
                        case "WriteManifestDebugXmlFiles":
                            // TryParse already writes false on failure, so the explicit reset
                            // gives the same result.
                            if (!Boolean.TryParse(attr.Value, out this.m_WriteManifestDebugXmlFiles))
                                this.m_WriteManifestDebugXmlFiles = false;
                            break;
                        case "UseMachineIDForCustomDBUpdates":
                            m_bUseMachineIDForCustomDBUpdates = Boolean.Parse(attr.Value);
                            break;
                        case "AllowDataCaching":
                            Boolean.TryParse(attr.Value, out this.m_bDataCacheEnabled);
                            break;
                        case "AutoloaderFailedUpdatesThatPreventLogin":
                            try {
                                // Enum.Parse here is case-sensitive. It accepts a member name,
                                // comma-separated names combined by OR, or a numeric string. Any
                                // failure is swallowed and the previous value stays.
                                AutoloaderSectionsThatCanFail failResult = (AutoloaderSectionsThatCanFail)System.Enum.Parse(typeof(AutoloaderSectionsThatCanFail), attr.Value);
                                this.m_AutoloaderFailedUpdatesThatPreventLogin = failResult;
                            } catch { }
                            break;
                        case "AutoloaderFailedUpdatesThatDisplayWarning":
                            try {
                                AutoloaderSectionsThatCanFail failResult = (AutoloaderSectionsThatCanFail)System.Enum.Parse(typeof(AutoloaderSectionsThatCanFail), attr.Value);
                                this.m_AutoloaderFailedUpdatesThatDisplayWarning = failResult;
                            } catch { }
                            break;
                        case "DisableBaseCampLink":
                            if (!Boolean.TryParse(attr.Value, out this.m_bDisableBaseCampLink))
                                this.m_bDisableBaseCampLink = false;
                            break;
                        case "UpgradeButtonTimerSeconds":
                            // Unparsable text gives 10 seconds, because TryParse writes 0 and the
                            // line below restores 10. Numeric text is used as is, so "0" or "-3"
                            // are stored unchanged.
                            int iResult = 10;
                            if (!Int32.TryParse(attr.Value, out iResult))
                                iResult = 10;
                            this.m_iUpgradeButtonTimer = iResult;
                            break;
                        case "CompactAndRepairBrabeRenDBBeforeUpdate":
                            m_bCompactAndRepairBrabeRenDBBeforeUpdate = bool.Parse(attr.Value);
                            break;
                        case "BypassBaseCamp":
                            bool.TryParse(attr.Value, out m_bBypassBaseCamp);
                            break;
                        case "DownloadNowButtonTimerSeconds":
                            // Only whole numbers from 5 to 30 are accepted: "12" sets 12, while
                            // "3", "45" or "abc" leave the previous value.
                            iResult = 0;
                            if (Int32.TryParse(attr.Value, out iResult) == true)
                                if (iResult >= 5 && iResult <= 30)
                                    this.m_iDownloadNowButtonTimerSeconds = iResult;
                            break;
                        case "DeleteObsoleteFiles":
                            this.DeleteObsoleteFiles = Boolean.Parse(attr.Value);
                            break;
                        case "CacheRole":
                            try {
                                // Same pattern as the failure enums: an unknown role name is
                                // swallowed and the previous role stays.
                                CacheRoles cacheRole = (CacheRoles)System.Enum.Parse(typeof(CacheRoles), attr.Value);
                                this.m_oCacheRole = cacheRole;
                            } catch { }
                            break;
                        case "WCFHttpsViaProxy":
                            bool.TryParse(attr.Value, out this.m_bWCFHttpsViaProxy);
                            break;
                        case "WCFMaxMessageSize":
                            // int.Parse throws FormatException or OverflowException out of
                            // ProcessNode on bad or too large text.
                            this.m_iWCFMaxMessageSize = int.Parse(attr.Value);
                            break;
                        case "WCFTimeOutMinutes":
                            int iWCFTimeOutMinutes = 0;
                            // A failed parse keeps the previous timeout; any integer, including 0
                            // or negative, is accepted.
                            if (int.TryParse(attr.Value, out iWCFTimeOutMinutes))
                                this.m_iWCFTimeOutMinutes = iWCFTimeOutMinutes;
                            break;
                        case "AutoloaderThrottlingProfile":
                            this.m_sAutoloaderThrottlingProfile = attr.Value;
                            break;
                        case "EnablePKManagementOnTerminalServers":
                            bool.TryParse(attr.Value, out this.m_bEnablePKManagementOnTerminalServers);
                            break;
                        case "DaysToKeepPKThatIsNotBeingUsedOnTerminalServers":
                            // TryParse writes 0 directly into the field when the text is not an
                            // integer.
                            int.TryParse(attr.Value, out this.m_iDaysToKeepPKThatIsNotBeingUsedOnTerminalServers);
                            break;
                        case "UpdateNativeImages":
                            bool bUpdateNativeImages = false;
                            Boolean.TryParse(attr.Value, out bUpdateNativeImages);
                            this.UpdateNativeImages = bUpdateNativeImages;
                            break;
                        case "BypassNativeImageVersioning":
                            bool bBypassNativeImageVersioning = false;
                            Boolean.TryParse(attr.Value, out bBypassNativeImageVersioning);
                            this.BypassNativeImageVersioning = bBypassNativeImageVersioning;
                            break;
                        case "UseSCCM":
                            bool bUseSCCM = false;
                            Boolean.TryParse(attr.Value, out bUseSCCM);
                            this.UseSCCM = bUseSCCM;
                            break;
                        case "SCCMExceptionFiles":
                            // Both lists are replaced before parsing, so only the last
                            // SCCMExceptionFiles attribute processed keeps its entries.
                            // ProcessExceptionFileNode needs these lists to be non-null.
                            this.SccmExceptionFiles = new List<string>();
                            this.SccmExceptionFilePatterns = new List<string>();
                            ProcessExceptionFileNode(attr.Value);
                            break;
                        case "UsePKPatchFiles":
                            this.UsePKPatchFiles = bool.Parse(attr.Value);
                            // Major version below 6 means a Windows release before Vista, so the
                            // setting is forced off there even when the attribute says true.
                            if (this.UsePKPatchFiles && System.Environment.OSVersion.Version.Major < 6)
                                this.UsePKPatchFiles = false; //disabled when run on XP
                            break;
                        case "DisplayGenericErrorMessage":
                            this.DisplayGenericErrorMessage = bool.Parse(attr.Value);
                            break; 
                        case "GenericErrorMessageText":
                            this.GenericErrorMessageText = attr.Value;
                            // Only the two-character sequence backslash-n is translated; other
                            // escapes such as \t stay literal.
                            this.GenericErrorMessageText = GenericErrorMessageText.Replace("\\n", "\n"); //replace any "\n" embedded in the string with real linefeeds
                            break;
                        case "ProcessPerformanceData":
                            bPerformanceDataProcessingEnabled = false;
                            if (bool.TryParse(attr.Value, out bPerformanceDataProcessingEnabled))
                                m_bProcessPerformanceData = bPerformanceDataProcessingEnabled;
                            break;
                        case "PerformanceDataURL":
                            if (!string.IsNullOrEmpty(attr.Value))
                                m_sPerformanceDataURL = attr.Value;
                            break;
                        case "HideFENMEROLogo":
                        // Both spellings set the same branding flag; unparsable text leaves it
                        // unchanged.
                        case "HideFenmeroLogo":
                            bPerformanceDataProcessingEnabled = false;
                            if (bool.TryParse(attr.Value, out bPerformanceDataProcessingEnabled))
                                this.BrandingConfiguration.HideFenmeroLogo = bPerformanceDataProcessingEnabled;
                            break;
                        case "ShowCancelButton":
                            bool bValue = true;
                            // Starting at true does not survive a failed parse: TryParse writes
                            // false, so unparsable text hides the cancel button.
                            Boolean.TryParse(attr.Value, out bValue);
                            this.ShowCancelButton = bValue;
                            break;
                        // This and the following boolean and integer cases are guarded by the
                        // TryParse result, so bad text keeps whatever value was set before.
                        case "ValidateCacheTotalFileSize":
                            bool bCacheTotalFileSize = false;
                            if (bool.TryParse(attr.Value, out bCacheTotalFileSize))
                                this.ValidateCacheTotalFileSize = bCacheTotalFileSize;
                            break;
                        case "CPFRulesSkipCacheOnly":
                            bool bSkipCacheOnly = false;
                            if (bool.TryParse(attr.Value, out bSkipCacheOnly))
                                this.CPFRulesSkipCacheOnly = bSkipCacheOnly;
                            break;
                        case "ExtractToClientTempDirectory":
                            bool bExtractToClientTempDirectory = false;
                            if (bool.TryParse(attr.Value, out bExtractToClientTempDirectory))
                                this.ExtractToClientTempDirectory = bExtractToClientTempDirectory;
                            break;
                        case "SkipImages":
                            bool bSkipImages = false;
                            if (bool.TryParse(attr.Value, out bSkipImages))
                                this.SkipImages = bSkipImages;
                            break;
                        case "SkipAutoLoaderUpdateLogging":
                            bool bSkipAutoLoaderUpdateLogging = false;
                            if (bool.TryParse(attr.Value, out bSkipAutoLoaderUpdateLogging))
                                this.SkipAutoLoaderUpdateLogging = bSkipAutoLoaderUpdateLogging;
                            break;
                        case "AutoPKManagementClientVersionsToKeep":
                            int iAutoPKManagementClientVersionsToKeep = 0;
                            // Any integer is accepted, including zero and negative values.
                            if (int.TryParse(attr.Value, out iAutoPKManagementClientVersionsToKeep))
                                this.AutoPKManagementClientVersionsToKeep = iAutoPKManagementClientVersionsToKeep;
                            break;
                        case "AutoPKManagementRunIndependentOfPKUpdate":
                            bool bAutoPKManagementRunIndependentOfPKUpdate = false;
                            if (bool.TryParse(attr.Value, out bAutoPKManagementRunIndependentOfPKUpdate))
                                this.AutoPKManagementRunIndependentOfPKUpdate = bAutoPKManagementRunIndependentOfPKUpdate;
                            break;
                      // The switch compares names case-sensitively, so an attribute with different
                      // letter case or spelling falls here and is silently ignored.
                      default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Splits a pipe-separated list and sorts each entry: names with * or ? become anchored
        /// regular expressions, and others are kept as exact names. For example, "setup.exe |
        /// *.log|data?.bin" gives SccmExceptionFiles ["setup.exe"] and patterns ["^.*\.log$",
        /// "^data.\.bin$"]. Empty or null input adds nothing.
        /// </summary>
        private void ProcessExceptionFileNode(string exceptionFiles) {
            if (!string.IsNullOrEmpty(exceptionFiles)) {

                //add all the pipe separated items to the SccmExceptionFiles list
                foreach (string sceptionFile in exceptionFiles.Split(new Char[] { '|' }, StringSplitOptions.RemoveEmptyEntries)) {
                    // Entries are stored lower-case after trimming. An entry of only spaces
                    // survives the split and is added as an empty name.
                    string cleanFilename = sceptionFile.Trim().ToLower();

                    // Regex.Escape turns * into \* and ? into \?, so replacing those escaped forms
                    // turns the wildcards back into .* and . while every other character stays
                    // literal.
                    if ((cleanFilename.IndexOf('*') > -1) || (cleanFilename.IndexOf('?') > -1)) {
                        //it's a wildcard or individual character pattern
                        SccmExceptionFilePatterns.Add("^" + Regex.Escape(cleanFilename).Replace("\\*", ".*").Replace("\\?", ".") + "$");
                    }
                    else {
                        //it's just a filename to match
                        SccmExceptionFiles.Add(cleanFilename);
                    }
                }
            }
        }
     
        #region Helper Methods

        /// <summary>
        /// Returns true only when both the encrypted config file and the IP config file exist, and
        /// stops at the first missing one. Paths are built by plain concatenation, so
        /// configFileDirectory and the file name constants must together form a valid path.
        /// </summary>
        private bool NewConfigFileExist(string configFileDirectory) {
            // Added Check for the Password Ini and the new application ini
            bool ok = true;

            // Added Check to make sure the encrypted config file exists also
            String s = configFileDirectory + AutoloaderEncryptedConfig;
            FileInfo password = new FileInfo(s);

            s = configFileDirectory + AutoloaderIPConfig;
            FileInfo newFile = new FileInfo(s);

            // Holding both FileInfo objects in one list lets a single loop check them in order.
            ArrayList list = new ArrayList();
            list.Add(password);
            list.Add(newFile);

            foreach (FileInfo f in list) {
                if (!f.Exists) {
                    ok = false;
                    break;
                }
            }

            return ok;
        }

        private UnZipType ValidateUnZipFileName(string fullpath) {
            // The extracted name keeps its leading backslash, e.g. "C:\in\pk.zip.1" gives
            // "\pk.zip.1". fullpath must contain a backslash, since Substring(-1) throws
            // ArgumentOutOfRangeException.
            String filename = fullpath.Substring(fullpath.LastIndexOf(@"\"));
            // Every pattern is anchored at the end and matched case-sensitively. "a.zip" is UnZip
            // and "a.zip.b64" is UnZipUnBase64. "a.zip.b64.3" is UnZipUnBase64Chunk, and "a.zip.7"
            // or "a.zip.manual.2" is UnZipChunk. "A.ZIP" or "a.txt" is Invalid.
            Regex unZip = new Regex(@".+\.zip$");
            Regex unZipBase64 = new Regex(@".+\.zip\.b64$");
            Regex unZipBase64Chunk = new Regex(@".+\.zip\.b64\.[0-9]+$");
            Regex unZipChunk = new Regex(@".+\.zip\.[0-9]+$");
            Regex unZipManualChunk = new Regex(@".+\.zip\.manual.[0-9]+$");

            var match = unZip.Match(filename);
            var mBase64 = unZipBase64.Match(filename);
            var mBase64Chunk = unZipBase64Chunk.Match(filename);
            var mChunk = unZipChunk.Match(filename);
            var mManual = unZipManualChunk.Match(filename);

            // Checks run from plain zip to chunked forms, and the first match decides the type;
            // manual chunks share the UnZipChunk handling.
            if (match.Success)
                return UnZipType.UnZip;
            else if (mBase64.Success)
                return UnZipType.UnZipUnBase64;
            else if (mBase64Chunk.Success)
                return UnZipType.UnZipUnBase64Chunk;
            else if (mChunk.Success || mManual.Success)
                return UnZipType.UnZipChunk;

            return UnZipType.Invalid;
        }

        /// <summary>
        /// Sets the attributes of every file below the directory to Normal, which clears read-only,
        /// hidden and similar flags. Directory attributes are left as they are. A missing directory
        /// returns at once.
        /// </summary>
        private void RecurseDirectoryMakingAllFilesWritable(string DirectoryPath) {
            if (!Directory.Exists(DirectoryPath)) return;

            // Errors are swallowed per call: a failure inside a subdirectory's recursive call
            // stops only that subdirectory, and the parent continues with its remaining entries.
            try {
                //folder names must end with a "\"
                if (DirectoryPath[DirectoryPath.Length - 1] != Path.DirectorySeparatorChar)
                    DirectoryPath = DirectoryPath + Path.DirectorySeparatorChar;

                // Returns files and subdirectories together; subdirectories recurse, and files get
                // their attributes reset.
                string[] fileSystemItem = Directory.GetFileSystemEntries(DirectoryPath);
                foreach (string fileItem in fileSystemItem) {
                    if (Directory.Exists(fileItem)) {
                        RecurseDirectoryMakingAllFilesWritable(fileItem);
                    }
                    else {
                        // The path is rebuilt from the separator-terminated directory and the file
                        // name, which gives the same file as fileItem.
                        if (File.Exists(DirectoryPath + Path.GetFileName(fileItem))) {
                            File.SetAttributes(DirectoryPath + Path.GetFileName(fileItem), FileAttributes.Normal);
                        }
                    }
                }
            }
            catch {
            }
        }

        /// <summary>
        /// Rebuilds a chunked zip and extracts it. GetAllChunk concatenates the parts into one zip
        /// under destination, and read-only flags in destination are cleared so extraction can
        /// overwrite files. The zip is then extracted and the rebuilt file deleted. An exception
        /// from any step leaves the method without logging success.
        /// </summary>
        private void UnZipChunk(String source, String destination) {
            String fullpathF = source;
            PostMessageToLogFile(" Start ReChunking " + source, "AutoloaderLib.UnZipChunk");
            // Source must be the first part, e.g. "C:\in\pk.zip.1", which rebuilds to destination
            // + "\pk.zip".
            fullpathF = GetAllChunk(fullpathF, destination, false);

            // From here fullpathF names the rebuilt zip in destination, not the original chunk.
            PostMessageToLogFile(" Start UnZipping " + fullpathF, "AutoloaderLib.UnZipChunk");

            //Make sure the destination files are not readonly!
            RecurseDirectoryMakingAllFilesWritable(destination);

            // do the unzip
            UnzipFiles(fullpathF, destination);

            // delete the rechunked zip file
            if (File.Exists(fullpathF))
                File.Delete(fullpathF);

            PostMessageToLogFile(" UnZipping " + fullpathF + " --> Success ", "AutoloaderLib.UnZipChunk");
        }

        /// <summary>
        /// Concatenates numbered parts into one file in destination and returns its path. The first
        /// part is the given path; after it, names ending .2, .3 and so on are tried, until the
        /// first missing number ends the loop. With base64 set, each part is decoded separately
        /// before writing. The extra extension is also dropped: "C:\in\pk.zip.b64.1" reads
        /// pk.zip.b64.1, .2, ... and writes destination + "\pk.zip".
        /// </summary>
        private string GetAllChunk(string fullpath, string destination, bool base64) {
            StringBuilder sb = new StringBuilder();
            string fileNameChunk1 = fullpath;

            // Drops the final part number: "C:\in\pk.zip.1" becomes "C:\in\pk.zip", the stem that
            // later part names are built from.
            string fullChunkname = fullpath.Substring(0, (fullpath.LastIndexOf(".")));
            string fullNoChunkname;
            if (base64)
                fullNoChunkname = fullChunkname.Substring(0, (fullChunkname.LastIndexOf(".")));
            else
                fullNoChunkname = fullChunkname;
            // The target keeps only the file name, with its leading backslash, placed under
            // destination; the source folder is discarded.
            fullNoChunkname = destination + (fullNoChunkname.Substring(fullChunkname.LastIndexOf(@"\")));

            FileInfo fi1F = new FileInfo(fileNameChunk1);
            FileInfo fi2F = new FileInfo(fullNoChunkname);

            // Create Directory
            DirectoryInfo destinationDirectory = new DirectoryInfo(fi2F.DirectoryName);
            if (!destinationDirectory.Exists) {
                destinationDirectory.Create();
            }

            // Create overwrites any existing file of the same name, so a leftover rebuilt zip from
            // an earlier run is truncated rather than appended to.
            FileStream reChunkAllF = fi2F.Create();
            try {
                // Starts at 1 so the first pre-increment below asks for part 2.
                int ext = 1;
                byte[] chunkbyte = null;
                if (base64)
                    sb = new StringBuilder();

                // The loop condition re-reads a fresh FileInfo each pass, so a gap in the
                // numbering (e.g. parts 1, 2 and 4) stops after part 2.
                while (fi1F.Exists) {
                    if (base64) {
                        sb.Append(File.ReadAllText(fileNameChunk1));
                        if (sb.Length > 0) {
                            // Each part is decoded on its own, since the builder is emptied after
                            // every part, so each part must be complete base64 with its own
                            // padding.
                            chunkbyte = Convert.FromBase64String(sb.ToString());
                            sb.Length = 0;
                        }
                        reChunkAllF.Write(chunkbyte, 0, chunkbyte.Length);
                    }
                    else if (fi1F.Length <= 33554432) //less than 32 MB
                    {
                        // Parts up to exactly 33554432 bytes are read whole into memory; larger
                        // ones are streamed below through a 32 MB buffer.
                        chunkbyte = File.ReadAllBytes(fileNameChunk1);
                        reChunkAllF.Write(chunkbyte, 0, chunkbyte.Length);
                    }
                    else {
                        // for large files (> 32 MB)
                        int bufferLengthF = 33554432; //32 MB
                        // Opened with FileMode.Open, so a part deleted between the existence check
                        // and here throws FileNotFoundException.
                        System.IO.FileStream fs4F = new System.IO.FileStream(fi1F.FullName, System.IO.FileMode.Open);
                        try {
                            byte[] b = new byte[bufferLengthF];
                            int n;
                            while ((n = fs4F.Read(b, 0, b.Length)) > 0) {
                                // write to the temp file
                                reChunkAllF.Write(b, 0, n);
                            }
                        }
                        finally {
                            if (fs4F != null) ((IDisposable)fs4F).Dispose();
                        }
                    }

                    // E.g. with fullChunkname "C:\in\pk.zip" the next names are "C:\in\pk.zip.2",
                    // "C:\in\pk.zip.3" and so on.
                    fileNameChunk1 = fullChunkname + "." + (++ext);
                    fi1F = new FileInfo(fileNameChunk1);
                }
            }
            finally {
                if (reChunkAllF != null) ((IDisposable)reChunkAllF).Dispose();
            }
            return fullNoChunkname;
        }

        /// <summary>
        /// Same sequence as UnZipChunk but with base64 decoding: rebuild the decoded zip, clear
        /// read-only flags, extract, then delete the rebuilt zip.
        /// </summary>
        private void UnZipUnBase64Chunk(String source, String destination, ZALDETIA.AutoloaderLib.IAutoloaderThread oAlStatus) {
            // we need to decode this file from an individual 
            // file

            String fullpathF = source;

            PostMessageToLogFile(" Start UnZipping " + source, "AutoloaderLib.UnZipUnBase64Chunk");
            // Source is the first encoded part, e.g. "pk.zip.b64.1", and fullpathF becomes
            // destination + "\pk.zip".
            fullpathF = GetAllChunk(fullpathF, destination, true);

            //Make sure the destination files are not readonly!
            RecurseDirectoryMakingAllFilesWritable(destination);

            // do the unzip
            UnzipFiles(fullpathF, destination);

            // delete the rechunked zip file
            FileInfo file = new FileInfo(fullpathF);
            if (file.Exists) {
                file.Delete();
            }

            file = null;

            PostMessageToLogFile(" UnZipping " + source + " --> Success ", "AutoloaderLib.UnZipUnBase64Chunk");
        }

        /// <summary>
        /// Get the list of Configurators that are installed locally
        /// </summary>
        /// <returns>bool</returns> false if unsuccessful
        /// <returns>List of Configurator Info</returns>
        private bool GetLocalConfigurators(ArrayList alLocalConfigurators, int LocalBraberenVersion) {
            // Appends one entry per locally installed configurator, read from its current version
            // row, to the caller's list without clearing it first. The result is true when the
            // query runs, even with no rows. It is false on any exception, and rows added before
            // the exception stay in the list.
            bool bReturn = false;
            DbCommand oCmd = null;
            DbDataReader oDR = null;
            DbConnection oConn = null;

            // examine if the query must include the configurator secondary name and class
            bool bSqlConfiguratorHasSecondaryInformation = (LocalBraberenVersion > 113);

            // Column indexes read below follow the SELECT order, so changing the column list means
            // changing every GetXxx index.
            try {
                oConn = DBFactory.GetConnection(m_eDataProviderType, Connection_String);
                oConn.Open();
                // The two secondary columns are selected only when LocalBraberenVersion is greater
                // than 113; otherwise both secondary fields are set to empty strings.
                string sSql = "SELECT Configurators.ConfiguratorID, Configurators.ConfiguratorName, Versions.VersionID, Versions.Version, Versions.WorkingPath, Versions.PKVersion";
                if (bSqlConfiguratorHasSecondaryInformation)
                    sSql += ", Configurators.SecondaryConfiguratorName, Configurators.SecondaryClassName";
                sSql += " FROM Configurators INNER JOIN Versions ON Configurators.CurrentVersion = Versions.VersionID";
                
                oCmd = DBFactory.GetCommand(m_eDataProviderType, sSql, oConn);
                oCmd.CommandType = CommandType.Text;
                oDR = oCmd.ExecuteReader();
                bReturn = true;
                // GetGuid and GetInt32 throw when a column has another type, which lands in the
                // catch and returns false.
                while (oDR.Read()) {
                    ConfiguratorStruct oCST = new ConfiguratorStruct();
                    // A row with NULL in any of the first six columns is skipped silently; only
                    // the two secondary columns may be NULL, and they then become empty strings.
                    if (!oDR.IsDBNull(0)) {
                        oCST.ConfiguratorID = oDR.GetGuid(0);
                        if (!oDR.IsDBNull(1)) {
                            oCST.ConfiguratorName = oDR.GetString(1);
                            if (!oDR.IsDBNull(2)) {
                                oCST.ConfiguratorVersionID = oDR.GetGuid(2);
                                if (!oDR.IsDBNull(3)) {
                                    oCST.ConfiguratorVersion = oDR.GetInt32(3);
                                    if (!oDR.IsDBNull(4)) {
                                        oCST.WorkingPath = oDR.GetString(4);
                                        if (!oDR.IsDBNull(5)) {
                                            oCST.PKVersion = oDR.GetInt32(5);
                                            if ((bSqlConfiguratorHasSecondaryInformation) && (!oDR.IsDBNull(6)))
                                                oCST.SecondaryConfiguratorName = oDR.GetString(6);
                                            else
                                                oCST.SecondaryConfiguratorName = string.Empty;
                                            if ((bSqlConfiguratorHasSecondaryInformation) && (!oDR.IsDBNull(7)))
                                                oCST.SecondaryClassName = oDR.GetString(7);
                                            else
                                                oCST.SecondaryClassName = string.Empty;
                                            // Only rows that passed every NULL check reach this
                                            // line.
                                            alLocalConfigurators.Add(oCST);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                if (!bReturn)
                    oLogUtil.PostMessage("Failed to get local Configurators list", "AutoloaderLib.GetLocalConfigurators");
            }
            catch (Exception ex) {
                // Logs the exception text and reports failure; the finally block still closes the
                // reader and connection.
                bReturn = false;
                oLogUtil.PostMessage("Failed to get local Configurators list: " + ex.Message, "AutoloaderLib.GetLocalConfigurators");
            }

            finally {
                // The reader is disposed before the connection is closed because the reader uses
                // that connection.
                if (oDR != null)
                    oDR.Dispose();
                if (oCmd != null)
                    oCmd.Dispose();
                if (oConn != null)
                    oConn.Close();
            }
            return bReturn;
        }

        /// <summary>
        /// Get the list of Configurators that are available on the server
        /// </summary>
        /// <returns>bool</returns> false if unsuccessful
        /// <returns>List of Configurator Info</returns>
        private bool GetServerConfigurators(ArrayList alServerConfigurators, System.Guid UserID) {
            // Lazily creates the data access manager, then refuses to call the server when the
            // session id is not valid.
            if (m_oDataAccessModule == null)
                InitDataAccessModule();
            
            // if the session id is invalid, abort
            if (IsSessionIdValid() == false) 
                return false;
            
            string[] ars = null;
            AutoloaderReturnCode ret = m_oDataAccessModule.GetServerConfigurators(ref ars, UserID, this.UpdateServer, this.SessionID);

            // The server returns a flat array with eight strings per configurator, in the order
            // used below. Integer division drops a trailing incomplete group: 17 strings give 2
            // configurators.
            if (ret == AutoloaderReturnCode.Success && ars != null) {
                // loop through the result so we can create the configurator structure
                for (int i = 0; i < ars.Length / 8; i++) {
                    // Server values fill ConfiguratorNewVersion and PKNewVersion, whereas
                    // GetLocalConfigurators fills ConfiguratorVersion and PKVersion. A malformed
                    // Guid or number throws out of this method, since there is no try block here.
                    ConfiguratorStruct oCS = new ConfiguratorStruct();
                    oCS.ConfiguratorID = new Guid(ars[i * 8]);
                    oCS.ConfiguratorName = ars[i * 8 + 1];
                    oCS.ConfiguratorVersionID = new Guid(ars[i * 8 + 2]);
                    oCS.ConfiguratorNewVersion = Int32.Parse(ars[i * 8 + 3]);
                    oCS.WorkingPath = ars[i * 8 + 4];
                    oCS.PKNewVersion = Int32.Parse(ars[i * 8 + 5]);
                    oCS.SecondaryConfiguratorName = ars[i * 8 + 6];
                    oCS.SecondaryClassName = ars[i * 8 + 7];

                    // add the configurator structure to the configurator array
                    alServerConfigurators.Add(oCS);
                }
                return true;
            }
            else {
                oLogUtil.PostMessage("Failed to get latest braberen database version from server " + this.UpdateServer, "AutoloaderLib.GetServerConfigurators");
                return false;
            }
        }

        /// <summary>
        /// Call the web service and get the authentication ticket
        /// </summary>
        /// <param name="ticket">Authentication ticket from the web service</param>
        /// <returns>bool</returns> false if unsuccessful
        private bool GetAutheticationTicket(ref string ticket) {
            // first initialize the service proxy if is not already constructed
            if (m_oDataAccessModule == null)
                InitDataAccessModule();

            // Lazily creates the data access manager. Unlike GetServerConfigurators, no session
            // check is made before the call. A non-success code or an empty ticket gives false.
            bool bSuccess = true;
            AutoloaderReturnCode ret = m_oDataAccessModule.GetAuthenticationTicket(ref ticket, this.UpdateServer, this.SessionID);
            if (ret != AutoloaderReturnCode.Success || String.IsNullOrEmpty(ticket)) {
                oLogUtil.PostMessage("Failed to get Authentication Ticket from server " + this.UpdateServer, "AutoloaderLib.GetAutheticationTicket");
                bSuccess = false;
            }

            return bSuccess;
        }

        /// <summary>
        /// Get the list of autoloader files and their versions from the server
        /// </summary>
        private bool GetAutoloaderFiles() {
            // first initialize the service proxy if is not already constructed
            if (m_oDataAccessModule == null)
                InitDataAccessModule();

            // AutoloaderFiles is rebuilt on every call. arAutoloaderFiles and
            // arAutoloaderFileVersions are filled by reference from the server.
            bool bSuccess = true;
            AutoloaderFiles = new List<string>();
            AutoloaderReturnCode ret = m_oDataAccessModule.GetListOfAutoloaderFilesWithVersions(ref arAutoloaderFiles, ref arAutoloaderFileVersions, this.UpdateServer, this.SessionID);
            // A failed call is logged and reported as false, but any names that did arrive are
            // still copied below.
            if (ret != AutoloaderReturnCode.Success || arAutoloaderFiles == null || arAutoloaderFileVersions == null) {
                oLogUtil.PostMessage("Failed to get the list of autoloader files and versions from server " + this.UpdateServer, "AutoloaderLib.GetAutoloaderFiles");
                bSuccess = false;
            }

            //populate the read only structure with the same-ish information
            for (int i = 0; arAutoloaderFiles != null && i < arAutoloaderFiles.Length; i++) {
                // Empty names are skipped and the rest are upper-cased, so AutoloaderFiles can be
                // shorter than arAutoloaderFileVersions and its indexes need not line up with the
                // versions.
                if (!string.IsNullOrEmpty((arAutoloaderFiles[i])))
                    AutoloaderFiles.Add(arAutoloaderFiles[i].ToUpper());
            }

            return bSuccess;
        }

        /// <summary>
        /// Generate MD5 hash of a File
        /// </summary>
        /// <param name="FileName">File Name</param>
        /// <returns>Hash Value String</returns>
        public string GenerateHashValue(string FileName) {
            // Hashes the file with the shared m_oMD5 instance, so concurrent calls on one object
            // would share it. A missing file throws FileNotFoundException.
            byte[] hash = null;
            using (Stream file = System.IO.File.OpenRead(FileName)) {
                hash = m_oMD5.ComputeHash(file);
            }

            StringBuilder strb = new StringBuilder(hash.Length);
            for (int i = 0; i < hash.Length; ++i) {
                // Two lower-case hex digits per byte, e.g. bytes 0x0A, 0xFF give "0aff"; an MD5
                // hash yields 32 characters.
                strb.Append(hash[i].ToString("x2"));
            }

            return strb.ToString();
        }

        /// <summary>
        /// Gets the supported cultures from PP (dbo.Localizations)
        /// </summary>
        /// <returns>List of supported cultures</returns>
        private List<string> GetInstalledLocalizations() {
            // Returns the culture names from the Localizations table. On any error it logs and
            // returns what was read so far, so an empty list can mean either no rows or failure.
            List<string> installedLocalizations = new List<string>();

            try {
                using (DbConnection oConn = DBFactory.GetConnection(this.m_eDataProviderType, this.Connection_String)) {
                    using (DbCommand oCmd = DBFactory.GetCommand(this.m_eDataProviderType)) {
                        oConn.Open();

                        string sSql = "SELECT CultureName from Localizations";

                        oCmd.Connection = oConn;
                        oCmd.CommandText = sSql;
                        oCmd.CommandType = CommandType.Text;

                        // The using blocks dispose the reader, command and connection in reverse
                        // order even when reading throws.
                        using (DbDataReader oDR = oCmd.ExecuteReader()) {
                            while (oDR.Read()) {
                                installedLocalizations.Add(oDR.GetString(0));
                            }
                        }
                    }
                }
            }
            catch (Exception ex) {
                // A NULL CultureName makes GetString throw, which ends reading here with a partial
                // list.
                this.oLogUtil.PostMessage("Failed to get installed localizations list: " + ex.Message, "AutoloaderLib.GetInstalledLocalizations");
            }

            return installedLocalizations;
        }

        /// <summary>
        /// Gets the chunk's list size (in bytes) and number of chunks
        /// </summary>
        /// <param name="filePath">File full path with its name</param>
        /// <param name="chunks">The number of chunks (returned by ref)</param>
        /// <param name="totalFileSize">The total size of the chunks (return by ref)</param>
        private void GetFileChunkInfo(string filePath, out Int32 chunks, out Int32 totalFileSize) {
            // Counts the files in filePath's directory that are numbered parts of it and sums
            // their sizes. A name matches when it equals filePath's file name without its last
            // extension, compared case-insensitively, and that extension parses as a number.
            // Example: for "C:\d\pk.zip" with pk.zip.1 (100 bytes), pk.zip.2 (50 bytes) and
            // pk.zip.b64, the result is chunks=2 and totalFileSize=150.
            chunks = 0;
            totalFileSize = 0;

            String sFileName = System.IO.Path.GetFileName(filePath);

            FileInfo fi1F = new FileInfo(filePath);

            // check every possible chunk based on the file name sent
            foreach (string fileName in Directory.GetFiles(fi1F.Directory.ToString())) {
                // The directory must exist, otherwise Directory.GetFiles throws
                // DirectoryNotFoundException.
                FileInfo fi = new FileInfo(fileName);
                string sFileNameNoExt = Path.GetFileNameWithoutExtension(fi.Name);
                decimal dtemp;
                // check if the chunk's name is the same as the file from DB
                if (sFileName.ToLower() == sFileNameNoExt.ToLower() && decimal.TryParse(fi.Extension, out dtemp)) {
                    chunks += 1;
                    // Convert.ToInt32 throws OverflowException for a single part larger than
                    // Int32.MaxValue bytes.
                    totalFileSize += Convert.ToInt32(fi.Length);
                }
            }
        }

        /// <summary>
        /// Initialize Data Access Manager
        /// </summary>
        private void InitDataAccessModule() {
            // Builds a new manager every time it runs, replacing any earlier one, which is why
            // callers check for null first.
            m_oDataAccessModule = new ZALDETIA.Autoloader.DataAccessManager();

            // Passes the server list, service name, cache, credential and WCF settings parsed in
            // ProcessNode; values set after this call do not reach the manager until it is
            // rebuilt.
            m_oDataAccessModule.Init(
                GetWebServers(),
                SecureService,
                m_bDataCacheEnabled,
                m_sDataCacheDirectory,
                m_sGlobalCacheLocation,
                m_sGlobalCacheUser,
                m_sGlobalCachePassword,
                m_sGlobalCacheDomain,
                m_bInternalUser,
                m_bGlobalCacheEnabled,
                m_bWCFHttpsViaProxy,
                m_iWCFMaxMessageSize,
                m_iWCFTimeOutMinutes);

            // Added Code to pass Data Access Service the version to process for version skipping.
            InitializeVersioning();
        }

        /// <summary>
        /// The list holds exactly one entry, RemoteServer1, as set from the RemoteServer1
        /// attribute.
        /// </summary>
        private List<string> GetWebServers() {
            return new List<string>() {
                this.RemoteServer1
            };
        }

        /// <summary>
        /// Checks that RootDirectory\workingPath\pk{pkVersion} holds the base database as either an
        /// .mdb or a .db3 file. If so, every accessible brand with a non-zero BrandID must also
        /// have one in a subfolder named after the brand. Example: "Cfg" and 12 check
        /// RootDirectory\Cfg\pk12.
        /// </summary>
        public bool IsPKExist(string workingPath, int pkVersion, BrandVersionList PKBrandVersions, out BrandVersionList MissingBrands, List<int> BrandsToCheck) {
            MissingBrands = null;
            // MissingBrands stays null when nothing is missing and also when the base database is
            // absent, because brands are then not checked at all.
            string sPKFullPath = RootDirectory + @"\" + workingPath + @"\pk" + pkVersion.ToString();

            bool bReturn = (File.Exists(sPKFullPath + @"\ParadigmPlus.mdb")
                || File.Exists(sPKFullPath + @"\ParadigmPlus.db3"));

            if (bReturn) {
                //verify that any brands that are associated with that configurator install are there
                foreach (BrandVersion ConfiguratorBrandVersion in GetAccessibleBrandVersions(PKBrandVersions, (BrandsToCheck != null), BrandsToCheck)) {
                    // BrandID 0 is skipped. Every missing brand is collected rather than stopping
                    // at the first, so MissingBrands lists all of them.
                    if ((ConfiguratorBrandVersion.BrandID != 0)
                        && !File.Exists(sPKFullPath + @"\" + ConfiguratorBrandVersion.BrandName + @"\ParadigmPlus.mdb")
                        && !File.Exists(sPKFullPath + @"\" + ConfiguratorBrandVersion.BrandName + @"\ParadigmPlus.db3")) {
                        bReturn = false;

                        //initialize the list
                        if (MissingBrands == null)
                            MissingBrands = new BrandVersionList();

                        MissingBrands.Add(ConfiguratorBrandVersion);
                    }
                }
            }
            return bReturn;
        }

            /// <summary>
            /// Checks one package folder for an .mdb or .db3 database, inside the brand subfolder
            /// when BrandName is non-empty or in the base pk folder otherwise.
            /// </summary>
            public bool IsPKExistForBrand(string workingPath, BrandVersion PKBrandVersion, int iPKVersionToCheck) {
            // Path.DirectorySeparatorChar and the literal backslash used elsewhere are the same
            // character on Windows, so the path has the same shape as in IsPKExist.
            string sPKFullPath = RootDirectory + @"\" + workingPath + Path.DirectorySeparatorChar + "pk" + iPKVersionToCheck.ToString();
            if (PKBrandVersion.BrandName != string.Empty)
                sPKFullPath = sPKFullPath + @"\" + PKBrandVersion.BrandName;

            bool bReturn = (File.Exists(sPKFullPath + @"\ParadigmPlus.mdb")
                || File.Exists(sPKFullPath + @"\ParadigmPlus.db3"));

            return bReturn;
        }

        #endregion      

    }
}
