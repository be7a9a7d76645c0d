using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Ionic.Zlib;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.AutoloaderLib.Resources;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The Autoloader's state and run: it reads its config, checks the machine, signs in, has
    /// AutoloaderLib compare the local files with the server's manifest (AutoloaderManifest.xml)
    /// and downloads the files that changed. Its download helpers stand in the other pieces.
    /// </summary>
    public partial class Autoloader
    {
        private static readonly string AUTOLOADER_DISABLED_MESSAGE = Strings.AutoloaderDisabledMessage;

        private readonly AutoloaderLib.AutoloaderLib oAutoloaderLib;
        private clsDownloadInfo m_oDownloadInfo = new clsDownloadInfo();
        private readonly List<string> m_alPreviousTempDirectories = new List<string>();
        private readonly AutoloaderPerformanceDataContainer m_oAutoloaderPerformanceDataContainer = new AutoloaderPerformanceDataContainer();
        private readonly FileStructList alFiles = new FileStructList();
        private readonly bool m_bRunFromBaseCamp;
        private AutoloaderStatusThreadHelper m_oALThreadHelper;
        private string m_sCacheLock = string.Empty;
        private string m_sAutoloaderErrorMessage;

        private readonly string RootDirectory;
        private readonly string TempDirectory;
        private readonly string BraberenBasePath = @"\Braberen";
        private readonly bool IsSilentMode;
        private readonly bool RunningFromService;
        private string UpdateServer;
        private string ConfiguratorPath;
        private Guid ConfiguratorID;
        private int ConfiguratorVersion;
        private int PKVersion;
        private Guid UserID;

        /// <summary>
        /// Arguments as BaseCamp's service passes them: user name, password, "BC" (a BaseCamp
        /// that takes the BaseCamp parameter) or "Me", "1", then optionally
        /// "skipuserinteractionui", "terminalserver", "--scheduledtask".
        /// </summary>
        public Autoloader(string rootDirectory, string[] args)
        {
            RootDirectory = rootDirectory;
            TempDirectory = rootDirectory + @"\Temp";
            RunningFromService = args.Length > 2;
            m_bRunFromBaseCamp = args.Length > 2 && args[2] == "BC";
            IsSilentMode = args.Contains("skipuserinteractionui");
            oAutoloaderLib = new AutoloaderLib.AutoloaderLib(rootDirectory);
            oAutoloaderLib.RunningFromService = RunningFromService;
            if (args.Length > 1)
            {
                oAutoloaderLib.Username = args[0];
                oAutoloaderLib.Password = args[1];
            }
        }

        /// <summary>
        /// Runs the update and returns the exit code BaseCamp's service reads
        /// (AutoLoaderCheckExistingRegistryReturnCode). Meanwhile the folder's Heartbeat is written
        /// each minute, and deleted at the end: BaseCamp's service stops a run whose Heartbeat is missing
        /// or ten minutes old at its checks every two minutes, and ZALDETIA.AutoloaderLib's CheckForBackgroundDownload
        /// reads a fresh one as a download still running.
        /// </summary>
        public int Run()
        {
            string heartbeat = Path.Combine(RootDirectory, "Heartbeat");
            // A beat runs under the lock and only while the run goes on: Mono's Timer.Dispose(WaitHandle) signals at once,
            // without waiting for a beat under way, which then wrote a fresh Heartbeat after the run had ended.
            object beat = new object();
            bool running = true;
            System.Threading.Timer timer = new System.Threading.Timer(state => { lock (beat) if (running) try { File.WriteAllText(heartbeat, DateTime.Now.ToString()); } catch (IOException) { } catch (UnauthorizedAccessException) { } }, null, 0, 60000);
            try
            {
                return RunUpdate();
            }
            finally
            {
                lock (beat)
                {
                    running = false;
                    timer.Dispose();
                }
                if (File.Exists(heartbeat))
                    File.Delete(heartbeat);
            }
        }

        private int RunUpdate()
        {
            try
            {
                bool newConfigFile = false;
                oAutoloaderLib.ParseConfigFile(RootDirectory, ref newConfigFile);
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Cannot read the configuration: " + ex.Message, "Autoloader.Run");
                return (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred;
            }
            UpdateServer = oAutoloaderLib.PickBestServerForPK(null);
            ConfiguratorID = new Guid(AutoloaderLib.AutoloaderLib.CONFIGURATOR_ID);

            // Too little disk space is a warning in the log: the update goes on.
            string diskSpace = string.Empty;
            oAutoloaderLib.IsEnoughDiskSpace(oAutoloaderLib.GetMachineInformation(), ref diskSpace);

            if (!oAutoloaderLib.IsSessionIdValid())
                return (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred;
            UserID = new Guid(oAutoloaderLib.User_ID);
            try
            {
                oAutoloaderLib.MachineID = oAutoloaderLib.GetMID().ToString();
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Cannot read the machine id from the local database (" + oAutoloaderLib.DataProviderType + " " + oAutoloaderLib.DatabaseLocation + "): " + ex.Message, "Autoloader.Run", true);
                return (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred;
            }

            // A failure after sign-in (a service call refused, a file that can't be written) ends the
            // run as an error in the log, as an unreachable server does.
            try
            {
                int exitCode = (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded;
                string errorMessages = string.Empty;
                AutoloaderLib.AutoloaderLib.AutoloaderSectionsThatCanFail failedSections = AutoloaderLib.AutoloaderLib.AutoloaderSectionsThatCanFail.None;
                if (!oAutoloaderLib.SetupManifestFiles(false, false, ref exitCode, ref errorMessages, ref failedSections))
                    return exitCode;

                XmlDocument manifest = new XmlDocument();
                manifest.Load(Path.Combine(RootDirectory, "AutoloaderManifest.xml"));
                if (oAutoloaderLib.CheckManifestNode(AutoloaderLib.Shared.NodeTypes.AutoloaderUpdates))
                    return (int)AutoLoaderCheckExistingRegistryReturnCode.AutoloaderUpdateNeeded;
                XmlElement files = (XmlElement)manifest.SelectSingleNode("/AutoloaderManifest/Files");
                alFiles.DownloadType = files != null && files.GetAttribute("zipped") == bool.TrueString ? DownloadType.ChunkedNZipped : DownloadType.None;
                foreach (XmlElement file in manifest.SelectNodes("/AutoloaderManifest/Files/File[@status='open']"))
                    alFiles.Add(new FileStruct
                    {
                        FileName = file.GetAttribute("name"),
                        BasePath = file.GetAttribute("basepath"),
                        FileSize = int.Parse(file.GetAttribute("filesize")),
                        FileChunk = int.Parse(file.GetAttribute("filechunk")),
                        Version = file.GetAttribute("version"),
                        ZipType = (ZipTypes)int.Parse(file.GetAttribute("zip"))
                    });
                bool pkUpdate = oAutoloaderLib.CheckManifestNode(AutoloaderLib.Shared.NodeTypes.PK);
                if (alFiles.Count == 0 && !pkUpdate && manifest.SelectNodes(ConfiguratorTypes).Count == 0)
                    return (int)AutoLoaderCheckExistingRegistryReturnCode.NoUpdatesNeeded;

                AutoloaderStatus status = new AutoloaderStatus(oAutoloaderLib.BrandingConfiguration, RootDirectory + @"\Images");
                m_oALThreadHelper = new AutoloaderStatusThreadHelper(status);
                // The overall bar steps once a file (GetApplicationFiles): its range is the files' count.
                status.SetupTotalProgressBarByDelegateOnly(0, alFiles.Count, 1);
                // The window runs modal on its own thread (its UICreated flag), so that it paints and
                // answers Cancel while this one downloads; the download's result closes it.
                Thread uiThread = null;
                if (!IsSilentMode)
                {
                    uiThread = new Thread(() => status.ShowDialog());
                    uiThread.SetApartmentState(ApartmentState.STA);
                    uiThread.Start();
                    while (!status.UICreated && uiThread.IsAlive)
                        Thread.Sleep(50);
                }
                bool updated = false;
                try
                {
                    updated = GetApplicationFiles(m_oALThreadHelper, true) && AddNewConfigurators(manifest) && (!pkUpdate || GetPKData(m_oALThreadHelper))
                        && UpdateConfigurators(manifest);
                }
                finally
                {
                    // A download that throws (a file that can't be written) closes the window as a failure too.
                    if (uiThread == null)
                        status.Close();
                    else
                    {
                        if (uiThread.IsAlive)
                            status.BeginInvoke(new Action<bool>(status.CloseFormByDelegateOnly), updated);
                        uiThread.Join();
                    }
                }
                return (int)(updated ? AutoLoaderCheckExistingRegistryReturnCode.Success : AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred);
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("The update failed: " + ex.Message, "Autoloader.Run", true);
                return (int)AutoLoaderCheckExistingRegistryReturnCode.ErrorOccurred;
            }
        }

        /// <summary>Runs a delegate of the status window on its thread; its result, or null without a window (or once it is canceled, or closed by its box: the download goes on).</summary>
        private object RunDelegateOnThreadedUI(AutoloaderStatus threadedUI, Delegate method, params object[] args)
        {
            if (threadedUI == null || method == null || threadedUI.Canceled || (threadedUI.UICreated && !threadedUI.IsHandleCreated))
                return null;
            if (!threadedUI.InvokeRequired)
                return method.DynamicInvoke(args);
            // Invoke would wait for good on a window its box closed after the check above (its thread's loop has ended): the wait ends with it.
            IAsyncResult result = threadedUI.BeginInvoke(method, args);
            while (!result.AsyncWaitHandle.WaitOne(100))
                if (!threadedUI.IsHandleCreated)
                    return null;
            return threadedUI.EndInvoke(result);
        }

        /// <summary>Sets the bar up for a download's chunks (or files): its counts, percent and time left begin again, from the last rate.</summary>
        private void InitializeProgressBar(int totalChunks, int step, bool startTimer, AutoloaderStatusThreadHelper threadHelper)
        {
            float lastRate = m_oDownloadInfo.CurrentAvgTransferRate;
            m_oDownloadInfo = new clsDownloadInfo();
            m_oDownloadInfo.Initialize(totalChunks, 0, 0, lastRate);
            RunDelegateOnThreadedUI(threadHelper.oThreadedUI, threadHelper.oDSetupSetupProgressBar, 0, totalChunks, step);
            if (startTimer)
                m_oDownloadInfo.StartTimer();
        }

        /// <summary>Logs the cache validation errors, and records them for the server where a list is given.</summary>
        private void LogCacheValidationErrors(List<string> errors, BrandVersion brand, AutoloaderServerSideUpdateRecordList records)
        {
            foreach (string error in errors)
            {
                oAutoloaderLib.PostMessageToLogFile(error, "Autoloader.CacheValidationError");
                if (records != null)
                {
                    AutoloaderServerSideUpdateRecord record = records.GetUpdateRecord(Convert.ToInt32(AutoloaderLib.AutoloaderLib.UpdateTypes.CacheValidation));
                    if (brand != null)
                        record.RecordBrandProcessed(brand.BrandName);
                    records.RecordUpdateError(record, error);
                }
            }
        }

        private bool GetFileChunked(AutoloaderStatusThreadHelper threadHelper, ref FileStream fileStream, string fileName)
        {
            return oAutoloaderLib.GetFileChunked(ref fileStream, fileName);
        }

        /// <summary>Downloads a file whole into the temp folder.</summary>
        private bool GetSingleFile(AutoloaderStatusThreadHelper threadHelper, string fileName, string basePath)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(TempDirectory + fileName));
            FileStream fileStream = new FileStream(TempDirectory + fileName, FileMode.Create);
            try
            {
                return GetFileChunked(threadHelper, ref fileStream, basePath + fileName);
            }
            finally
            {
                fileStream.Close();
            }
        }

        /// <summary>Downloads a file chunk by chunk into the temp folder, each chunk compressed as zipType says where nZipped.</summary>
        private bool GetSingleCompressedFile(AutoloaderStatusThreadHelper threadHelper, FileStruct file, string basePath, string fileName2, ZipTypes zipType, bool nZipped, bool getFromAllSources)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(TempDirectory + file.FileName));
            InitializeProgressBar(file.FileChunk, 1, true, threadHelper);
            using (FileStream target = new FileStream(TempDirectory + file.FileName, FileMode.Create))
            {
                for (int chunk = 1; chunk <= file.FileChunk; chunk++)
                {
                    if (threadHelper.oThreadedUI.Canceled)
                        return false;
                    m_oDownloadInfo.StartTimer();
                    byte[] data = null;
                    int fileZipType = (int)zipType;
                    bool fileInCache = false;
                    DownloadSources source;
                    AutoloaderReturnCode rc = AutoloaderReturnCode.Success;
                    if (!oAutoloaderLib.GetChunkedNCompressed(ref data, basePath + file.FileName, chunk, fileName2, ref fileZipType, oAutoloaderLib.DataCacheEnabled,
                            ref fileInCache, out source, ref rc, false, getFromAllSources) || data == null)
                        return false;
                    if (nZipped)
                        data = (ZipTypes)fileZipType == ZipTypes.GZip ? GZipStream.UncompressBuffer(data) : ZlibStream.UncompressBuffer(data);
                    target.Write(data, 0, data.Length);
                    m_oDownloadInfo.StopTimer(data.Length / 1024d);
                    m_oDownloadInfo.AddToTotalFilesKB(fileInCache, data.Length / 1024d);
                    RunDelegateOnThreadedUI(threadHelper.oThreadedUI, threadHelper.oDUpdateProgressBar);
                    // The figures each timed chunk shows, as Autoloader's chunked downloads show them.
                    RunDelegateOnThreadedUI(threadHelper.oThreadedUI, threadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());
                    RunDelegateOnThreadedUI(threadHelper.oThreadedUI, threadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
                    RunDelegateOnThreadedUI(threadHelper.oThreadedUI, threadHelper.oDSetTransferRate, m_oDownloadInfo.CurrentAvgTransferRate.ToString("f2"));
                }
            }
            return true;
        }

        /// <summary>Unzips the downloaded PK zip files of each brand into its PK folder: the manual ones for a brand they were downloaded for.</summary>
        private bool UnzipPKFiles(AutoloaderStatusThreadHelper threadHelper, FileStructList pkFileList, BrandVersionList brandVersions, BrandVersionList missingBrands,
            bool patchFiles, List<int> brandsToSkip, int pkVersion, List<int> brandsProcessedByManualFiles)
        {
            try
            {
                foreach (BrandVersion brand in oAutoloaderLib.GetAccessibleBrandVersions(brandVersions, missingBrands != null, BrandVersionList.GetBrandIDs(missingBrands)))
                {
                    if (brandsToSkip != null && brandsToSkip.Contains(brand.BrandID))
                        continue;
                    FileStructList files = patchFiles ? brand.PkPatchFiles : brand.PkFiles;
                    if (brandsProcessedByManualFiles != null && brandsProcessedByManualFiles.Contains(brand.BrandID))
                        files = patchFiles ? brand.PkManualPatchFiles : brand.PkManualFiles;
                    string destination = RootDirectory + "\\" + ConfiguratorPath + "\\pk" + pkVersion + (patchFiles ? ".patch" : string.Empty) + "\\" + brand.BrandName;
                    foreach (FileStruct file in files ?? new FileStructList())
                        if (File.Exists(TempDirectory + file.FileName))
                            AutoloaderLib.AutoloaderLib.UnzipFiles(TempDirectory + file.FileName, destination);
                }
                return true;
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Unzipping the PK files failed: " + ex.Message, "Autoloader.UnzipPKFiles", true);
                return false;
            }
        }

        /// <summary>
        /// Gets the PK manifests of each brand (full, patch, unzipped, manual) and adds the brand's
        /// files to pkFiles.
        /// </summary>
        private void ProcessBrandManifests(Guid configuratorID, int configuratorVersion, int pkVersion, FileStructList pkFiles, BrandVersionList brandVersions)
        {
            pkFiles.Version = pkVersion;
            foreach (BrandVersion brand in brandVersions)
            {
                string manifest = string.Empty, patch, unzipped, manual, manualPatch;
                oAutoloaderLib.GetZippedPKManifest(ref manifest, configuratorVersion, pkVersion, brand.BrandName, out patch, out unzipped,
                    BraberenBasePath + "\\" + ConfiguratorPath, out manual, out manualPatch);
                brand.PkFiles = ReadPKManifest(manifest, pkVersion);
                brand.PkPatchFiles = ReadPKManifest(patch, pkVersion);
                brand.PkUnzippedFiles = ReadPKManifest(unzipped, pkVersion);
                brand.PkManualFiles = ReadPKManifest(manual, pkVersion);
                brand.PkManualPatchFiles = ReadPKManifest(manualPatch, pkVersion);
                pkFiles.AddRange(brand.PkFiles);
            }
        }

        /// <summary>The file elements of a PK manifest.</summary>
        private static FileStructList ReadPKManifest(string manifest, int pkVersion)
        {
            FileStructList files = new FileStructList { Version = pkVersion };
            if (string.IsNullOrEmpty(manifest))
                return files;
            XmlDocument document = new XmlDocument();
            document.LoadXml(manifest);
            foreach (XmlElement file in document.DocumentElement.SelectNodes("file"))
                files.Add(new FileStruct
                {
                    FileName = file.GetAttribute("name"),
                    FileSize = file.HasAttribute("filesize") ? int.Parse(file.GetAttribute("filesize")) : 0,
                    FileChunk = file.HasAttribute("filechunk") ? int.Parse(file.GetAttribute("filechunk")) : 1,
                    Version = pkVersion.ToString()
                });
            return files;
        }

        /// <summary>
        /// Writes a manifest of files to download (status open) into the root folder, in the form of
        /// AutoloaderManifest.xml's Files, which Autoloader's UpdateFilesManifest closes them in.
        /// </summary>
        private void SaveSecondaryManifest(string manifestName, FileStructList files)
        {
            XmlDocument manifest = new XmlDocument();
            XmlElement root = (XmlElement)manifest.AppendChild(manifest.CreateElement("AutoloaderManifest")).AppendChild(manifest.CreateElement("Files"));
            foreach (FileStruct file in files)
            {
                XmlElement element = (XmlElement)root.AppendChild(manifest.CreateElement("File"));
                element.SetAttribute("name", file.FileName);
                element.SetAttribute("status", "open");
            }
            manifest.Save(Path.Combine(RootDirectory, manifestName));
        }

        /// <summary>Closes the entry of a downloaded file in the PK manifest.</summary>
        private void UpdatePKManifest(string finishedFile, string manifestFile)
        {
            UpdateFilesManifest(finishedFile, manifestFile);
        }

        /// <summary>
        /// The PK section the manifest opened (Autoloader.GetPKData, which Autoloader's messages name): the
        /// server's configurator version, working path and PK version for the user, the PK's brands
        /// and their files (PKManifest.xml), downloaded and unzipped by GetPKFilesNew, then recorded in
        /// the local database as its cache-only path does (with the version's DLL list and dependencies), and the section closed.
        /// </summary>
        private bool GetPKData(AutoloaderStatusThreadHelper threadHelper)
        {
            try
            {
                bool allBrands = false;
                int[] userBrands = null;
                BrandVersionList brands = new BrandVersionList(), missingBrands;
                FileStructList pkFiles = new FileStructList();
                Guid versionID = Guid.Empty;
                string clientVersion = string.Empty;
                int manifestVersion = 0, requiresConfigUpdate = 0, percentage = 0, parentLevel = 0;
                DateTime createdDate = DateTime.MinValue;
                PKDLLInfoList pkDLLInfoList = new PKDLLInfoList();
                PKDependencyList pkDependencyList = new PKDependencyList();
                string resultsInfo = string.Empty;
                if (!oAutoloaderLib.GetMostRecentConfiguratorPKInformation(ref ConfiguratorVersion, ref ConfiguratorPath, ref PKVersion, ref allBrands, ref userBrands, ConfiguratorID, UserID)
                    || !oAutoloaderLib.GetBrandVersions(ref brands, ConfiguratorID, PKVersion, UserID)
                    || !oAutoloaderLib.GetConfiguratorVersionID(ref versionID, ref clientVersion, ConfiguratorID, ConfiguratorVersion, PKVersion, ref manifestVersion,
                        ref requiresConfigUpdate, ref percentage, ref pkDLLInfoList, ref resultsInfo, ref parentLevel, ref pkDependencyList, ref createdDate))
                {
                    oAutoloaderLib.PostMessageToLogFile("Unable to retrieve PK information from the server for PK version " + PKVersion, "Autoloader.GetPKData", true);
                    return false;
                }
                // The user's brands, which the brand filter reads (a manifest kept from an earlier run did not set them).
                oAutoloaderLib.UserHasAccessToAllBrands = allBrands;
                oAutoloaderLib.UserBrands = userBrands;
                oAutoloaderLib.IsPKExist(ConfiguratorPath, PKVersion, brands, out missingBrands, null);
                ProcessBrandManifests(ConfiguratorID, ConfiguratorVersion, PKVersion, pkFiles, brands);
                SaveSecondaryManifest("PKManifest.xml", pkFiles);
                // The Autoloader makes each PK file's Temp folder and sets it hidden, which Mono refuses on a folder it has
                // just made (its DirectoryInfo keeps the state read before Create): the folders are made first, for the brands' manual files too.
                foreach (FileStruct file in pkFiles.Concat(brands.SelectMany(b => b.PkManualFiles.Concat(b.PkManualPatchFiles))))
                    Directory.CreateDirectory(Path.GetDirectoryName(TempDirectory + file.FileName));
                // The progress counts the PK's files, one step each, as Autoloader's downloads set it up for theirs.
                InitializeProgressBar(pkFiles.Count, 1, false, threadHelper);
                RunDelegateOnThreadedUI(threadHelper.oThreadedUI, new AutoloaderStatus.SetupTotalProgressBarDelegate(threadHelper.oTStatus.SetupTotalProgressBarByDelegateOnly), 0, pkFiles.Count, 1);
                if (!GetPKFilesNew(threadHelper, true, pkFiles, brands, missingBrands, null) || !oAutoloaderLib.UpdateLocalBrandVersions(brands)
                    || !oAutoloaderLib.UpdateLocalDatabaseNewPKVersion(versionID, ConfiguratorVersion, clientVersion, PKVersion, manifestVersion, requiresConfigUpdate, percentage, parentLevel, createdDate))
                    return false;
                // The PK's DLL list and dependencies, as Autoloader's cache path records them (a failure is only logged); the run recorded neither,
                // so the test harness read no DLL list for the PK.
                if (!oAutoloaderLib.UpdateConfiguratorPKDLLList(resultsInfo, PKVersion) || !oAutoloaderLib.UpdatePKDependencies(pkDependencyList, PKVersion))
                    oAutoloaderLib.PostMessageToLogFile("Unable to update local pk dll tables.", "Autoloader.GetPKData", true);
                UpdateManifestNode(AutoloaderLib.Shared.NodeTypes.PK);
                return true;
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("Getting PK version " + PKVersion + " failed: " + ex.Message, "Autoloader.GetPKData", true);
                return false;
            }
        }

        /// <summary>
        /// The open Configurator section: each configurator the manifest lists as new is added to the local database
        /// (ZALDETIA.AutoloaderLib's AddNewConfigurator: its row, with its type, assembly and class, and its version), before its PK, whose
        /// version row then takes the PK's details; the section is closed. Nothing added them, so the client programs
        /// found no configurator of the PK the run fetched.
        /// </summary>
        private bool AddNewConfigurators(XmlDocument manifest)
        {
            if (!oAutoloaderLib.CheckManifestNode(AutoloaderLib.Shared.NodeTypes.Configurator))
                return true;
            foreach (XmlElement configurator in manifest.SelectNodes(ConfiguratorTypes + "[@action='" + ConfiguratorAction.New + "']"))
                if (!oAutoloaderLib.AddNewConfigurator(new AutoloaderLib.ConfiguratorStruct { ConfiguratorID = new Guid(configurator.GetAttribute("id")),
                    ConfiguratorNewVersion = int.Parse(configurator["Version"].GetAttribute("newversion")), WorkingPath = configurator["Version"].GetAttribute("workingpath"),
                    PKNewVersion = int.Parse(configurator["PKVersion"].GetAttribute("newversion")) }))
                    return false;
            UpdateManifestNode(AutoloaderLib.Shared.NodeTypes.Configurator);
            return true;
        }

        private const string ConfiguratorTypes = "/AutoloaderManifest/Configurators/ConfiguratorType";

        /// <summary>
        /// The manifest's other configurator actions, after the PK: an edited one takes the server's names (ZALDETIA.AutoloaderLib's EditConfigurator),
        /// the Autoloader's own configurator, updated, its Versions row of the new PK version as its current version (ZALDETIA.AutoloaderLib's
        /// UpdateConfiguratorPKVersion, which logs a version not installed). Nothing called them, so the local row kept its old name and version, and each run listed it again.
        /// </summary>
        private bool UpdateConfigurators(XmlDocument manifest)
        {
            foreach (XmlElement configurator in manifest.SelectNodes(ConfiguratorTypes))
            {
                AutoloaderLib.ConfiguratorStruct oCS = new AutoloaderLib.ConfiguratorStruct { ConfiguratorID = new Guid(configurator.GetAttribute("id")),
                    ConfiguratorName = configurator.GetAttribute("name"), SecondaryConfiguratorName = configurator.GetAttribute("secondaryconfiguratorname"),
                    SecondaryClassName = configurator.GetAttribute("secondaryclassname"), PKNewVersion = int.Parse(configurator["PKVersion"].GetAttribute("newversion")) };
                if (configurator.GetAttribute("action") == ConfiguratorAction.Edit.ToString() && !oAutoloaderLib.EditConfigurator(oCS))
                    return false;
                // ZALDETIA.AutoloaderLib's member points the Autoloader's own configurator's row at the version found: it is called for that one alone
                // (another configurator's version took its place).
                if (configurator.GetAttribute("action") == ConfiguratorAction.UpdateVersion.ToString() && oCS.ConfiguratorID == ConfiguratorID)
                    oAutoloaderLib.UpdateConfiguratorPKVersion(oCS);
            }
            return true;
        }

        /// <summary>The server's record of a PK version (AutoloaderLib.GetConfiguratorVersionID).</summary>
        private bool GetPKVersionInformation(Guid configuratorID, int configuratorVersion, int pkVersion, ref Guid versionID, ref string clientVersion,
            ref int manifestVersion, ref int requiresConfigUpdate, ref int percentage, ref int parentLevel, ref DateTime sourceCreatedDate)
        {
            PKDLLInfoList pkDLLInfoList = new PKDLLInfoList();
            PKDependencyList pkDependencyList = new PKDependencyList();
            string resultsInfo = string.Empty;
            return oAutoloaderLib.GetConfiguratorVersionID(ref versionID, ref clientVersion, configuratorID, configuratorVersion, pkVersion, ref manifestVersion,
                ref requiresConfigUpdate, ref percentage, ref pkDLLInfoList, ref resultsInfo, ref parentLevel, ref pkDependencyList, ref sourceCreatedDate);
        }
    }
}
