/*
 * Decides whether native images under a root directory must be rebuilt and drives ngen.exe to do
 * it. The stored app and PK versions from AutoloaderLib are compared with the app version file and
 * the latest PK version. If either differs, or the bypass flag is set, the ngen display output is
 * scanned and matching images under the root are uninstalled. A NoOp.exe.config with probing paths
 * is then written, installs are queued for the app list and for newer PK DLLs, and the queue is
 * run. Each call recreates Autoloader_NGEN.log.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.IO;
using System.Xml;
using ZALDETIA.AutoloaderLib;
using System.Xml.Linq;
using System.Linq;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// Holds the root directory and library instance that all paths, version lookups and log
    /// messages go through; ProcessNativeImages is the only public entry point.
    /// </summary>
    public class NativeImagesProcessor
    {
        /// <summary>
        /// Private class defined to help NativeImagesProcessor determine DLL information
        /// </summary>
        private class NGENDLLInfo
        {
            /// <summary>
            /// Constructor that initializes properties to default values.
            /// </summary>
            public NGENDLLInfo()
            {
                // Null caches make RelativePath and RelativePathRegex build their value on the
                // first read after the other properties are set.
                m_sRelativePath = null;
                m_sRelativePathRegex = null;
                this.BrandID = 0;
                this.BrandName = string.Empty;
            }

            /// <summary>
            /// The name of the DLL WITHOUT the file extension.
            /// </summary>
            public string VersionedName { get; set; }

            /// <summary>
            /// PK Version of the DLL.
            /// </summary>
            public int PKVersion { get; set; }

            /// <summary>
            /// Type of the DLL.
            /// </summary>
            public PKDLLTypes DllType { get; set; }
            
            /// <summary>
            /// The ID of the brand this DLL (if any) belongs
            /// </summary>
            public int BrandID { get; set; }

            /// <summary>
            /// The name of the brand this DLL (if any) belongs
            /// </summary>
            public string BrandName { get; set; }

            /// <summary>
            /// Provides a Relative Path for this DLL
            /// </summary>
            private string m_sRelativePath;
            /// <summary>
            /// Built once and cached, so PKVersion, BrandName and DllType must be set before the
            /// first read; later changes are not reflected.
            /// </summary>
            public string RelativePath
            {
                get
                {
                    if (string.IsNullOrEmpty(this.m_sRelativePath))
                    {
                        // Example: PKVersion 3, BrandName "B" and type Library give
                        // Configurators\PP\PP1\pk3\B\Library, with no trailing separator.
                        this.m_sRelativePath = "Configurators\\PP\\PP1\\pk" + this.PKVersion.ToString() + "\\";

                        if (!string.IsNullOrEmpty(this.BrandName))
                        {
                            this.m_sRelativePath = this.m_sRelativePath + this.BrandName + "\\";
                        }

                        // PKLibrary shares the Library folder; any other type leaves the path
                        // ending in the pk or brand separator.
                        switch (this.DllType)
                        {
                            case PKDLLTypes.Common:
                                this.m_sRelativePath += "Common";
                                break;
                            case PKDLLTypes.Library:
                            case PKDLLTypes.PKLibrary:
                                this.m_sRelativePath += "Library";
                                break;
                            case PKDLLTypes.Window:
                                this.m_sRelativePath += "W";
                                break;
                        }
                    }

                    return m_sRelativePath;
                }
            }

            /// <summary>
            /// Provides a Relative Path for this DLL to be used in regex
            /// .Net Regex must have double \\ in shared locations to find matches
            /// </summary>
            private string m_sRelativePathRegex;
            /// <summary>
            /// A regex over the folder rather than a literal path: pk[0-9]* matches any pk version
            /// folder, so DLLs of one brand and type share one pattern. BrandName is inserted
            /// unescaped, and the Window type adds no type folder.
            /// </summary>
            public string RelativePathRegex
            {
                get
                {
                    if (string.IsNullOrEmpty(this.m_sRelativePathRegex))
                    {
                        // Each doubled backslash in the C# literal becomes one escaped backslash
                        // in the regex, which matches one literal backslash in a path.
                        this.m_sRelativePathRegex = "Configurators\\\\PP\\\\PP1\\\\pk[0-9]*\\\\";

                        if (!string.IsNullOrEmpty(this.BrandName))
                        {
                            this.m_sRelativePathRegex = this.m_sRelativePathRegex + this.BrandName + "\\\\";
                        }

                        switch (this.DllType)
                        {
                            case PKDLLTypes.Common:
                                this.m_sRelativePathRegex += "Common\\\\";
                                break;
                            case PKDLLTypes.Library:
                                this.m_sRelativePathRegex += "Library\\\\";
                                break;
                            case PKDLLTypes.PKLibrary:
                                this.m_sRelativePathRegex += "Library\\\\";
                                break;
                        }
                    }

                    return m_sRelativePathRegex;
                }
            }

            /// <summary>
            /// Gives for example "Name - Library".
            /// </summary>
            public override string ToString()
            {
                return this.VersionedName + " - " + this.DllType.ToString();
            }
        }


        //NGEN Command Line Constants
        private const string NGEN_INSTALL = "INSTALL";
        /// <summary>
        /// The install command gets NGEN_QUEUE appended inside RunNGENProcess; the other commands
        /// are sent as given.
        /// </summary>
        private const string NGEN_UNINSTALL = "UNINSTALL";
        private const string NGEN_DISPLAY = "DISPLAY";
        private const string NGEN_QUEUE = "/QUEUE:1";

        //Run the NGEN.exe with a command of UPDATE to process NGEN commands that have been queued.
        private const string NGEN_UPDATE = "Update";
        private const string NGEN_QUEUENOPRIORITY = "/QUEUE";

        //Run the NGEN.exe with a command of executeQueuedItems to process NGEN commands that have been queued.
        private const string NGEN_RUNQUEUE = "/executeQueuedItems";


        /// <summary>
        /// Supplies the stored native-image versions, the latest PK version, brand lookups and the
        /// shared log file.
        /// </summary>
        private AutoloaderLib.AutoloaderLib m_oAutoloaderLib;
        private string m_sRootDirectory;

        /// <summary>
        /// Neither argument is checked. The root is the prefix of every file path built here and
        /// the substring used to pick ngen display lines.
        /// </summary>
        public NativeImagesProcessor(string RootDirectory, AutoloaderLib.AutoloaderLib ALib)
        {
            this.m_sRootDirectory = RootDirectory;
            this.m_oAutoloaderLib = ALib;


        }


        /// <summary>
        /// PKDLLList is XML with PKDLLInfoList/PKDLLInfo entries. PKVersionToNGEN, ConfiguratorID
        /// and UserID are used only for the brand lookup. All exceptions are caught here, logged,
        /// and leave the stored versions unchanged.
        /// </summary>
        public void ProcessNativeImages(int PKVersionToNGEN, Guid ConfiguratorID, Guid UserID, string PKDLLList)
        {

            //Open up a log file we can track NGEN progress
            TextWriter ngenLog = new StreamWriter(File.Open(m_sRootDirectory + "\\Autoloader_NGEN.log", FileMode.Create));

            try
            {
                ngenLog.WriteLine("---BEGIN: ProcessNativeImages---");

                // If the ngen file is absent, nothing is processed and only the begin and end
                // lines are written to the log.
                string ngenPath = GetNGENFilePath();

                //Check .Net 4.0 NGEN is found
                if (File.Exists(ngenPath))
                {
                    //Get Application version which will be used to rebuild NGENs
                    string appVer = string.Empty;
                    // Both flags start true, so a stored version that differs from the current
                    // one, or the bypass flag, forces that part to be rebuilt.
                    int currentPK = 0;
                    string currentApp;
                    int currentPKVersion;
                    m_oAutoloaderLib.GetLocalNativeImagesInfo(out currentApp, out currentPKVersion);
                    bool appRequiresNGENProcess = true;
                    bool pkRequiresNGENProcess = true;

                    appVer = GetAppVersion(m_sRootDirectory);
                    // A plain string comparison; an empty current version only matches an empty
                    // stored one.
                    if (currentApp == appVer && !m_oAutoloaderLib.BypassNativeImageVersioning)
                    {
                        appRequiresNGENProcess = false;
                    }

                    // Example: stored PK 4 and latest 5 keep pkRequiresNGENProcess true, and only
                    // DLLs newer than 4 are queued below.
                    currentPK = m_oAutoloaderLib.GetLatestPKVersion();
                    if (currentPKVersion == currentPK && !m_oAutoloaderLib.BypassNativeImageVersioning)
                    {
                        pkRequiresNGENProcess = false;
                    }

                    // Holds the exit code of the most recent ngen run. It is overwritten by each
                    // call and is only read for logging and the success flag.
                    int ngenSuccess = 0;
                    //If we do need to process then run NGENs
                    if (appRequiresNGENProcess || pkRequiresNGENProcess)
                    {
                        m_oAutoloaderLib.PostMessageToLogFile("Start: Processing Native Images", string.Empty, false);

                        //Determine if application directory requires NGENS
                        List<string> ngenAssemblies = new List<string>();
                        // Full file paths of the fixed app assemblies. They serve both as install
                        // targets and as substrings for matching display lines.
                        ngenAssemblies = GetAppAssembliesThatSupportNativeImages(m_sRootDirectory);

                        //Cache brand version ID's
                        BrandVersionList allBrands = new BrandVersionList();
                        // Brand names are needed to build the per-brand folders. A DLL whose
                        // BrandID is missing from this list is skipped below.
                        m_oAutoloaderLib.GetBrandVersions(ref allBrands, ConfiguratorID, PKVersionToNGEN, UserID);

                        //Get the PK Plugin Details we received as Xml
                        List<string> validPKRelativeDirectories = new List<string>();
                        List<NativeImagesProcessor.NGENDLLInfo> pkAssembliesToBeProcessed = new List<NativeImagesProcessor.NGENDLLInfo>();
                        // Entries whose PKDLLType is not one of the four handled types are
                        // filtered out. A missing PKDLLType element in any entry throws, which
                        // aborts the whole run through the outer catch.
                        if (!String.IsNullOrEmpty(PKDLLList))
                        {
                            foreach (XElement PKDLL in XDocument.Load(new StringReader(PKDLLList)).Elements("PKDLLInfoList").Elements("PKDLLInfo")
                                .Where(assembly => assembly.Element("PKDLLType").Value.Equals(((int)PKDLLTypes.Common).ToString()) ||
                                    assembly.Element("PKDLLType").Value.Equals(((int)PKDLLTypes.PKLibrary).ToString()) ||
                                    assembly.Element("PKDLLType").Value.Equals(((int)PKDLLTypes.Window).ToString()) ||
                                    assembly.Element("PKDLLType").Value.Equals(((int)PKDLLTypes.Library).ToString())))
                            {
                                NGENDLLInfo pkNGENDLL = new NGENDLLInfo();
                                // A missing or non-numeric DLLPKVersion throws and ends processing
                                // for every DLL, not just this one.
                                pkNGENDLL.PKVersion = int.Parse(PKDLL.Element("DLLPKVersion").Value);
                                bool brandFound = true;

                                //Only add BrandID if it exists in this version of Autoloader
                                //Missing BrandIDs will lead NGEN to think these do not need to be processed
                                if (PKDLL.Element("BrandID") != null)
                                {
                                    // With no BrandID element, BrandID stays 0 and BrandName stays
                                    // empty, so the DLL maps to the unbranded folder.
                                    pkNGENDLL.BrandID = Convert.ToInt32(PKDLL.Element("BrandID").Value);

                                    // SingleOrDefault throws if two brands share the ID, and
                                    // returns null when none matches.
                                    BrandVersion currentBrand = allBrands.SingleOrDefault(delegate(BrandVersion brand) { return brand.BrandID == pkNGENDLL.BrandID; });
                                    if (currentBrand != null)
                                    {
                                        pkNGENDLL.BrandName = currentBrand.BrandName;
                                    }
                                    else
                                    {
                                        // An unknown brand still adds its unbranded folder to the
                                        // probing list, but the DLL is not installed.
                                        brandFound = false;
                                    }

                                }

                                pkNGENDLL.VersionedName = PKDLL.Element("VersionedDLLName").Value;
                                // The cast is safe for the numeric strings kept by the filter
                                // above.
                                pkNGENDLL.DllType = (PKDLLTypes)int.Parse(PKDLL.Element("PKDLLType").Value);

                                //Add the relative directory to regex find which assemblies require native images
                                if (!validPKRelativeDirectories.Contains(pkNGENDLL.RelativePath))
                                {
                                    // Duplicates are skipped, so the probing path lists each
                                    // folder once even when many DLLs share it.
                                    validPKRelativeDirectories.Add(pkNGENDLL.RelativePath);
                                }

                                //Only add assemblies to NGEN if they are the latest version
                                if (pkNGENDLL.PKVersion > currentPKVersion)
                                {
                                    // Only DLLs newer than the stored PK version are processed.
                                    // Example: stored 2 keeps a DLL of version 3 and drops one of
                                    // version 2.
                                    if (brandFound)
                                    {
                                        pkAssembliesToBeProcessed.Add(pkNGENDLL);
                                    }
                                }
                            }
                        }

                        {
                            //Before performing NGENs we have to see but no load all assemblies currently with native images
                            string ngenOutput = string.Empty;
                            //Display all assemblies with native images
                            ngenSuccess = RunNGENProcess(ngenPath, NGEN_DISPLAY, string.Empty, out ngenOutput);
                            // When the display command fails, no uninstall happens, but config
                            // writing and installs still run.
                            if (ngenSuccess == 0)
                            {
                                //Split Output by Line
                                List<string> ngenLines = new List<string>(ngenOutput.Split('\r'));
                                // Splitting on '\r' leaves a leading '\n' on most lines, which is
                                // replaced and trimmed below. Scanning stops at the first line
                                // containing "Native Images", so only lines before that heading
                                // are considered.
                                foreach (string line in ngenLines)
                                {
                                    //Once we insert a space we have reached the next line of output that is not valid data
                                    if (line.Contains("Native Images"))
                                        break;

                                    // A case-sensitive substring test, so lines whose root is
                                    // spelled with different case are ignored.
                                    if (line.Contains(m_sRootDirectory))
                                    {
                                        //Trim Off Leading Spaces
                                        string validOutputPath = line.Replace('\n', ' ').Trim();

                                        // A line is uninstalled when it matches either the app
                                        // list or any PK pattern; each check runs only if its part
                                        // needs rebuilding.
                                        bool ngenProcess = false;
                                        //We need to see if this assembly is in our list of Known directories requiring NGENs
                                        if (appRequiresNGENProcess)
                                        {
                                            // The app entries are full paths, so a display line
                                            // matches when it contains one of them verbatim.
                                            foreach (string directory in ngenAssemblies)
                                            {
                                                if (validOutputPath.Contains(directory))
                                                {
                                                    ngenProcess = true;
                                                    break;
                                                }
                                            }
                                        }

                                        //We need to see if this assembly is in our list of Known directories requiring NGENs
                                        if (pkRequiresNGENProcess)
                                        {
                                            //Escape check for regex
                                            string escapePath = Regex.Escape(m_sRootDirectory);

                                            // The root is escaped so every character in it matches
                                            // literally. A line qualifies when its folder
                                            // matches any listed DLL's folder, regardless of file
                                            // name. Example: root C:\App and an unbranded Library
                                            // DLL give
                                            // C:\\App\\Configurators\\PP\\PP1\\pk[0-9]*\\Library\\,
                                            // which matches
                                            // C:\App\Configurators\PP\PP1\pk3\Library\X.dll.
                                            foreach (NativeImagesProcessor.NGENDLLInfo pkDLL in pkAssembliesToBeProcessed)
                                            {
                                                //Need to help .Net not interpret \ outside of regex so add two slashes for all local paths
                                                if (Regex.Match(validOutputPath, escapePath + "\\\\" + pkDLL.RelativePathRegex).Success)
                                                {
                                                    // One match is enough; the remaining DLL patterns
                                                    // are not tried.
                                                    ngenProcess = true;
                                                    break;
                                                }
                                            }
                                        }

                                        // The uninstall exit code is only logged and does not
                                        // affect whether the new versions are stored.
                                        if (ngenProcess)
                                        {
                                            ngenLog.WriteLine("Following File has Native Images and needs to be NGEN uninstalled: " + validOutputPath);
                                            // The path is quoted so paths with spaces reach ngen
                                            // as one argument.
                                            ngenSuccess = RunNGENProcess(ngenPath, NGEN_UNINSTALL, "\"" + validOutputPath + "\"");
                                            ngenLog.WriteLine("NGEN Uninstall ExitCode: " + ngenSuccess.ToString());
                                        }

                                    }
                                }

                            }

                            //Edit Application XML Config Before Running NGEN
                            //This is a workaround to force .Net to evaluate and load native images
                            if (!File.Exists(m_sRootDirectory + "\\NoOp.exe") || File.ReadAllBytes(m_sRootDirectory + "\\NoOp.exe").Length == 0)
                            {
                                // An absent or empty NoOp.exe is replaced by a copy of
                                // AutoloaderUpdater.exe, overwriting any empty file. Installs pass
                                // it through /ExeConfig so its config file below applies.
                                File.Copy(m_sRootDirectory + "\\AutoloaderUpdater.exe", m_sRootDirectory + "\\NoOp.exe", true);
                            }

                            // The XML declaration is kept, and Indent gives a readable config
                            // file.
                            XmlWriterSettings writerSettings = new XmlWriterSettings();
                            writerSettings.Indent = true;
                            writerSettings.OmitXmlDeclaration = false;
                            writerSettings.ConformanceLevel = System.Xml.ConformanceLevel.Auto;

                            //Gets an xmlwriter to access the string to
                            StringBuilder configBuilder = new StringBuilder();
                            // Holds the semicolon-separated privatePath value built below.
                            StringBuilder probingPathBuilder = new StringBuilder();
                            XmlWriter writer = XmlWriter.Create(configBuilder, writerSettings);

                            // Writes configuration/startup/supportedRuntime, then
                            // runtime/assemblyBinding/probing.
                            writer.WriteStartElement("configuration");

                            writer.WriteStartElement("startup");
                            // Writes "True", the result of bool.ToString.
                            writer.WriteAttributeString("useLegacyV2RuntimeActivationPolicy", true.ToString());
                            writer.WriteStartElement("supportedRuntime");
                            writer.WriteAttributeString("version", "v4.0");
                            writer.WriteAttributeString("sku", ".NETFramework,Version=v4.5.2");
                            writer.WriteEndElement();
                            writer.WriteEndElement();

                            writer.WriteStartElement("runtime");
                            // The assembly binding namespace is required for the runtime to read
                            // the probing element.
                            writer.WriteStartElement("assemblyBinding", "urn:schemas-microsoft-com:asm.v1");
                            writer.WriteStartElement("probing");

                            // Example: one Library DLL of pk3 gives
                            // "Configurators\PP\PP1;Configurators\PP\PP1\pk3\Library". Folders of
                            // DLLs that are skipped as old or unbranded are included too.
                            probingPathBuilder.Append("Configurators\\PP\\PP1");
                            foreach (string relPath in validPKRelativeDirectories)
                            {
                                probingPathBuilder.Append(";");
                                probingPathBuilder.Append(relPath);
                            }
                            // The attribute is written only after every folder has been appended.
                            writer.WriteAttributeString("privatePath", probingPathBuilder.ToString());
                            writer.WriteEndElement();

                            writer.WriteEndElement();

                            writer.WriteEndElement();
                            writer.Flush();
                            writer.Close();

                            //Write formatted XML to Config XML
                            string xmlData = configBuilder.ToString();
                            // FileMode.Create truncates any earlier config, so each run rewrites
                            // it entirely.
                            StreamWriter sr = new StreamWriter(File.Open(m_sRootDirectory + "\\NoOp.exe.config", FileMode.Create));
                            sr.Write(xmlData);
                            sr.Close();
                            
                            // Becomes false when any install or the queue run returns a non-zero
                            // code, and then the new versions are not stored.
                            bool allAssembliesNGEN = true;

                            //Run App NGENs
                            if (appRequiresNGENProcess)
                            {
                                // Every app assembly is installed whenever the app version
                                // changed, whether or not it was uninstalled above.
                                foreach (string assembly in ngenAssemblies)
                                {
                                    ngenLog.WriteLine("Starting NGEN Install for " + assembly);
                                    ngenSuccess = RunNGENProcess(ngenPath, NGEN_INSTALL, "\"" + assembly + "\" /ExeConfig:\"" + this.m_sRootDirectory + "\\NoOp.exe\"");
                                    ngenLog.WriteLine("NGEN Install ExitCode: " + ngenSuccess.ToString());
                                    // Once false, it stays false for the rest of the run.
                                    allAssembliesNGEN = allAssembliesNGEN && ngenSuccess == 0;
                                }
                            }

                            //Run PK NGENs
                            if (pkRequiresNGENProcess)
                            {
                                //Build a list of just the file paths
                                List<string> pkAssembliesToBeProcessedPath = new List<string>();
                                // Example: root C:\App, pk3 unbranded Library, name X gives
                                // C:\App\Configurators\PP\PP1\pk3\Library\X. The separator is
                                // added because RelativePath has none.
                                foreach (NativeImagesProcessor.NGENDLLInfo dllInfo in pkAssembliesToBeProcessed)
                                {
                                    pkAssembliesToBeProcessedPath.Add(this.m_sRootDirectory + "\\" + dllInfo.RelativePath + "\\" + dllInfo.VersionedName);
                                }

                                foreach (string pkAssembly in pkAssembliesToBeProcessedPath)
                                {
                                    ngenLog.WriteLine("Starting NGEN Install for " + pkAssembly);
                                    ngenSuccess = RunNGENProcess(ngenPath, NGEN_INSTALL, "\"" + pkAssembly + "\" /ExeConfig:\"" + this.m_sRootDirectory + "\\NoOp.exe\"");
                                    ngenLog.WriteLine("NGEN Install ExitCode: " + ngenSuccess.ToString());
                                    allAssembliesNGEN = allAssembliesNGEN && ngenSuccess == 0;
                                }
                            }

                            //Run ExecuteQueue
                            ngenLog.WriteLine("Starting Queued NGEN Update ");
                            // RunNGENProcess starts this command without waiting and returns 0, so
                            // this step never clears the success flag.
                            ngenSuccess = RunNGENProcess(ngenPath, NGEN_RUNQUEUE, "");
                            ngenLog.WriteLine("NGEN Update ExitCode: " + ngenSuccess.ToString());
                            allAssembliesNGEN = allAssembliesNGEN && ngenSuccess == 0;

                            //Store the versions of App and PK so we know if we need to run NGENs next time
                            if (pkRequiresNGENProcess)
                            {
                                // Stores the latest PK version only when the PK part ran;
                                // otherwise the old stored value is kept.
                                currentPKVersion = currentPK;
                            }
                            // On any failure both stored versions stay as they were, so the next
                            // call tries again.
                            if (allAssembliesNGEN)
                            {
                                m_oAutoloaderLib.UpdateLocalNativeImagesInfo(appVer, currentPKVersion);

                            }
                            m_oAutoloaderLib.PostMessageToLogFile("End: Processing Native Images", string.Empty, false);
                        }


                    } //Done Processing
                }

                ngenLog.WriteLine("---END: ProcessNativeImages---");
            }
            catch (Exception ex)
            {
                // The error goes to both the shared log and the ngen log; processing stops at the
                // step that threw.
                m_oAutoloaderLib.PostMessageToLogFile(ex.Message, ex.Source, true);
                ngenLog.WriteLine("An error occured: " + ex.Message);
            }
            finally
            {
                // The null check always passes here, because the writer is created before the try
                // and its failure would escape the method.
                if (ngenLog != null)
                {
                    ngenLog.Close();
                    ngenLog.Dispose();
                }
            }

        }

        /// <summary>
        /// The returned list is fixed and does not depend on which files exist; a missing file
        /// simply makes its install return a non-zero code.
        /// </summary>
        private static List<string> GetAppAssembliesThatSupportNativeImages(string RootDir)
        {
            List<string> ngenDirectoryList = new List<string>() { };
            ngenDirectoryList.Add(RootDir + "\\ApplicationConfiguration.dll");
            ngenDirectoryList.Add(RootDir + "\\CommonLibrary.dll");
            ngenDirectoryList.Add(RootDir + "\\RenderControl.dll");
            ngenDirectoryList.Add(RootDir + "\\IStockUnitDataAccess.dll");
            ngenDirectoryList.Add(RootDir + "\\User.dll");
            ngenDirectoryList.Add(RootDir + "\\LogUtility.dll");
            ngenDirectoryList.Add(RootDir + "\\WebServicesCommon.dll");
            ngenDirectoryList.Add(RootDir + "\\IVectorDrawLib.dll");
            ngenDirectoryList.Add(RootDir + "\\IASIClassFactory.dll");
            ngenDirectoryList.Add(RootDir + "\\ApplicationPrefs.dll");
            ngenDirectoryList.Add(RootDir + "\\Xceed.Compression.dll");
            ngenDirectoryList.Add(RootDir + "\\Xceed.FileSystem.dll");
            ngenDirectoryList.Add(RootDir + "\\Xceed.Zip.dll");

            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\ClassLibrary.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\ParadigmPlusAppConfig.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\DataAccess.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\DataAccessInterface.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\DECGraphic.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\Interface.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\WindowClassLibrary.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\TraceTool.dll");
            ngenDirectoryList.Add(RootDir + "\\Configurators\\PP\\PP1\\PKError.dll");

            return ngenDirectoryList;
        }

        /// <summary>
        /// Discards the captured output for callers that only need the exit code.
        /// </summary>
        private static int RunNGENProcess(string ngenPath, string command, string args)
        {
            string output = string.Empty;
            return RunNGENProcess(ngenPath, command, args, out output);
        }

        /// <summary>
        /// Returns the ngen exit code, with stdout captured, for commands that are waited on. The
        /// update and queue commands are only started, and 0 is returned for them.
        /// </summary>
        private static int RunNGENProcess(string ngenPath, string command, string args, out string stdOut)
        {
            int exitCode = 0;

            // Example: INSTALL with a quoted path and /ExeConfig becomes INSTALL "path"
            // /ExeConfig:"...\NoOp.exe" /QUEUE:1.
            string completeCommand = command + " " + args;
            switch (command)
            {
                case NGEN_INSTALL:
                    completeCommand += " " + NGEN_QUEUE;
                    break;
                case NGEN_UPDATE:
                    break;
            }

            ProcessStartInfo info = new ProcessStartInfo();
            info.FileName = ngenPath;
            info.Arguments = completeCommand;
            // UseShellExecute must be false for RedirectStandardOutput to work.
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.CreateNoWindow = true;

            // This instance is replaced by the one from Process.Start on either branch.
            Process proc = new Process();
            if (command == NGEN_UPDATE || command == NGEN_RUNQUEUE)
            {                
                // The process is neither waited on nor read, so exitCode keeps its initial 0.
                proc = Process.Start(info);       
                stdOut = "";
            }
            else
            {
                // Reading all output before WaitForExit keeps a full output pipe from blocking the
                // child.
                using (proc = Process.Start(info))
                {
                    stdOut = proc.StandardOutput.ReadToEnd();

                    proc.WaitForExit();

                    exitCode = proc.ExitCode;
                }
            }
            return exitCode;
        }

        /// <summary>
        /// Compared verbatim with the stored app version, so any whitespace in that first line
        /// counts.
        /// </summary>
        private static string GetAppVersion(string RootDirectory)
        {
            // Only the first line of FENMERO_App.ver is used as the version; a missing or empty file
            // gives an empty string.
            if (File.Exists(RootDirectory + "\\FENMERO_App.ver"))
            {
                string[] data = File.ReadAllLines(RootDirectory + "\\FENMERO_App.ver");
                if (data.Length > 0)
                {
                    return data[0];
                }
            }
            return string.Empty;
        }

        private static string GetNGENFilePath()
        {
            //We want to make sure we use the ngen 4.0, so we need to replace Windows directory with SystemDirectory
            string SysDir = Environment.SystemDirectory;
            // Example: C:\Windows\System32 becomes
            // C:\Windows\Microsoft.NET\Framework\v4.0.30319\ngen.exe, always in the Framework
            // folder rather than Framework64.
            SysDir = SysDir.Substring(0, SysDir.LastIndexOf('\\')) + "\\Microsoft.NET\\Framework\\v4.0.30319\\ngen.exe";

            return SysDir;
        }
    }
}
