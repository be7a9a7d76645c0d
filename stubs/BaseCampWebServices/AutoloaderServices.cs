// Stand-in for the maker's SecureServices and AutoloaderServices (part of the BaseCampWebServices
// stand-in): the SOAP web methods the Autoloader calls, answered from the data folder:
//   Users.xml          <Users><User Name=".." Password=".." ID="guid" [Manufacturer="true"] [Brands="1,2"]>
//                        <Security>security XML</Security> <Group Name="..">security XML</Group>
//                        <Client ID="guid" Name=".." [Inactive="true"] [Prospect="true"] /></User></Users>
//   Applications.xml   <Applications><Application Name=".." InstallName=".." [Zipped="True"] /></Applications>
//   <application name>\   the files of each application, served to the client folder in 90 KB
//                      chunks (GZip-compressed where the application is Zipped)
//   Configurators.xml  <Configurators><Configurator ID="guid" Name=".." VersionID="guid" Version="n"
//                        WorkingPath=".." PKVersion="n" SecondaryName=".." SecondaryClass=".." /></Configurators>
//                      the configurators the server holds, each at its current version and PK version
//                        ([ManifestVersion="n" RequiresConfigUpdate="n" Percentage="n" ParentLevel="n"]: the
//                        values GetConfiguratorVersionID gives for that version, 0 where left out;
//                        [AssemblyName=".." ClassName=".." Type="n" TTL="n" Order="n"]: the row GetServerConfigurator gives;
//                        a <PKDLLList> child: the PK version's DLL list, as its inner XML)
//   Braberen\<working path>\pk<PK version>\   a PK version of a configurator: its own files are the main
//                      PK (brand 0), each folder named after a brand's BackendName in Brands.xml (see
//                      QuoteService.cs) holds that brand's files (zips); each file is one chunk of the
//                      PK manifests. No PK assemblies, dependencies or patches are served.
// Sign-in opens a session that lasts while the stand-in runs; a wrong password is refused. Status
// and log calls go to Remote.log.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace BaseCampWebServices
{
    public partial class Program
    {
        /// <summary>The chunk the Autoloader reads a file by (AutoloaderLib.CHUNK_SIZE).</summary>
        private const int CHUNK_SIZE = 92160;

        /// <summary>The open sessions.</summary>
        private readonly HashSet<string> m_oSessions = new HashSet<string>();

        private bool AnswerAutoloader(SoapCall Call)
        {
            XmlElement oReply = Call.Response;
            switch (Call.Method)
            {
                case "AuthenticateUserSimple":
                    XmlElement oUser = SignIn(Call);
                    string sSession = oUser == null ? string.Empty : Guid.NewGuid().ToString();
                    if (oUser != null)
                        m_oSessions.Add(sSession);
                    Add(oReply, "AuthenticateUserSimpleResult", oUser == null ? "false" : "true");
                    Add(oReply, "userID", oUser == null ? Guid.Empty.ToString() : oUser.GetAttribute("ID"));
                    Add(oReply, "sessionID", sSession);
                    return true;
                case "IsLoggedInRemotely":
                    Add(oReply, "IsLoggedInRemotelyResult", m_oSessions.Contains(Call.SessionID ?? string.Empty) ? "true" : "false");
                    return true;
                case "GetServerManifestForUser":
                    bool bKnownUser = User(Call["userID"]) != null;
                    Add(oReply, "GetServerManifestForUserResult", bKnownUser ? "Success" : "BadUserID");
                    Add(oReply, "xmlApplications", bKnownUser ? ApplicationsXml() : string.Empty);
                    return true;
                case "GetApplicationName":
                    XmlElement oApplication = Applications().FirstOrDefault(a => ApplicationID(a).ToString() == Call["applicationID"]);
                    Add(oReply, "GetApplicationNameResult", oApplication == null ? "SystemError" : "Success");
                    Add(oReply, "applicationName", oApplication == null ? string.Empty : oApplication.GetAttribute("Name"));
                    return true;
                case "GetFileChunkNCompress":
                    Add(oReply, "GetFileChunkNCompressResult", Convert.ToBase64String(FileChunk(Call["fileName"], int.Parse(Call["index"]))));
                    return true;
                case "GetListOfAutoloaderFilesWithVersions":
                    // The files of AutoloaderFiles.txt, each with the MD5 of an application's copy ("" for none).
                    string[] sFiles = Lines("AutoloaderFiles.txt");
                    Add(oReply, "GetListOfAutoloaderFilesWithVersionsResult", "Success");
                    AddList(oReply, "autoloaderFiles", sFiles);
                    AddList(oReply, "autoloaderFileVersions", sFiles.Select(f => Applications().Select(a => ApplicationFolder(a) + f.Replace('\\', Path.DirectorySeparatorChar))
                        .Where(File.Exists).Select(Hash).FirstOrDefault() ?? string.Empty));
                    return true;
                case "GetCurrentConfiguratorPKInformation":
                    // The configurator's current version, working path and PK version from Configurators.xml;
                    // the user's brands are those its Brands attribute lists (none listed: all brands).
                    XmlElement oConfigurator = Configurator(Call["configuratorID"]);
                    XmlElement oBrandsUser = User(Call["userID"]);
                    string sBrands = oBrandsUser == null ? string.Empty : oBrandsUser.GetAttribute("Brands");
                    Add(oReply, Call.Method + "Result", oConfigurator == null || oBrandsUser == null ? "Failed" : "Success");
                    Add(oReply, "configuratorVersion", oConfigurator == null ? "0" : oConfigurator.GetAttribute("Version"));
                    Add(oReply, "workingPath", oConfigurator == null ? string.Empty : oConfigurator.GetAttribute("WorkingPath"));
                    Add(oReply, "pkVersion", oConfigurator == null ? "0" : oConfigurator.GetAttribute("PKVersion"));
                    Add(oReply, "userHasAccessToAllBrands", sBrands.Length == 0 ? "true" : "false");
                    XmlElement oUserBrands = Add(oReply, "userBrands", null);
                    foreach (string sBrand in sBrands.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                        Add(oUserBrands, "int", sBrand.Trim());
                    return true;
                case "GetBrandVersions":
                    // The brands of the PK version's folder, as the Autoloader's BrandVersionList reads them.
                    string sPK = PKFolder(Call["configuratorID"], Call["pkVersion"]);
                    XmlDocument oBrands = new XmlDocument();
                    XmlElement oBrandList = (XmlElement)oBrands.AppendChild(oBrands.CreateElement("ArrayOfBrandVersion"));
                    IEnumerable<string[]> oAllBrands = new[] { new[] { "0", string.Empty } }.Concat(Elements("Brands.xml", "Brand").Select(b => new[] { b.GetAttribute("ID"), b.GetAttribute("BackendName") }));
                    foreach (string[] sBrand in oAllBrands.Where(b => sPK != null && (b[1].Length == 0 ? Directory.GetFiles(sPK).Length > 0 : Directory.Exists(Path.Combine(sPK, b[1])))))
                    {
                        XmlElement oBrand = Add(oBrandList, "BrandVersion", null);
                        foreach (string[] sField in new[] { new[] { "BrandID", sBrand[0] }, new[] { "BrandName", sBrand[1] }, new[] { "PKVersion", Call["pkVersion"] }, new[] { "BrandPKVersion", Call["pkVersion"] } })
                            Add(oBrand, sField[0], sField[1]);
                    }
                    Add(oReply, Call.Method + "Result", sPK == null ? "Failed" : "Success");
                    Add(oReply, "serializedBrandVersions", oBrands.OuterXml);
                    return true;
                case "GetAllRelatedVersions3":
                    // No PK dependencies are served here: each PK version asked for that the server holds
                    // is related to itself alone, with no brands of its own (the version IDs are not kept).
                    bool bRelated = Configurator(Call["configuratorID"]) != null;
                    XmlDocument oRelated = new XmlDocument();
                    XmlElement oRelatedList = (XmlElement)oRelated.AppendChild(oRelated.CreateElement("ArrayOfPKBrandDependencies"));
                    foreach (XmlNode oPKVersion in Call.Parameter("pkVersions").ChildNodes.Cast<XmlNode>().Where(v => bRelated && PKFolder(Call["configuratorID"], v.InnerText) != null))
                        Add(Add(oRelatedList, "PKBrandDependencies", null), "PKVersion", oPKVersion.InnerText);
                    Add(oReply, Call.Method + "Result", bRelated ? "Success" : "Failed");
                    Add(oReply, "serializedVersionIDList", oRelated.OuterXml);
                    return true;
                case "GetServerZippedPKManifest":
                case "GetServerZippedBrandPKManifest":
                    // The files of the main PK (the PK version's folder) or of a brand's folder in it.
                    string sPKFiles = PKFolder(Call["configuratorID"], Call["pkVersion"]);
                    if (sPKFiles != null && Call["brand"] != null)
                        sPKFiles = Path.Combine(sPKFiles, Path.GetFileName(Call["brand"]));
                    bool bPKFound = sPKFiles != null && Directory.Exists(sPKFiles);
                    Add(oReply, Call.Method + "Result", bPKFound ? "Success" : "Failed");
                    Add(oReply, "serverPKManifest", bPKFound ? PKManifest(sPKFiles) : string.Empty);
                    return true;
                case "GetServerZippedPKPatchManifest":
                    // No PK patches are served here: the patch manifest is not found, and the full files are fetched.
                    Add(oReply, Call.Method + "Result", "Failed");
                    Add(oReply, "serverPKPatchManifest", string.Empty);
                    return true;
                case "GetConfiguratorVersionID":
                    // The record of a configurator version where Configurators.xml holds it at that version and PK version.
                    XmlElement oVersion = Configurator(Call["configuratorID"]);
                    bool bVersion = oVersion != null && oVersion.GetAttribute("Version") == Call["configuratorVersion"] && oVersion.GetAttribute("PKVersion") == Call["pkVersion"];
                    string sVersionPK = bVersion ? PKFolder(Call["configuratorID"], Call["pkVersion"]) : null;
                    Add(oReply, Call.Method + "Result", bVersion ? "Success" : "Failed");
                    Add(oReply, "versionID", bVersion ? oVersion.GetAttribute("VersionID") : Guid.Empty.ToString());
                    Add(oReply, "clientVersion", bVersion ? oVersion.GetAttribute("WorkingPath") : string.Empty);
                    Func<string, string> fValue = a => bVersion && oVersion.HasAttribute(a) ? oVersion.GetAttribute(a) : "0";
                    Add(oReply, "manifestVersion", fValue("ManifestVersion"));
                    Add(oReply, "requiresConfigUpdate", fValue("RequiresConfigUpdate"));
                    Add(oReply, "percentage", fValue("Percentage"));
                    Add(oReply, "resultsInfo", bVersion && oVersion["PKDLLList"] != null ? oVersion["PKDLLList"].InnerXml : string.Empty);
                    Add(oReply, "parentLevel", fValue("ParentLevel"));
                    Add(oReply, "pkDependencies", string.Empty);
                    Add(oReply, "sourceCreatedDate", XmlConvert.ToString(sVersionPK == null ? DateTime.MinValue : Directory.GetCreationTime(sVersionPK), XmlDateTimeSerializationMode.RoundtripKind));
                    return true;
                case "GetFileChunkNZip":
                    // A PK file whole, as its manifest lists it.
                    Add(oReply, "GetFileChunkNZipResult", Convert.ToBase64String(File.ReadAllBytes(DataFile(Call["fileName"]))));
                    return true;
                case "IsAlive":
                    Add(oReply, "IsAliveResult", "true");
                    return true;
                case "AreFilesExist":
                    Add(oReply, "AreFilesExistResult", Call.Parameter("arFiles").ChildNodes.Cast<XmlNode>().All(f => File.Exists(DataFile(f.InnerText))) ? "true" : "false");
                    return true;
                case "GetServerConfigurators":
                    // The configurators of Configurators.xml, eight values each in the order the Autoloader reads them.
                    Add(oReply, Call.Method + "Result", "Success");
                    AddList(oReply, "data", Elements("Configurators.xml", "Configurator").SelectMany(c =>
                        new[] { "ID", "Name", "VersionID", "Version", "WorkingPath", "PKVersion", "SecondaryName", "SecondaryClass" }.Select(c.GetAttribute)));
                    return true;
                case "GetServerConfigurator":
                    // A configurator of Configurators.xml at the places AddNewConfigurator reads: 0 ID, 1 name, 2 assembly, 3 class, 4 last
                    // update check (now), 5 TTL, 6 current version ID, 9 type, 10 order, 13 and 14 secondary names, 15 culture (none: invariant).
                    XmlElement oServerConfigurator = Configurator(Call["configuratorID"]);
                    Add(oReply, Call.Method + "Result", oServerConfigurator == null ? "Failed" : "Success");
                    if (oServerConfigurator != null)
                        AddList(oReply, "data", new[] { "ID", "Name", "AssemblyName", "ClassName", null, "TTL", "VersionID", null, null, "Type", "Order", null, null, "SecondaryName", "SecondaryClass", null }
                            .Select((a, i) => i == 4 ? DateTime.Now.ToString("s", System.Globalization.CultureInfo.InvariantCulture) : a == null ? string.Empty
                                : oServerConfigurator.HasAttribute(a) ? oServerConfigurator.GetAttribute(a) : i == 5 || i == 9 || i == 10 ? "0" : string.Empty));
                    return true;
                case "CheckDatabaseUpdate":
                case "CheckBrandedDatabaseUpdate":
                case "CheckSqlToAccessUpdate":
                    // No database tables are served here: the list of those to update comes back as it was sent, empty.
                    string sList = Call.Method == "CheckSqlToAccessUpdate" ? "tablesStruct" : "missingResults";
                    Add(oReply, Call.Method + "Result", "Success");
                    Add(oReply, sList, Call[sList]);
                    return true;
                case "IsUserInternal":
                    // The manufacturer's own users are its internal ones.
                    XmlElement oInternal = User(Call["userID"]);
                    Add(oReply, "IsUserInternalResult", oInternal == null ? "Failed" : "Success");
                    Add(oReply, "isInternal", oInternal != null && oInternal.GetAttribute("Manufacturer") == "true" ? "true" : "false");
                    return true;
                case "GetReportingDBVersionAndPKVendors":
                    // No reporting database nor PK vendors are served here.
                    Add(oReply, "reportingReturnCode", "Failed");
                    Add(oReply, "reportingVersion", "0");
                    Add(oReply, "vendorReturnCode", "Failed");
                    return true;
                case "InsertAutoloaderServerSideRecords":
                    WriteRemoteLog(Call.Method, Call.Arguments());
                    return true;
                default:
                    return false;
            }
        }

        private IEnumerable<XmlElement> Users()
        {
            return Elements("Users.xml", "User");
        }

        /// <summary>The user the call's userName and password name, null where they are wrong.</summary>
        private XmlElement SignIn(SoapCall Call)
        {
            return Users().FirstOrDefault(u => u.GetAttribute("Name").Equals(Call["userName"], StringComparison.OrdinalIgnoreCase) && u.GetAttribute("Password") == Call["password"]);
        }

        private XmlElement User(string ID)
        {
            return Users().FirstOrDefault(u => SameGuid(u.GetAttribute("ID"), ID));
        }

        private XmlElement Configurator(string ID)
        {
            return Elements("Configurators.xml", "Configurator").FirstOrDefault(c => SameGuid(c.GetAttribute("ID"), ID));
        }

        /// <summary>The folder of a configurator's PK version, null where there is none.</summary>
        private string PKFolder(string ConfiguratorID, string PKVersion)
        {
            XmlElement oConfigurator = Configurator(ConfiguratorID);
            string sFolder = oConfigurator == null ? null : DataFile("\\Braberen\\" + oConfigurator.GetAttribute("WorkingPath") + "\\pk" + int.Parse(PKVersion));
            return sFolder != null && Directory.Exists(sFolder) ? sFolder : null;
        }

        /// <summary>A PK manifest: the files of a folder, each named under Braberen with its size.</summary>
        private string PKManifest(string Folder)
        {
            XmlDocument oManifest = new XmlDocument();
            XmlElement oRoot = (XmlElement)oManifest.AppendChild(oManifest.CreateElement("ZALDETIAManifest"));
            foreach (string sFile in Directory.GetFiles(Folder))
            {
                XmlElement oFile = Add(oRoot, "file", null);
                oFile.SetAttribute("name", sFile.Substring(DataFile("\\Braberen").Length).Replace(Path.DirectorySeparatorChar, '\\'));
                oFile.SetAttribute("filesize", new FileInfo(sFile).Length.ToString());
            }
            return oManifest.OuterXml;
        }

        /// <summary>A file of the data folder by its server name, "\folder\name".</summary>
        private string DataFile(string Name)
        {
            return Path.Combine(m_sDataPath, Name.TrimStart('\\').Replace('\\', Path.DirectorySeparatorChar));
        }

        private static bool SameGuid(string A, string B)
        {
            Guid gA, gB;
            return Guid.TryParse(A, out gA) && Guid.TryParse(B, out gB) && gA == gB;
        }

        private IEnumerable<XmlElement> Applications()
        {
            return Elements("Applications.xml", "Application");
        }

        /// <summary>The children of the data file's root, none where the file is missing.</summary>
        private IEnumerable<XmlElement> Elements(string FileName, string Name)
        {
            string sFile = Path.Combine(m_sDataPath, FileName);
            if (!File.Exists(sFile))
                return new XmlElement[0];
            XmlDocument oDoc = new XmlDocument();
            oDoc.Load(sFile);
            return oDoc.DocumentElement.SelectNodes(Name).Cast<XmlElement>();
        }

        /// <summary>An application's ID: the MD5 of its name.</summary>
        private static Guid ApplicationID(XmlElement Application)
        {
            using (MD5 oMD5 = MD5.Create())
                return new Guid(oMD5.ComputeHash(Encoding.UTF8.GetBytes(Application.GetAttribute("Name"))));
        }

        private string ApplicationFolder(XmlElement Application)
        {
            return Path.Combine(m_sDataPath, Application.GetAttribute("Name"));
        }

        /// <summary>
        /// The applications as the Autoloader's ApplicationList reads them, each with the manifest of
        /// its folder's files: name under the folder, MD5 (hex), size, chunks and compression.
        /// </summary>
        private string ApplicationsXml()
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oApplications = (XmlElement)oDoc.AppendChild(oDoc.CreateElement("Applications"));
            foreach (XmlElement oApplication in Applications())
            {
                bool bZipped = oApplication.GetAttribute("Zipped") == bool.TrueString;
                XmlDocument oManifest = new XmlDocument();
                XmlElement oRoot = (XmlElement)oManifest.AppendChild(oManifest.CreateElement("ZALDETIAManifest"));
                oRoot.SetAttribute("version", "1.0");
                oRoot.SetAttribute("zipped", bZipped.ToString());
                XmlElement oFiles = Add(oRoot, "Files", null);
                string sFolder = ApplicationFolder(oApplication);
                // The PK versions' folders (pk<N>) are no application files: the PK methods serve them.
                foreach (string sFile in (Directory.Exists(sFolder) ? Directory.GetFiles(sFolder, "*", SearchOption.AllDirectories) : new string[0])
                    .Where(f => !f.Substring(sFolder.Length).Split(Path.DirectorySeparatorChar).Any(d => Regex.IsMatch(d, @"^pk\d+$", RegexOptions.IgnoreCase))))
                {
                    long lSize = new FileInfo(sFile).Length;
                    XmlElement oFile = Add(oFiles, "file", null);
                    oFile.SetAttribute("name", sFile.Substring(sFolder.Length).Replace(Path.DirectorySeparatorChar, '\\'));
                    oFile.SetAttribute("version", Hash(sFile));
                    oFile.SetAttribute("filesize", lSize.ToString());
                    oFile.SetAttribute("filechunk", Math.Max(1, (lSize + CHUNK_SIZE - 1) / CHUNK_SIZE).ToString());
                    oFile.SetAttribute("zip", bZipped ? "2" : "0");
                }

                XmlElement oEntry = Add(oApplications, "application", null);
                oEntry.SetAttribute("Version", "1");
                foreach (string[] sField in new[] {
                    new[] { "id", ApplicationID(oApplication).ToString() }, new[] { "name", oApplication.GetAttribute("Name") },
                    new[] { "installname", oApplication.GetAttribute("InstallName") }, new[] { "basepath", "\\" + oApplication.GetAttribute("Name") },
                    new[] { "manifestfile", oManifest.OuterXml }, new[] { "allusers", bool.TrueString } })
                    Add(oEntry, sField[0], null).SetAttribute("Value", sField[1]);
            }
            return oDoc.OuterXml;
        }

        /// <summary>A file's MD5 in hex, as the Autoloader writes a file's version.</summary>
        private static string Hash(string FileName)
        {
            using (MD5 oMD5 = MD5.Create())
                return string.Concat(oMD5.ComputeHash(File.ReadAllBytes(FileName)).Select(b => b.ToString("x2")));
        }

        /// <summary>A child holding one &lt;string&gt; a value, as a string[] parameter.</summary>
        private static void AddList(XmlElement Parent, string Name, IEnumerable<string> Values)
        {
            XmlElement oList = Add(Parent, Name, null);
            foreach (string sValue in Values)
                Add(oList, "string", sValue);
        }

        /// <summary>
        /// Chunk index (from 1) of a file, "\application\name", or of two joined by "|" read as one;
        /// GZip-compressed where the application is Zipped.
        /// </summary>
        private byte[] FileChunk(string FileName, int Index)
        {
            byte[] bData = FileName.Split('|').SelectMany(f => File.ReadAllBytes(DataFile(f))).ToArray();
            int iOffset = (Index - 1) * CHUNK_SIZE;
            byte[] bChunk = new byte[Math.Max(0, Math.Min(CHUNK_SIZE, bData.Length - iOffset))];
            Array.Copy(bData, Math.Min(iOffset, bData.Length), bChunk, 0, bChunk.Length);
            string sApplication = FileName.TrimStart('\\').Split('\\')[0];
            if (!Applications().Any(a => a.GetAttribute("Name") == sApplication && a.GetAttribute("Zipped") == bool.TrueString))
                return bChunk;
            using (MemoryStream oCompressed = new MemoryStream())
            {
                using (GZipStream oZip = new GZipStream(oCompressed, CompressionMode.Compress))
                    oZip.Write(bChunk, 0, bChunk.Length);
                return oCompressed.ToArray();
            }
        }
    }

    /// <summary>A SOAP call (document/literal, wrapped) and the response element its answer fills.</summary>
    internal sealed class SoapCall
    {
        public const string NAMESPACE = "http://tempuri.org/";
        private const string ENVELOPE = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>{0}</soap:Body></soap:Envelope>";

        private readonly XmlElement m_oCall;
        public readonly string Method;
        public readonly string SessionID;
        public readonly XmlElement Response;

        public SoapCall(Stream Request)
        {
            XmlDocument oRequest = new XmlDocument();
            oRequest.Load(Request);
            m_oCall = (XmlElement)oRequest.SelectSingleNode("/*/*[local-name()='Body']/*");
            Method = m_oCall.LocalName;
            XmlNode oSession = oRequest.SelectSingleNode("/*/*[local-name()='Header']/*/*[local-name()='SessionID']");
            SessionID = oSession == null ? null : oSession.InnerText;
            XmlDocument oReply = new XmlDocument();
            Response = (XmlElement)oReply.AppendChild(oReply.CreateElement(Method + "Response", NAMESPACE));
        }

        /// <summary>The text of a parameter, null where the call leaves it out.</summary>
        public string this[string Name]
        {
            get { XmlElement oParameter = m_oCall[Name, NAMESPACE]; return oParameter == null ? null : oParameter.InnerText; }
        }

        /// <summary>The parameter element itself, for the complex types.</summary>
        public XmlElement Parameter(string Name)
        {
            return m_oCall[Name, NAMESPACE];
        }

        /// <summary>The parameters as " name=value" pairs, for the log.</summary>
        public string Arguments()
        {
            return string.Concat(m_oCall.ChildNodes.OfType<XmlElement>().Select(p => " " + p.LocalName + "=" + p.InnerText));
        }

        public string Envelope()
        {
            return string.Format(ENVELOPE, Response.OuterXml);
        }

        public static string Fault(string Message)
        {
            return string.Format(ENVELOPE, "<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" + System.Security.SecurityElement.Escape(Message) + "</faultstring></soap:Fault>");
        }
    }
}
