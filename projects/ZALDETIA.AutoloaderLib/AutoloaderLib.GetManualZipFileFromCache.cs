/*
 * Decides which downloadable items need updating and whether the server-side cache can supply
 * them. Zip files are checked against the cache, with a fallback to a zip described by a ".manual"
 * manifest. Centralized filtering rule files are picked from the remote manifest for each
 * accessible brand. For SQL-to-Access data, a local manifest of current table versions is sent to
 * the data access module, and its reply becomes the list of databases to update. The partial class
 * shares m_oDataAccessModule, m_oCacheRole, RootDirectory and the bErrorEmailSent flag, and each
 * cache check turns the messages returned in an apostrophes list into CacheValidation records in
 * cacheValidationErrors.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Net.Mail;
using System.Threading;
using Xceed.Zip;
using Xceed.Compression;
using System.Text;
using System.Data.SqlClient;
using System.DirectoryServices;
using System.Security.Principal;
using AutoloaderDataAccessManager;
using ZALDETIA.Autoloader;
using ZALDETIA.Autoloader.Shared;
using AutoloaderProcessMBO;
using AuotloaderCommon.BinaryXmlDiff;
using Microsoft.Win32;
using System.Data.SqlServerCe;

using System.Data.OleDb;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib   
    {
        /// <summary>
        /// Returns true when the cache holds valid data for the zip, either at its standard
        /// versioned path or in the matching ".manual" folder. Messages from the standard check
        /// become error records only when both checks fail.
        /// </summary>
        private bool CheckCacheForZipFileUpdate(ZipFileStruct fsFile, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            // The cache path is "\Braberen\<BasePath>\<Version>". For example, BasePath
            // "Images\12" with Version 5 gives "\Braberen\Images\12\5".
            string sServerManifestCacheFilePath = @"\Braberen\" + fsFile.BasePath + "\\" + fsFile.Version;   /* Setting serverside cache file path */

            string sFileName = fsFile.FileName;

            // A size is passed only when DoValidateCacheTotalFileSize returns true; otherwise null
            // goes to IsCacheDataValid, so no total size is given to it for checking.
            long? lFileSizeForValidation = null;
            if (DoValidateCacheTotalFileSize()) lFileSizeForValidation = (long)fsFile.FileSize;

            // Filled by the standard cache check through its ref parameter; these are the only
            // messages this method can record.
            List<string> apostrophes = new List<string>();

            // Only AutoloaderCacheCode.CacheIsValid counts as valid; every other returned code is
            // treated as invalid.
            bool isCacheDataValid = (m_oDataAccessModule.IsCacheDataValid(sServerManifestCacheFilePath, sFileName, fsFile.FileChunk, fsFile.Version.ToString(), lFileSizeForValidation, ref apostrophes) == AutoloaderCacheCode.CacheIsValid);

            if (!isCacheDataValid)
            {
                ZipFileStruct zipFileStruct;
                // Fallback: the manual folder is the standard path plus ".manual", and the file
                // name, chunk and version come from the manual manifest rather than from fsFile.
                // No size and no message list are passed in this second check.
                if (GetManualZipFileFromCache(sServerManifestCacheFilePath, out zipFileStruct))
                {
                    isCacheDataValid = (m_oDataAccessModule.IsCacheDataValid(sServerManifestCacheFilePath + ".manual", zipFileStruct.FileName, zipFileStruct.FileChunk, zipFileStruct.Version.ToString()) == AutoloaderCacheCode.CacheIsValid);
                }
            }

            // If the manual zip validated, the messages gathered by the first check are dropped
            // and nothing is recorded.
            if (!isCacheDataValid && cacheValidationErrors != null && apostrophes.Count > 0)
            {
                foreach (string apostrophe in apostrophes)
                {
                    // One record is fetched and filled for each message, tagged with the zip's
                    // version and, for image paths, its brand.
                    AutoloaderServerSideUpdateRecord updateRecord = cacheValidationErrors.GetUpdateRecord((int)UpdateTypes.CacheValidation);
                    updateRecord.PKVersion = fsFile.Version;

                    string brandID = string.Empty;
                    // The brand ID is the path segment right after the first "Images\", 7
                    // characters long. "Images\12\Sub" gives "12\Sub", which is cut at the next
                    // backslash to "12"; "Images\12" gives "12" directly.
                    if (fsFile.BasePath.Contains(@"Images\"))
                    {
                        brandID = fsFile.BasePath.Substring(fsFile.BasePath.IndexOf(@"Images\") + 7);
                        if (brandID.Contains(@"\")) brandID = brandID.Substring(0, brandID.IndexOf(@"\"));
                        updateRecord.RecordBrandProcessed(brandID);
                    }

                    cacheValidationErrors.RecordUpdateError(updateRecord, apostrophe);
                }
            }

            return isCacheDataValid;
        }

        /// <summary>
        /// Builds the manual manifest path from the standard cache path. "\Braberen\Images\12\5"
        /// becomes "\Braberen\Images\12\5.manual\ManualManifest.xml". The manifest is parsed only
        /// if it was read successfully, because of the short-circuit &amp;&amp;. When either step
        /// fails, false is returned and fsManualFile keeps the default struct assigned before the
        /// try.
        /// </summary>
        public bool GetManualZipFileFromCache(string sStandardCacheFilePath, out ZipFileStruct fsManualFile)
        {
            bool success = false;
            fsManualFile = new ZipFileStruct();
            try
            {
                string sManualManifestCacheFilePath = sStandardCacheFilePath + ".manual\\ManualManifest.xml";
                string sManualManifest;
                success = GetManualImageManifest(sManualManifestCacheFilePath, out sManualManifest) && GetZipFileFromManualManifest(sManualManifest, out fsManualFile);
            }
            catch (Exception ex)
            {
                success = false;
                // Exceptions are logged and end as a false result instead of reaching the caller.
                PostMessageToLogFile("An error occurred while checking the cache for a manual zip file: " + ex.Message, "AutoloaderLib.GetManualZipFileFromCache");
            }

            return success;
        }

        /// <summary>
        /// Reads ZipFile elements anywhere in the manual manifest. The struct is rebuilt for each
        /// element, so only the last ZipFile element's values are returned. Success means at least
        /// one such element was found. A null or empty manifest returns false with a default
        /// struct.
        /// </summary>
        private bool GetZipFileFromManualManifest(string manualZipFileManifest, out ZipFileStruct zipFileStruct)
        {
            bool success = false;
            zipFileStruct = new ZipFileStruct();
            try
            {
                if (!string.IsNullOrEmpty(manualZipFileManifest))
                {
                    // Malformed XML throws here and is caught below, which gives a false result.
                    XDocument xmlDocument = XDocument.Parse(manualZipFileManifest);

                    foreach (XElement elemManualZip in xmlDocument.Descendants("ZipFile"))
                    {
                        zipFileStruct = new ZipFileStruct();
                        // Access defaults to true, so a zip with no brandids attribute, or an
                        // empty one, is open to the current user.
                        zipFileStruct.CurrentUserHasAccessToBrand = true;
                        foreach (XAttribute attrib in elemManualZip.Attributes())
                        {
                            // Attribute names are lower-cased, so matching ignores case. Unknown
                            // attributes are ignored, and missing ones leave the struct's defaults
                            // in place.
                            switch (attrib.Name.ToString().ToLower())
                            {
                                case "filename":
                                    zipFileStruct.FileName = attrib.Value;
                                    break;

                                // Both spellings set Version.
                                case "databaseversion":
                                case "datebaseversion":
                                    // TryParse leaves 0 in the field when the value is not an
                                    // integer; it does not throw.
                                    int.TryParse(attrib.Value, out zipFileStruct.Version);
                                    break;

                                case "path":
                                    zipFileStruct.BasePath = attrib.Value;
                                    break;

                                case "filesize":
                                    int.TryParse(attrib.Value, out zipFileStruct.FileSize);
                                    break;

                                case "filechunk":
                                    int.TryParse(attrib.Value, out zipFileStruct.FileChunk);
                                    break;

                                case "fullrelease":
                                    bool.TryParse(attrib.Value, out zipFileStruct.FullRelease);
                                    break;

                                case "brandids":
                                    if (!string.IsNullOrEmpty(attrib.Value))
                                    {
                                        List<int> brandIds  = new List<int>();
                                        // Entries go through Convert.ToInt32, which accepts
                                        // surrounding spaces such as "1, 2". An empty or
                                        // non-numeric entry, as in "1,,2", throws FormatException.
                                        // That exception is caught below and makes the whole parse
                                        // fail.
                                        string[] brands = attrib.Value.Split(new char[] { ',' });

                                        for (int i = 0; i < brands.Length; i++)
                                        {
                                            string brandId = brands[i];
                                            brandIds.Add(Convert.ToInt32(brandId));
                                        }

                                        if (brandIds.Count > 0)
                                        {
                                            // Once brand IDs are listed, access is granted only if
                                            // the user can reach at least one of them. For "3,7"
                                            // with access to brand 7 only, the result is true.
                                            zipFileStruct.CurrentUserHasAccessToBrand = false;
                                            foreach (var brandId in brandIds)
                                            {
                                                if (HasAccessToBrand(brandId))
                                                {
                                                    zipFileStruct.CurrentUserHasAccessToBrand = true;
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                    break;
                            }
                        }

                        // Set for each ZipFile element handled, so a single element is enough for
                        // success.
                        success = true;
                    }
                }
            }
            catch (Exception ex)
            {
                success = false;
                PostMessageToLogFile("An error occurred trying to parse zip file data from the manual manifest: " + ex.Message, "AutoloaderLib.GetZipFileFromManualManifest");
            }

            return success;
        }

        /// <summary>
        /// Builds the list of centralized filtering rule zips to download from the remote
        /// manifest's CentralizedProductFilterRuleVersionsFiles children. It returns true when the
        /// list is not empty. Each child must carry rulesversion, FileName, Path, filechunk,
        /// filesize and brandid attributes with numeric values where parsed. A missing attribute or
        /// a bad number throws, and that exception is not caught here.
        /// </summary>
        private bool CheckForCentralizedFilteringRulesUpdate(out List<ZipFileStruct> centralizedFilteringRuleFiles,
            string remoteManifest,
            ref bool downloadsAvailable,
            ref string errorMessages,
            ref AutoloaderSectionsThatCanFail failedSections,
            ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            // The out list is assigned before the early return, so callers always receive a list,
            // possibly empty.
            centralizedFilteringRuleFiles = new List<ZipFileStruct>();
            if (string.IsNullOrEmpty(remoteManifest))
            {
                return false;
            }

            XmlDocument oDoc = new XmlDocument();
            // With a null resolver, external DTDs and entities in the manifest are not fetched
            // while loading.
            oDoc.XmlResolver = null;
            oDoc.LoadXml(remoteManifest);

            // The "//" prefix matches a Versioned element at any depth, and only the first such
            // rules node is used.
            XmlNode cpfRules = oDoc.SelectSingleNode("//Versioned/CentralizedProductFilterRuleVersionsFiles");
            if (cpfRules != null)
            {
                foreach (XmlNode cpfRule in cpfRules.ChildNodes)
                {
                    var version = int.Parse(cpfRule.Attributes["rulesversion"].InnerText);
                    var zipFile = new ZipFileStruct();
                    zipFile.FileName = cpfRule.Attributes["FileName"].InnerText;
                    zipFile.BasePath = cpfRule.Attributes["Path"].InnerText;
                    zipFile.FileChunk = int.Parse(cpfRule.Attributes["filechunk"].InnerText);
                    zipFile.FileSize = int.Parse(cpfRule.Attributes["filesize"].InnerText);
                    zipFile.BrandID = int.Parse(cpfRule.Attributes["brandid"].InnerText);

                    // Rule files for brands the user cannot access are only logged and never
                    // added.
                    if (HasAccessToBrand(zipFile.BrandID))
                    {
                        bool needsDownloaded = false;
                        zipFile.Version = version;
                        zipFile.CurrentUserHasAccessToBrand = HasAccessToBrand(zipFile.BrandID);
                        zipFile.AddVersionToBasePath = true;
                        var centralizedFilteringRuleVersionForBrand = GetCentralizedFilteringRuleVersionForBrand(zipFile.BrandID);
                        // Same or older version: download only when the rule XML is missing
                        // locally at RootDirectory\Path\Version\CentralizedFilterRuleXMLFileName,
                        // and SkipRuleUpdate is set then. For example, a local version of 4 with
                        // manifest version 4 and no file means the file is added with
                        // SkipRuleUpdate. Manifest version 5 is always added.
                        if (zipFile.Version <= centralizedFilteringRuleVersionForBrand)
                        {
                            // If the desired xml file is missing then we still need to process it.
                            var filePath = CombinePath(RootDirectory, zipFile.BasePath);
                            filePath = CombinePath(filePath, zipFile.Version.ToString());
                            filePath = CombinePath(filePath, CentralizedFilterRuleXMLFileName);
                            if (!File.Exists(filePath))
                            {
                                needsDownloaded = true;
                                zipFile.SkipRuleUpdate = true;
                            }
                        }
                        // Newer version always needs to process
                        else if (zipFile.Version > centralizedFilteringRuleVersionForBrand)
                        {
                            needsDownloaded = true;
                        }

                        // In cache-only mode, unless CPFRulesSkipCacheOnly is set, a needed file
                        // is added only when the cache holds valid data for it. In any other mode,
                        // every needed file is added.
                        bool updateFromCacheOnly = needsDownloaded && m_oCacheRole == CacheRoles.UpdateFromCacheOnly &&
                                                   !CPFRulesSkipCacheOnly;
                        if (needsDownloaded && (!updateFromCacheOnly || CheckCacheForCentralizedFilteringRulesUpdate(zipFile, ref cacheValidationErrors)))
                        {
                            centralizedFilteringRuleFiles.Add(zipFile);
                        }
                    }
                    else
                    {
                        PostMessageToLogFile(string.Format("Skipping {0} because of inaccessible brand {1}.", zipFile.FileName, zipFile.BrandID), "AutoloaderLib.CheckForCentralizedFilteringRulesUpdate");
                    }
                }
            }
            // Sorts by file name followed by the version padded to six digits, so versions of the
            // same file sort numerically. "rules" v9 gives "rules000009", which comes before v10's
            // "rules000010". The string comparison uses the current culture.
            if (centralizedFilteringRuleFiles.Count > 1)
            {
                centralizedFilteringRuleFiles.Sort(delegate(ZipFileStruct a, ZipFileStruct b)
                {
                    var aName = a.FileName + a.Version.ToString("000000");
                    var bName = b.FileName + b.Version.ToString("000000");
                    return (aName.CompareTo(bName));
                });
            }

            return (centralizedFilteringRuleFiles.Count > 0);
        }

        /// <summary>
        /// Validates one rule zip against its versioned cache path. Unlike the zip check above, it
        /// has no manual fallback, and it records every returned message whether or not the cache
        /// is valid. These records carry no version or brand.
        /// </summary>
        private bool CheckCacheForCentralizedFilteringRulesUpdate(ZipFileStruct zipFile, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            string sServerManifestCacheFilePath = @"\Braberen\" + zipFile.BasePath + "\\" + zipFile.Version;   /* Setting serverside cache file path */

            string sFileName = zipFile.FileName;
            long? lFileSizeForValidation = null;
            // A size is passed only when total-size validation is turned on; otherwise null is
            // sent.
            if (DoValidateCacheTotalFileSize()) lFileSizeForValidation = (long)zipFile.FileSize;
            List<string> apostrophes = new List<string>();
            bool isCacheDataValid = (m_oDataAccessModule.IsCacheDataValid(sServerManifestCacheFilePath, sFileName, zipFile.FileChunk, zipFile.Version.ToString(), lFileSizeForValidation, ref apostrophes) == AutoloaderCacheCode.CacheIsValid);

            if (cacheValidationErrors != null && apostrophes.Count > 0)
            {
                foreach (string apostrophe in apostrophes)
                {
                    AutoloaderServerSideUpdateRecord updateRecord = cacheValidationErrors.GetUpdateRecord((int)UpdateTypes.CacheValidation);
                    cacheValidationErrors.RecordUpdateError(updateRecord, apostrophe);
                }
            }

            if (!isCacheDataValid)
            {
                // An invalid cache is logged and reported as false, so the caller leaves the file
                // out of its list.
                PostMessageToLogFile(string.Format("Skipping {0} because of the data in the cache is not valid.", zipFile.FileName), "AutoloaderLib.CheckCacheForCentralizedFilteringRulesUpdate");
            }

            return isCacheDataValid;
        }

        /// <summary>
        /// Works in two phases. First it builds a local manifest listing each database and table
        /// from the remote manifest with its current local version, and sends it to the data access
        /// module. Then it turns the returned manifest into DBStruct entries and decides, per
        /// database and cache role, whether to add each one. It returns true only when at least one
        /// database was added.
        /// </summary>
        private bool CheckSQLToAccessUpdate(ref List<DBStruct> SqlToAccessDatabases, string remoteManifest, ref bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            // Maps each database name to [databaseinfo1, databaseinfo2] from the remote manifest;
            // the first occurrence of a name wins. Databases in the server's reply are matched
            // back by name to get their passwords.
            Dictionary<string, List<string>> accessPasswordsByDbName = new Dictionary<string, List<string>>();

            if (m_oDataAccessModule == null) InitDataAccessModule();

            bool isUserInternal = false;
            string localManifest = string.Empty;

            StringBuilder localManifestSB = new StringBuilder();
            XmlWriterSettings localManifestSettings = new XmlWriterSettings();
            localManifestSettings.Indent = true;
            localManifestSettings.OmitXmlDeclaration = true;
            // The local manifest is written into localManifestSB under a SqlToAccessTables root.
            // The new Guid call throws FormatException if UserID is not a GUID string.
            XmlWriter localManifestWriter = XmlWriter.Create(localManifestSB, localManifestSettings);
            localManifestWriter.WriteStartElement("SqlToAccessTables");
            isUserInternal = IsUserInternal(new Guid(UserID));
            localManifestWriter.WriteAttributeString("IsInternalUser", isUserInternal.ToString());
            localManifestWriter.WriteAttributeString("UserID", UserID);

            XmlDocument oDoc = new XmlDocument();
            oDoc.XmlResolver = null;
            // With a null or empty remote manifest, or one without a Versioned node, only the bare
            // root element is sent to the server.
            if (remoteManifest != null && remoteManifest.Length > 0)
            {
                oDoc.LoadXml(remoteManifest);
                XmlElement docElement = oDoc.DocumentElement;
                XmlNode wrapperNode = docElement.SelectSingleNode("Versioned");

                if (wrapperNode != null)
                {
                    XmlNode XMLDatabases = wrapperNode.SelectSingleNode("SqlToAccessTables");
                    // An empty or absent SqlToAccessTables node means no updates, and the server
                    // is not called.
                    if (XMLDatabases == null || XMLDatabases.ChildNodes.Count == 0)
                    {
                        //No Updates are available
                        return false;
                    }
                    // These are declared outside the loops, so an element missing one of these
                    // attributes keeps the value read from the previous element.
                    int iVersion = -1;
                    string sName = "";
                    string sShortCode = "";
                    string sID = "";
                    string sFinalDir = "";
                    string sTableName = "";
                    string sDBVersion = "-1";

                    List<Guid> alGUIDs_UserOrVendorClient = null;
                    List<Guid> alGUIDs_ClientGroupings = null;
                    List<Guid> alGUIDs_Clients = null;

                    foreach (XmlNode XMLDatabase in XMLDatabases)
                    {
                        if (XMLDatabase.NodeType == XmlNodeType.Element)
                        {
                            bool skipDatabase = false;
                            bool createDatabaseOnly = false;
                            string databaseInfo1 = string.Empty;
                            string databaseInfo2 = string.Empty;

                            foreach (XmlAttribute xmlAttribute in XMLDatabase.Attributes)
                            {
                                if (xmlAttribute.Name == "name")
                                    sName = xmlAttribute.Value;
                                else if (xmlAttribute.Name == "path")
                                    sShortCode = xmlAttribute.Value;
                                else if (xmlAttribute.Name == "version")
                                    sID = xmlAttribute.Value;
                                else if (xmlAttribute.Name == "skipforinternalusers")
                                {
                                    // A database flagged skipforinternalusers is skipped only for
                                    // internal users. The break stops reading any of its later
                                    // attributes.
                                    if (xmlAttribute.Value.Equals("true", StringComparison.InvariantCultureIgnoreCase) &&
                                        isUserInternal)
                                    {
                                        skipDatabase = true;
                                        break;
                                    }
                                }
                                else if (xmlAttribute.Name == "createdatabaseonly")
                                {
                                    if (xmlAttribute.Value.Equals("true", StringComparison.InvariantCultureIgnoreCase))
                                        createDatabaseOnly = true;
                                }
                                else if (xmlAttribute.Name == "databaseinfo1")
                                    databaseInfo1 = xmlAttribute.Value.ToString();
                                else if (xmlAttribute.Name == "databaseinfo2")
                                    databaseInfo2 = xmlAttribute.Value.ToString();
                            }

                            // The passwords are stored even for databases skipped below.
                            if (!accessPasswordsByDbName.ContainsKey(sName))
                            {
                                accessPasswordsByDbName.Add(sName, new List<string>());
                                accessPasswordsByDbName[sName].Add(databaseInfo1);
                                accessPasswordsByDbName[sName].Add(databaseInfo2);
                            }

                            // The path is appended directly to RootDirectory with no separator
                            // added. An existing file means a create-only database needs nothing.
                            if (createDatabaseOnly && File.Exists(RootDirectory + sShortCode))
                            {
                                skipDatabase = true;
                            }

                            if (!skipDatabase)
                            {
                                localManifestWriter.WriteStartElement("Database");
                                localManifestWriter.WriteAttributeString("name", sName);
                                localManifestWriter.WriteAttributeString("path", sShortCode);
                                localManifestWriter.WriteAttributeString("version", sID);
                                if (!string.IsNullOrEmpty(databaseInfo1))
                                {
                                    localManifestWriter.WriteAttributeString("databaseinfo1", databaseInfo1);
                                }

                                if (!string.IsNullOrEmpty(databaseInfo2))
                                {
                                    localManifestWriter.WriteAttributeString("databaseinfo2", databaseInfo2);
                                }

                                // databaseinfo2 is Base64-decoded and decrypted to open the local
                                // database and read its table versions. Invalid Base64 throws
                                // FormatException.
                                var sDBPassword = !string.IsNullOrEmpty(databaseInfo2) ?
                                    LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(databaseInfo2))
                                    : string.Empty;

                                DBVersions filterTables = GetLocalDBVersionsTable(sName, sShortCode, sDBPassword);

                                // The GUID lists are reset for each database. Each one is loaded
                                // at most once per database, on first use, and reused by later
                                // tables of that database.
                                alGUIDs_ClientGroupings = null;
                                alGUIDs_Clients = null;
                                alGUIDs_UserOrVendorClient = null;

                                foreach (XmlNode XMLTable in XMLDatabase)
                                {
                                    if (XMLTable.NodeType == XmlNodeType.Element)
                                    {
                                        // Reset for each table so that one table's subtabledata
                                        // does not carry over to the next. Any value other than
                                        // the three cases below makes a plain table, and its
                                        // subtabledata is not written.
                                        sFinalDir = "";

                                        foreach (XmlAttribute xmlAttribute in XMLTable.Attributes)
                                        {
                                            if (xmlAttribute.Name == "name")
                                                sTableName = xmlAttribute.Value;
                                            else if (xmlAttribute.Name == "version")
                                                sDBVersion = xmlAttribute.Value;
                                            else if (xmlAttribute.Name == "subtabledata")
                                                sFinalDir = xmlAttribute.Value;
                                        }

                                        SQLToAccessFilterType xmlTableType = SQLToAccessFilterType.None;

                                        switch (sFinalDir)
                                        {
                                            case "UserClients":
                                                xmlTableType = SQLToAccessFilterType.Client;
                                                break;
                                            case "ClientGroupings":
                                                xmlTableType = SQLToAccessFilterType.ClientGrouping;
                                                break;
                                            case "UserOrVendorClient":
                                                xmlTableType = SQLToAccessFilterType.UserOrVendorClient;
                                                break;
                                        }

                                        if (xmlTableType != SQLToAccessFilterType.None)
                                        { // If this is subtable data then we need to enumerate all of the GUIDs.
                                            var filterGuids = new List<Guid>();
                                            if (xmlTableType == SQLToAccessFilterType.Client)
                                            {
                                                if (alGUIDs_Clients == null) alGUIDs_Clients = filterTables.GetAllFiltersInTable(SQLToAccessFilterType.Client);
                                                filterGuids = alGUIDs_Clients;
                                            }
                                            else if (xmlTableType == SQLToAccessFilterType.ClientGrouping)
                                            {
                                                if (alGUIDs_ClientGroupings == null) alGUIDs_ClientGroupings = filterTables.GetAllFiltersInTable(SQLToAccessFilterType.ClientGrouping);
                                                filterGuids = alGUIDs_ClientGroupings;
                                            }
                                            else if (xmlTableType == SQLToAccessFilterType.UserOrVendorClient)
                                            {
                                                if (alGUIDs_UserOrVendorClient == null) alGUIDs_UserOrVendorClient = filterTables.GetAllFiltersInTable(SQLToAccessFilterType.UserOrVendorClient);
                                                filterGuids = alGUIDs_UserOrVendorClient;
                                            }

                                            // One Table element is written per GUID, each with its
                                            // own CurrentVersion from the column named after the
                                            // table plus "_Version". A table "Prices" with two
                                            // client GUIDs yields two elements, both read from
                                            // "Prices_Version". An empty GUID list writes nothing
                                            // for that table.
                                            foreach (Guid filterGuid in filterGuids)
                                            {
                                                localManifestWriter.WriteStartElement("Table");
                                                localManifestWriter.WriteAttributeString("name", sTableName);
                                                localManifestWriter.WriteAttributeString("version", sDBVersion);
                                                localManifestWriter.WriteAttributeString("GUIDRecord", filterGuid.ToString());
                                                localManifestWriter.WriteAttributeString("subtabledata", sFinalDir);

                                                iVersion = filterTables.GetTableVersion(filterGuid, sTableName + "_Version");
                                                localManifestWriter.WriteAttributeString("CurrentVersion", iVersion.ToString());
                                                localManifestWriter.WriteEndElement();
                                            }
                                        }
                                        else
                                        {
                                            localManifestWriter.WriteStartElement("Table");
                                            localManifestWriter.WriteAttributeString("name", sTableName);
                                            localManifestWriter.WriteAttributeString("version", sDBVersion);

                                            // Plain tables look up their version with Guid.Empty.
                                            iVersion = filterTables.GetTableVersion(System.Guid.Empty, sTableName + "_Version");
                                            localManifestWriter.WriteAttributeString("CurrentVersion", iVersion.ToString());
                                            localManifestWriter.WriteEndElement();
                                        }
                                    }
                                }
                                localManifestWriter.WriteEndElement();
                            }
                        }
                    }
                }
            }

            // The root must be closed and the writer flushed and closed before the StringBuilder
            // holds the complete manifest text.
            localManifestWriter.WriteEndElement();
            localManifestWriter.Flush();
            localManifestWriter.Close();
            localManifest = localManifestSB.ToString();

            // The session is checked only after the manifest is built. An invalid session returns
            // false without contacting the server.
            if (!IsSessionIdValid())
            {
                return false;
            }

            // Starts as an empty root, so if the call leaves it unchanged there are no child nodes
            // and no updates. The last argument is true only in the populate-full-cache role.
            string sReturnedManifest = @"<SqlToAccessTables></SqlToAccessTables>";
            AutoloaderReturnCode result = m_oDataAccessModule.CheckSqlToAccessUpdate(ref sReturnedManifest, localManifest, isUserInternal, UpdateServer, SessionID, (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache));

            XmlElement docRetElement = null;
            // The reply is loaded into the same XmlDocument, which replaces the remote manifest's
            // content.
            if (result == AutoloaderReturnCode.Pass && sReturnedManifest.Length > 0)
            {
                oDoc.LoadXml(sReturnedManifest);
                docRetElement = oDoc.DocumentElement;
            }

            if (docRetElement == null || docRetElement.ChildNodes.Count == 0)
            {
                //No Updates are available
                return false;
            }

            // The caller's list is replaced only from this point on. The earlier false returns
            // leave whatever list the caller passed.
            SqlToAccessDatabases = new List<DBStruct>();

            foreach (XmlNode mainNode in docRetElement)
            {

                if (mainNode.NodeType == XmlNodeType.Element) // Note it's the DataBase node
                {
                    DBStruct oDBToUpdate = new DBStruct();
                    oDBToUpdate.alTables = new ArrayList();

                    foreach (XmlAttribute xmlAttribute in mainNode.Attributes)
                    {
                        if (xmlAttribute.Name == "name")
                            oDBToUpdate.DBName = xmlAttribute.Value;
                        else if (xmlAttribute.Name == "path")
                            oDBToUpdate.DBPath = xmlAttribute.Value;
                        else if (xmlAttribute.Name == "version")
                            oDBToUpdate.DBVersion = xmlAttribute.Value;
                        else if (xmlAttribute.Name == "DLNewDB")
                            oDBToUpdate.DownloadNewDB = (xmlAttribute.Value == "1");
                    }

                    // databaseinfo1 becomes Password and databaseinfo2 becomes PasswordAccessKey.
                    // An empty value gives an empty string. Each dictionary entry holds exactly
                    // two items, because both are added together when the entry is created.
                    if (accessPasswordsByDbName.ContainsKey(oDBToUpdate.DBName))
                    {
                        if (accessPasswordsByDbName[oDBToUpdate.DBName].Count >= 1)
                        {
                            var databaseInfo1 = accessPasswordsByDbName[oDBToUpdate.DBName][0];
                            oDBToUpdate.Password = string.IsNullOrEmpty(databaseInfo1) ?
                                string.Empty : LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(databaseInfo1));
                        }

                        if (accessPasswordsByDbName[oDBToUpdate.DBName].Count >= 2)
                        {
                            var databaseInfo2 = accessPasswordsByDbName[oDBToUpdate.DBName][1];
                            oDBToUpdate.PasswordAccessKey = string.IsNullOrEmpty(databaseInfo2) ?
                                string.Empty : LocalDatabaseHelper.DecryptSQLToAccessPassword(Convert.FromBase64String(databaseInfo2));
                        }
                    }

                    foreach (XmlNode SubNode in mainNode.ChildNodes)
                    {
                        if (SubNode.NodeType == XmlNodeType.Element)//Note it's the table node
                        {
                            DBTable oTableToUpdate = new DBTable();

                            foreach (XmlAttribute xmlAttribute in SubNode.Attributes)
                            {
                                if (xmlAttribute.Name == "name")
                                    oTableToUpdate.TableName = xmlAttribute.Value;
                                else if (xmlAttribute.Name == "version")
                                    oTableToUpdate.NewVersion = int.Parse(xmlAttribute.Value);
                                else if (xmlAttribute.Name == "GUIDRecord")
                                    oTableToUpdate.GUID = new Guid(xmlAttribute.Value);
                                else if (xmlAttribute.Name == "CurrentVersion")
                                    oTableToUpdate.CurrentVersion = xmlAttribute.Value;
                                else if (xmlAttribute.Name == "subtabledata")
                                    oTableToUpdate.SubTableData = xmlAttribute.Value;

                            }
                            oDBToUpdate.alTables.Add(oTableToUpdate);
                        }
                    }

                    //Set the update type
                    bool addDatabasToList = false;
                    // Cache-only mode applies only to non-internal users, so internal users in
                    // that role are not limited to the cache.
                    bool updateFromCacheOnly = m_oCacheRole == CacheRoles.UpdateFromCacheOnly && !isUserInternal;
                    // With SkipManifestCacheCheck set, every returned database is added without
                    // any cache check.
                    if (!SkipManifestCacheCheck)
                    {
                        // && binds tighter than ||. The cache is consulted when running from the
                        // service, or for a cache-population database in the populate role, or in
                        // cache-only mode, or when no downloads are available yet.
                        if (RunningFromService || m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache && oDBToUpdate.ForCachePopulation ||
                            updateFromCacheOnly || !DownloadsAvailable)
                        {
                            bool AddIfValidCache = false;
                            // A new or missing database is validated as a whole. Otherwise every
                            // table's incremental updates must each be valid in the cache.
                            if (oDBToUpdate.DownloadNewDB || !oDBToUpdate.ForCachePopulation && !File.Exists(RootDirectory + oDBToUpdate.DBPath))
                            {
                                AddIfValidCache = CheckCacheForSqlToAccessData(oDBToUpdate, isUserInternal, ref cacheValidationErrors);
                            }
                            else
                            {
                                AddIfValidCache = true;
                                foreach (DBTable oTableToUpdate in oDBToUpdate.alTables)
                                {
                                    /*Special handling happens here to deal with user table specific updates*/
                                    SqlToAccessIncrementalUpdateList updateList = new SqlToAccessIncrementalUpdateList();
                                    // A false result from building the row update list makes the
                                    // whole database invalid for the cache.
                                    if (GetListOfXMLRowUpdates(ref updateList, oDBToUpdate.DBName, oTableToUpdate.TableName, isUserInternal, oTableToUpdate.GUID, Convert.ToInt32(oTableToUpdate.CurrentVersion), Convert.ToInt32(oTableToUpdate.NewVersion)))
                                    {
                                        foreach (SqlToAccessIncrementalUpdate update in updateList)
                                        {
                                            List<string> apostrophes = new List<string>();
                                            // The first invalid update stops the checks. Its own
                                            // messages are not recorded, because the break happens
                                            // before the recording step.
                                            if (!CheckCacheForSqlToAccessIncrementalUpdate(oDBToUpdate, oTableToUpdate, isUserInternal, update, ref apostrophes))
                                            {
                                                AddIfValidCache = false;
                                                break;
                                            }

                                            if (cacheValidationErrors != null && apostrophes.Count > 0)
                                            {
                                                foreach (string apostrophe in apostrophes)
                                                {
                                                    AutoloaderServerSideUpdateRecord updateRecord = cacheValidationErrors.GetUpdateRecord((int)UpdateTypes.CacheValidation);
                                                    cacheValidationErrors.RecordUpdateError(updateRecord, apostrophe);
                                                }
                                            }
                                        }

                                        if (!AddIfValidCache)
                                        {
                                            break;
                                        }
                                    }
                                    else
                                    {
                                        AddIfValidCache = false;
                                        break;
                                    }
                                }
                            }
                            if (AddIfValidCache)
                            {
                                // A database with a valid cache is added only outside the service
                                // and outside cache population, so those runs just validate.
                                if (!RunningFromService && !(m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache && oDBToUpdate.ForCachePopulation))
                                {
                                    addDatabasToList = true;
                                }
                            }
                            else if (updateFromCacheOnly)
                            {
                                // In cache-only mode, a database whose cache is invalid is not
                                // added. Instead a "64:<name>" line is appended to ErrorMessages
                                // and the SQL-to-Access section is marked as failed.
                                string sMessage = string.Format("{0}:{1}\n", 64, oDBToUpdate.DBName);
                                ErrorMessages = string.Concat(ErrorMessages, sMessage);

                                FailedSections |= AutoloaderSectionsThatCanFail.SQLToAccessDatabases;
                            }
                            else
                            {
                                // Setting DownloadsAvailable here also changes the condition at
                                // the top of the loop for every later database, which then stops
                                // consulting the cache for the !DownloadsAvailable reason.
                                addDatabasToList = true;
                                DownloadsAvailable = true;
                            }
                        }
                        else
                        {
                            addDatabasToList = true;
                        }
                    }
                    else
                    {
                        addDatabasToList = true;
                    }

                    if (addDatabasToList)
                    {
                        SqlToAccessDatabases.Add(oDBToUpdate);
                    }
                }
            }

            if (SqlToAccessDatabases != null && SqlToAccessDatabases.Count > 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns true without sending when the server, recipient or sender setting is an empty
        /// string, or when an email has already been sent. The flag is set before the attempt, so a
        /// failed send is not retried. A send failure is logged and returns false.
        /// </summary>
        public bool SendFailureEmailIfRequired(string Message)
        {
            bool bResult = false;

            if ((EmailServer == "") || (EmailTo == "") ||(EmailFrom == "") || bErrorEmailSent)
            {
                return true;
            }

            bErrorEmailSent = true;

            try
            {
                using (MailMessage message = new MailMessage())
                {

                message.From = new MailAddress(EmailFrom);

                // Recipients come from the semicolon-separated EmailTo setting. A malformed
                // address throws and ends in the catch below.
                SetToAddresses(EmailTo, message);

                message.IsBodyHtml = false;
                message.Priority = MailPriority.High;

                // The body names the executing assembly's location and the machine name before the
                // caller's message.
                message.Body = "Autoloader failed to update the terminal server located at " + Assembly.GetExecutingAssembly().Location + " on " + Environment.MachineName + " with the follow message: \n\n" + Message;
                // The subject carries the current local time, formatted in the current thread's
                // culture.
                message.Subject = "Autoloader Failure: " + DateTime.Now.ToString(Thread.CurrentThread.CurrentCulture);

                using (SmtpClient sc = new SmtpClient(EmailServer))
                {
                    sc.Send(message);
                }

                bResult = true;
                }
            }
            catch (Exception e)
            {
                oLogUtil.PostMessage("Failed attempt to email autoloader error: " + e.Message + " The message being sent was " + Message, "AutoloaderLib.SendFailureEmail");
                bResult = false;
            }

            return bResult;
        }

        /// <summary>
        /// Reloads the terminal service path settings before checking the email settings. Unlike
        /// the failure email, it does not need EmailTo, because recipients come from sTo. It shares
        /// bErrorEmailSent with SendFailureEmailIfRequired, so once either method has set it, both
        /// return true without sending.
        /// </summary>
        public bool SendMailForThrottling(string sTo, string sMessage)
        {
            ParseTerminalServicePathsConfig();
            bool bResult = false;

            if ((EmailServer == "") || (EmailFrom == "") || bErrorEmailSent)
            {
                return true;
            }

            bErrorEmailSent = true;

            try
            {
                using (MailMessage message = new MailMessage())
                {

                message.From = new MailAddress(EmailFrom);

                SetToAddresses(sTo, message);

                message.IsBodyHtml = false;
                message.Priority = MailPriority.High;

                message.Body = sMessage;
                message.Subject = " Maximum Throttling Count Exceeded : " + DateTime.Now.ToString(Thread.CurrentThread.CurrentCulture);

                using (SmtpClient sc = new SmtpClient(EmailServer))
                {
                    sc.Send(message);
                }
                bResult = true;
                }

            }
            catch (Exception e)
            {
                oLogUtil.PostMessage("Failed attempt to email autoloader error: " + e.Message + " The message being sent was " + sMessage, "AutoloaderLib.SendFailureEmail");
                bResult = false;
            }

            return bResult;

        }

        /// <summary>
        /// Adds each address from a semicolon-separated list to the message's To collection.
        /// </summary>
        private static void SetToAddresses(string to, MailMessage message)
        {
            List<string> listAddresses = GetAddresses(to);

            foreach (string address in listAddresses)
            {
                // MailAddressCollection.Add throws FormatException for a malformed address, and
                // that exception reaches the caller's catch.
                message.To.Add(address);
            }
        }

        private static List<string> GetAddresses(string list)
        {
            List<string> results = new List<string>();

            string address = "";

            string[] argsz = list.Split(new char[] { ';' });

            foreach (string arg in argsz)
            {
                address = arg.Trim();

                if (address.Length > 0)
                {
                    results.Add(address);
                }
            }

            return results;
        }

        /// <summary>
        /// Reports whether the manifest's root element carries a "zipped" attribute, returning true
        /// only then. bZipped is set only in that case. A value that is not "true" or "false" sets
        /// bZipped to false while still returning true. Malformed XML throws from LoadXml and is
        /// not caught here.
        /// </summary>
        private bool CheckIfManifestFilesWereZipped(string sRemoteManifest, ref bool bZipped)
        {
            bool bResult = false;

            if (sRemoteManifest != null && sRemoteManifest.Length > 0)
            {
                XmlDocument oDocCheckZip = new XmlDocument();
                oDocCheckZip.XmlResolver = null;
                oDocCheckZip.LoadXml(sRemoteManifest);

                if (oDocCheckZip.DocumentElement != null && oDocCheckZip.DocumentElement.Attributes != null)
                {
                    XmlNode oZipped = oDocCheckZip.DocumentElement.Attributes.GetNamedItem("zipped");
                    if (oZipped != null)
                    {
                        bool.TryParse(oZipped.Value, out bZipped);
                        bResult = true;
                    }
                }
            }

            return bResult;
        }
    }
}
