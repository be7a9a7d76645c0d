/*
 * Decides whether versioned zip files can be served from a local cache, and which centralized
 * filter rule files need updating. CheckCacheForZipFileUpdate first looks for a manual cache copy
 * described by a ManualManifest.xml beside the standard cache folder, then falls back to the
 * standard folder, and copies any validation messages into the caller's error list.
 * GetManualZipFileFromCache reads that manifest, and GetZipFileFromManualManifest parses it into a
 * ZipFileStruct. CheckForCentralizedFilteringRulesUpdate walks the remote manifest's rule entries
 * and compares each version with the locally known one. In the cache-only role, unless
 * CPFRulesSkipCacheOnly is set, it keeps an entry only when
 * CheckCacheForCentralizedFilteringRulesUpdate finds valid cached data.
 */
namespace ZALDETIA.AutoloaderLib {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using ZALDETIA.Autoloader;
    using ZALDETIA.Autoloader.Shared;
    using System.Linq;
    
 
    #region AutoloaderLib

    public partial class AutoloaderLib {
        
        #region Case 3032 - Cache Update Options
        /// <summary>
        /// Returns true when either the manual cache copy or the standard cache copy validates.
        /// Error messages are passed on only when both checks fail.
        /// </summary>
        private bool CheckCacheForZipFileUpdate(ZipFileStruct fsFile, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors) {

            // The cache path is \Braberen\<BasePath>\<Version>. For example, BasePath "Rules"
            // and version 7 give "\Braberen\Rules\7".
            string sStandardCacheFilePath = @"\Braberen\" + fsFile.BasePath + @"\" + fsFile.Version;
            string sFileName = fsFile.FileName;
            long? nExpectedFileSize = null;

            // When total-size validation is off, null is passed as the expected size instead of
            // the file's size.
            if (DoValidateCacheTotalFileSize()) {
                nExpectedFileSize = fsFile.FileSize;
            }

            List<string> lstValidationErrors = new List<string>();
            
            // Starts false, so the manual-copy check always passes false as its last argument.
            // Only the fallback check uses the value derived from CacheRole.
            bool notCacheOnlyRole = false;
            bool isCacheDataValid = false;
            ZipFileStruct zipStruct;

            // The manual copy is validated against the manifest's own file name, chunk and version
            // rather than fsFile's, and with no expected size.
            if (GetManualZipFileFromCache(sStandardCacheFilePath, out zipStruct)) {
                isCacheDataValid = m_oDataAccessModule.IsCacheDataValid(sStandardCacheFilePath + ".manual", zipStruct.FileName, zipStruct.FileChunk, zipStruct.Version.ToString(), null, ref lstValidationErrors, false, notCacheOnlyRole) == AutoloaderCacheCode.Valid;
            }

            // Runs when there is no usable manual manifest or the manual copy is invalid. Both
            // checks share lstValidationErrors, so messages from the manual check stay in the
            // list.
            if (!isCacheDataValid) {
                notCacheOnlyRole = CacheRole != CacheRoles.UpdateFromCacheOnly;
                isCacheDataValid = m_oDataAccessModule.IsCacheDataValid(sStandardCacheFilePath, sFileName, fsFile.FileChunk, fsFile.Version.ToString(), nExpectedFileSize, ref lstValidationErrors, false, notCacheOnlyRole) == AutoloaderCacheCode.Valid;
            }

            // When the final result is valid, messages gathered during a failed manual check are
            // dropped.
            if (!isCacheDataValid && cacheValidationErrors != null && lstValidationErrors.Count > 0) {
                foreach (string sError in lstValidationErrors) {
                    // A record is fetched for each message, and each message is recorded against
                    // its own fetched record.
                    AutoloaderServerSideUpdateRecord oUpdateRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
                    oUpdateRecord.PKVersion = fsFile.Version;
                    string sProdLit = String.Empty;
                    // Takes the segment after the first "Images\". For example, BasePath
                    // "Images\ABC\Large" gives "ABC\Large" after skipping the 7 characters, and
                    // cutting at the next backslash leaves "ABC".
                    if (fsFile.BasePath.Contains("Images\\")) {
                        sProdLit = fsFile.BasePath.Substring(fsFile.BasePath.IndexOf("Images\\") + 7);
                        if (sProdLit.Contains("\\")) {
                            sProdLit = sProdLit.Substring(0, sProdLit.IndexOf("\\"));
                        }
                        oUpdateRecord.RecordBrandProcessed(sProdLit);
                    }
                    cacheValidationErrors.RecordUpdateError(oUpdateRecord, sError);

                }
            }

            return isCacheDataValid;
        }
        
        /// <summary>
        /// On any exception the error is logged and false is returned, leaving fsManualFile as a
        /// default struct.
        /// </summary>
        public bool GetManualZipFileFromCache(string sStandardCacheFilePath, out ZipFileStruct fsManualFile) {
            
            bool foundValidData = false;
            fsManualFile = new ZipFileStruct();
            
            try {
                // For example, "\Braberen\Rules\7" gives
                // "\Braberen\Rules\7.manual\ManualManifest.xml".
                string sManualManifestCacheFile = sStandardCacheFilePath + ".manual\\ManualManifest.xml";
                string manualManifestData;

                if (GetManualImageManifest(sManualManifestCacheFile, out manualManifestData)) {
                    foundValidData = GetZipFileFromManualManifest(manualManifestData, out fsManualFile);
                } 

            } catch (Exception e) {
                foundValidData = false;                
                PostMessageToLogFile("An error occurred while checking the cache for a manual zip file: " + e.Message, "AutoloaderLib.GetManualZipFileFromCache");
            }      
      
            return foundValidData;
        }
        #endregion //End Case 3032 - Cache Update Options

        /// <summary>
        /// Returns true when the manifest contains at least one ZipFile element. A null or empty
        /// manifest returns false without logging.
        /// </summary>
        private bool GetZipFileFromManualManifest(string manualZipFileManifest, out ZipFileStruct zipFileStruct) {
            bool success = false;
            zipFileStruct = new ZipFileStruct();

            try {
                if (!String.IsNullOrEmpty(manualZipFileManifest)) {
                    System.Xml.Linq.XDocument oNewManifest = System.Xml.Linq.XDocument.Parse(manualZipFileManifest);
                    foreach (System.Xml.Linq.XElement oElem in oNewManifest.Descendants("ZipFile")) {
                        // The struct is rebuilt for every ZipFile element, so only the last
                        // element in document order is returned.
                        zipFileStruct = new ZipFileStruct();
                        // Access defaults to granted, and only a non-empty brandids attribute can
                        // revoke it.
                        zipFileStruct.CurrentUserHasAccessToBrand = true;

                        foreach (System.Xml.Linq.XAttribute oAttribute in oElem.Attributes()) {
                            // Attribute names are matched case-insensitively by lowercasing them
                            // first.
                            string attrib = oAttribute.Name.ToString().ToLower();

                            switch (attrib) {
                                case "filename":
                                    zipFileStruct.FileName = oAttribute.Value;
                                    break;
                                case "databaseversion":
                                // Both spellings of the version attribute are accepted.
                                case "datebaseversion":
                                    // On a parse failure TryParse sets the field to 0, so a
                                    // malformed number yields 0 silently.
                                    Int32.TryParse(oAttribute.Value, out zipFileStruct.Version);
                                    break;
                                case "path":
                                    zipFileStruct.BasePath = oAttribute.Value;
                                    break;
                                case "filesize":
                                    Int32.TryParse(oAttribute.Value, out zipFileStruct.FileSize);
                                    break;
                                case "filechunk":
                                    Int32.TryParse(oAttribute.Value, out zipFileStruct.FileChunk);
                                    break;
                                case "fullrelease":
                                    Boolean.TryParse(oAttribute.Value, out zipFileStruct.FullRelease);
                                    break;
                                case "brandids":
                                    // An empty brandids value leaves access granted.
                                    if (String.IsNullOrEmpty(oAttribute.Value))
                                        break;

                                    List<Int32> brandIds = new List<int>();

                                    foreach (string brand in oAttribute.Value.Split(',')) {
                                        // Any non-numeric entry, including an empty one from
                                        // "3,,4", throws FormatException. It is caught below, and
                                        // the whole parse then returns false.
                                        brandIds.Add(Convert.ToInt32(brand));
                                    }

                                    // Access is granted if the user can reach any listed brand.
                                    // For example, with "5,9" and access only to brand 9, the loop
                                    // finds 9 and sets true.
                                    if (brandIds.Count > 0) {
                                        zipFileStruct.CurrentUserHasAccessToBrand = false;

                                        foreach (Int32 id in brandIds) {
                                            if (HasAccessToBrand(id)) {
                                                zipFileStruct.CurrentUserHasAccessToBrand = true;
                                                break;
                                            }
                                        }                                                                                
                                    }

                                    break;
                                default:
                                    break;
                            }
                        }

                        // Set after each element, so one parsed element is enough for success.
                        success = true;
                    }
                }

            } catch (Exception e) {
                success = false;                
                PostMessageToLogFile("An error occurred trying to parse zip file data from the manual manifest: " + e.Message, "AutoloaderLib.GetZipFileFromManualManifest");
            }

            return success;
        }
 
        #region Centralized Filter Rules

        /// <summary>
        /// Returns true when at least one rule file is selected. Malformed rule entries throw to
        /// the caller, because nothing here catches exceptions.
        /// </summary>
        private bool CheckForCentralizedFilteringRulesUpdate(out List<ZipFileStruct> centralizedFilteringRuleFiles, string remoteManifest,
            ref bool downloadsAvailable, ref string errorMessages, ref AutoloaderSectionsThatCanFail failedSections,
            ref AutoloaderServerSideUpdateRecordList cacheValidationErrors) {
            centralizedFilteringRuleFiles = new List<ZipFileStruct>();
            if (string.IsNullOrEmpty(remoteManifest))
                return false;
            //load up remote manifest to get current versions
            System.Xml.XmlDocument remoteManifestXml = new System.Xml.XmlDocument();
            // With no resolver, external resources referenced by the document are not fetched
            // while it loads.
            remoteManifestXml.XmlResolver = null;
            remoteManifestXml.LoadXml(remoteManifest);
            // If the node is absent, no files are selected and false is returned.
            System.Xml.XmlNode rulesNode = remoteManifestXml.SelectSingleNode("//Versioned/CentralizedProductFilterRuleVersionsFiles");


            if (rulesNode != null) {
                foreach (System.Xml.XmlNode ruleFileNode in rulesNode.ChildNodes) {
                    // Each child needs rulesversion, FileName, Path, filechunk, filesize and
                    // brandid attributes. A missing attribute raises NullReferenceException and a
                    // non-numeric value raises FormatException.
                    int remoteRuleVersion = int.Parse(ruleFileNode.Attributes["rulesversion"].InnerText);
                    ZipFileStruct zipFile = new ZipFileStruct();
                    zipFile.FileName = ruleFileNode.Attributes["FileName"].InnerText;
                    zipFile.BasePath = ruleFileNode.Attributes["Path"].InnerText;
                    zipFile.FileChunk = int.Parse(ruleFileNode.Attributes["filechunk"].InnerText);
                    zipFile.FileSize = int.Parse(ruleFileNode.Attributes["filesize"].InnerText);
                    zipFile.BrandID = int.Parse(ruleFileNode.Attributes["brandid"].InnerText);
                    
                    // Entries for brands the user cannot access are only logged.
                    if (HasAccessToBrand(zipFile.BrandID)) {
                        bool needsUpdate = false;
                        zipFile.Version = remoteRuleVersion;
                        zipFile.CurrentUserHasAccessToBrand = HasAccessToBrand(zipFile.BrandID);
                        zipFile.AddVersionToBasePath = true;
                        // The remote version is compared with the local version for this brand.
                        // For example, with local 5 and remote 6 an update is needed. With remote
                        // 5, an update is needed only if
                        // RootDirectory\BasePath\5\<CentralizedFilterRuleXMLFileName> is missing.
                        // With remote 4 and that file present, the entry is not selected.
                        int max = GetCentralizedFilteringRuleVersionForBrand(zipFile.BrandID);
                        if (zipFile.Version <= max) {
                            string file = CombinePath(RootDirectory, zipFile.BasePath);
                            file = CombinePath(file, zipFile.Version.ToString());
                            file = CombinePath(file, CentralizedFilterRuleXMLFileName);

                            if (!File.Exists(file)) {
                                needsUpdate = true;
                                // Marks the entry so the rule update itself is skipped while its
                                // file is still fetched.
                                zipFile.SkipRuleUpdate = true;
                            }
                        } else if (zipFile.Version > max) {
                            needsUpdate = true;
                        }
                        // When this flag is false the entry is added directly. When it is true,
                        // the entry is added only if its cached copy validates.
                        bool skipRuleUpdtBecauseSetCPFRulesSkipCacheOnlyIsSet = needsUpdate && m_oCacheRole == CacheRoles.UpdateFromCacheOnly && !this.CPFRulesSkipCacheOnly;
                        if (needsUpdate && (!skipRuleUpdtBecauseSetCPFRulesSkipCacheOnlyIsSet || CheckCacheForCentralizedFilteringRulesUpdate(zipFile, ref cacheValidationErrors)))
                            centralizedFilteringRuleFiles.Add(zipFile);
                    } else {
                        PostMessageToLogFile("Skipping " + zipFile.FileName + " because of inaccessible brand " + zipFile.BrandID + ".", "AutoloaderLib.CheckForCentralizedFilteringRulesUpdate");
                    }
                }
            }
            // Sorts by file name followed by a six-digit zero-padded version, so versions of the
            // same name compare in numeric order. For example, "r.zip000009" sorts before
            // "r.zip000010".
            if (centralizedFilteringRuleFiles.Count > 1)
                centralizedFilteringRuleFiles.Sort(delegate(ZipFileStruct a, ZipFileStruct b) {
                    string s1 = a.FileName + a.Version.ToString("000000");
                    string s2 = b.FileName + b.Version.ToString("000000");
                    return s1.CompareTo(s2);
                }
            );

            return centralizedFilteringRuleFiles.Count > 0;
        }

        /// <summary>
        /// Checks only the standard cache folder and passes false as the last argument, with no
        /// manual-manifest fallback.
        /// </summary>
        private bool CheckCacheForCentralizedFilteringRulesUpdate(ZipFileStruct zipFile, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors) {
            string sStandardCacheFilePath = @"\Braberen\" + zipFile.BasePath + @"\" + zipFile.Version;
            string sFileName = zipFile.FileName;
            long? nExpectedFileSize = null;

            if (DoValidateCacheTotalFileSize()) {
                nExpectedFileSize = zipFile.FileSize;
            }
            List<string> lstValidationErrors = new List<string>();
            bool isCacheDataValid = m_oDataAccessModule.IsCacheDataValid(sStandardCacheFilePath, sFileName, zipFile.FileChunk, zipFile.Version.ToString(),nExpectedFileSize, ref lstValidationErrors, false, false) == AutoloaderCacheCode.Valid;
            // Unlike CheckCacheForZipFileUpdate, messages are recorded even when the data is
            // valid, and the records get no version or brand.
            if (cacheValidationErrors != null && lstValidationErrors.Count > 0) {
                foreach (string sError in lstValidationErrors) {
                    AutoloaderServerSideUpdateRecord oUpdateRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
                    cacheValidationErrors.RecordUpdateError(oUpdateRecord, sError);
                }
            }

            if (!isCacheDataValid)
                PostMessageToLogFile("Skipping " + zipFile.FileName + " because of the data in the cache is not valid.", "AutoloaderLib.CheckCacheForCentralizedFilteringRulesUpdate");
            return isCacheDataValid;
        }

        #endregion
    }
    #endregion
}
