/*
 * Decides what the next autoloader run must do and returns that plan as an ASCII XML string. The
 * single method first probes each source of work: a Braberen DB conversion or password change,
 * local schema sets against DBSchemaUpdater.xml, per-language PK vendor client DBs, local versus
 * server configurators, configurator and PK versions, the reporting DB, integration, branded and
 * SqlToAccess databases, zip files, filtering rules and application installs. Each probe sets a
 * flag and often fills a list, and many share DownloadsAvailable, ErrorMessages, FailedSections
 * and cacheValidationErrors through ref, so later probes see what earlier ones changed. The XML is
 * written only when some probe reports work; otherwise an empty string is returned.
 */
using System;
using System.Xml;
using System.IO;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Collections;
using System.Collections.Generic;
using ZALDETIA.Autoloader.Shared;
using Ionic.Zip;


namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Main Autoloader component.
    /// </summary>
    public partial class AutoloaderLib
    {
        #region public functions

        /// <summary>
        /// This creates the manifest, which is an xml doc that says
        /// what the autoloader will do the next time that it runs.
        /// </summary>
        /// <param name="alChanges">The list of all known outside-the-db changes
        /// that need to be processed the next time the autoloader runs.</param>
        /// <param name="skipAutoloaderUpdater">If true, skip the autoloaderupdater.exe file in the manifest.</param>
        /// <param name="skipPKUpdate">If this is true, then the 
        /// autoloader will not check PK versions during
        /// its read of the server.</param>
        /// <param name="oAutoloaderLib">The current autoloader lib.</param>
        /// <param name="DownloadsAvailable">If true, then the autoloader should tell
        /// the acl to download the manifest and decide which items to 
        /// download.  If false, the autoloader will download the items
        /// automatically, if any exist.</param>
        /// <param name="ErrorMessages">Any error messages will be placed here,
        /// it will contain the error numbers in this format:
        /// //"14:pk45\n13:pk48\n 13:v36"</param>
        /// <param name="FailedSections">Logs which components of the Autoloader
        /// failed</param>
        /// <param name="cacheValidationErrors">A list of file names and versions that didn't exist in the cache.</param>
        /// <param name="obtainBraberenPasswordRecords">A list of records to run through ObtainBraberenPassword</param>
        /// <returns></returns>
        public string CreateAutoloaderManifest(string remoteBraberenManifest,
            ArrayList alChanges, bool skipAutoloaderUpdater, bool skipPKUpdate,
            AutoloaderLib oAutoloaderLib, ref bool DownloadsAvailable, ref string ErrorMessages, ref AutoloaderSectionsThatCanFail FailedSections, 
            ref AutoloaderServerSideUpdateRecordList cacheValidationErrors, ref AutoloaderServerSideUpdateRecordList obtainBraberenPasswordRecords)
        {
            // Each flag below feeds the single test that decides whether a manifest is written at
            // all, and also sets the open or closed status of its own section in the XML.
            bool bDBUpdate = false;      //any non-PK SQL database needs updating?
            bool bReportingDBUpdate = false; //reporting db needs updating?
            bool bPKUpdate = false;      //PK to update?
            bool bConfiguratorUpdate = false; //configurator needs updating?
            bool bZipFileUpdate = false; //zip file needs updated?
            bool bBrandedDBUpdate = false;
            bool dbSchemaUpdateRequired = false;
            bool bCFRUpdate = false;

            bool bRatesTablesUpdate = false;
            bool bOpenActivitiesUpdate = false;
            bool aManifestFileWasZipped = false;
            bool bSchemaCentralizedErrorDbUpdate = false;
            bool bBraberenDBPasswordChange = false;

            // The current versions stay 0 unless GetMostRecentConfiguratorPKInformation succeeds,
            // so a failed lookup writes currentversion="0" in the Configurator and
            // ProductKnowledge elements.
            int iNewConfiguratorVersion = 0;
            int iUserBrandAssignmentVersion = 0;
            int currentConfiguratorVer = 0;
            int currentPKVer = 0;
            int iReportingDbCurrVersion = 0;

            // Filled by GetMostRecentConfiguratorPKInformation and then handed on unchanged to
            // IsPKExist and CheckCacheForPkDataNew.
            string sDelimeter = "";
            VersionsSetList vslDbSchemaHighestVersionList = null;
            bool bBraberenDBValid = false;
            // Also stays -1 when running from the service, where the configurator diff is skipped
            // and the BraberenDB element that would show it is not written.
            int iSetZeroVersion = -1;
            int langCounter = 0;
            // Holds one VersionsSetList per entry of LanguageLocations, index for index, so the
            // writer can pair alPkArray[i] with LanguageLocations[i] as the backendname.
            VersionsSetList[] alPkArray = null;

            // Local and server configurators are matched by ConfiguratorID; bConfigArray holds
            // ConfiguratorStruct results, not booleans, and gets only entries whose action is not
            // None.
            ArrayList alLocalConfigurators = new ArrayList();
            ArrayList alServerConfigurators = new ArrayList();
            ArrayList bConfigArray = new ArrayList();

            // The password check runs only when no conversion is pending, and its flag starts
            // false, so at most one of the two flags can be true and at most one of
            // ConvertBraberenDB and ChangeBraberenDBPassword is written as open.
            bSchemaCentralizedErrorDbUpdate = CheckForBraberenDBConversion();
            if (bSchemaCentralizedErrorDbUpdate == false)
            {
                bBraberenDBPasswordChange = CheckForBraberenDBPasswordChanged();
            }

            bool reportingSqliteUpdateAvailable;
            int ReportingDBNewVersion;
            bool pkSqliteUpdateAvailable;
            string[] LanguageLocations;

            // Its four outputs are used later: the reporting flag gates
            // CheckForReportingDatabaseUpdate, the new reporting version goes into ReportingDB,
            // and the PK flag and LanguageLocations drive the vendor client DB loop.
            GetMostRecentReportingDBVersionAndPKVendors(out reportingSqliteUpdateAvailable,
                out ReportingDBNewVersion, out pkSqliteUpdateAvailable, out LanguageLocations);

            // Local inspection (schema sets, vendor client DBs and the configurator diff) happens
            // only outside the service, and the matching BraberenDB, PKVendorClientDBs and
            // Configurators elements are also written only outside it.
            if (!RunningFromService)
            {
                //Run some dbschemaupdater code
                VersionsSetList HighestVersionList = ReadHighestVersionFromDBSchemaUpdaterXML(out bBraberenDBValid,
                    RootDirectory +
                    "\\DBSchemaUpdater.xml");
                // -1 marks that set 0 was not seen. It stays -1 when bBraberenDBValid is false
                // or no set 0 is returned. It is then passed to GetLocalConfigurators and written
                // as setzeroversion.
                iSetZeroVersion = -1;
                // The highest versions read from the XML file are compared against the local
                // database at DatabaseLocation; the result keeps both numbers for each set.
                if (bBraberenDBValid == true)
                {
                    vslDbSchemaHighestVersionList = GetLocalBraberenDatabaseSchemaVersions(
                        HighestVersionList, DatabaseLocation);

                    if (vslDbSchemaHighestVersionList != null)
                    {
                        //Go through each item and handle it
                        foreach (VersionsSet currentSet in vslDbSchemaHighestVersionList)
                        {

                            // Set zero is recorded whether or not it is out of date, so
                            // setzeroversion always carries the local version once set 0 is
                            // returned.
                            if (currentSet.SetNumber == 0)
                            {
                                iSetZeroVersion = currentSet.LocalCurrentVersion;
                            }

                            // A single out-of-date set opens the whole schema section; the per-set
                            // details are written later by scanning this same list again.
                            if (currentSet.IsLocalOutOfDate)
                            {
                                oLogUtil.PostMessage("Braberen DB schema update detected for set " + currentSet.SetNumber + ". " +
                                    "Highest version: " + currentSet.HighestCurrentVersion +
                                    ", local version was " + currentSet.LocalCurrentVersion,
                                    "AutoloaderLib.CreateAutoloaderManifest");
                                dbSchemaUpdateRequired = true;
                            }
                        }
                    }

                    // Vendor client DBs are examined only when a SQLite PK update is available and
                    // the Braberen DB is valid. Otherwise alPkArray stays null.
                    if (pkSqliteUpdateAvailable == true)
                    {
                        // With an empty LanguageLocations the array has length 0, no vendor DB is
                        // examined, and the vendor section stays unwritten unless
                        // bOpenActivitiesUpdate was set elsewhere.
                        alPkArray = new VersionsSetList[LanguageLocations.Length];
                        for (langCounter = 0; langCounter < LanguageLocations.Length; langCounter++)
                        {
                            // The location depends on the data provider type as well as the
                            // language entry, so each language has its own vendor client DB.
                            string pkVendorClientLocation = GetPKVendorClientDBLocation(m_eDataProviderType, LanguageLocations[langCounter]);

                            // This call comes before the version read, so the versions read next
                            // reflect whatever it did to the vendor DB. Records it adds go into
                            // the caller's obtainBraberenPasswordRecords through the ref.
                            CheckAndReCreateVenderDB(pkVendorClientLocation, HighestVersionList, oAutoloaderLib, ref obtainBraberenPasswordRecords);

                            // The vendor DB is compared against the same HighestVersionList used
                            // for the main Braberen DB.
                            alPkArray[langCounter] = GetLocalBraberenDatabaseSchemaVersions(
                            HighestVersionList, pkVendorClientLocation, null);
                            //Go through each item and handle it
                            foreach (VersionsSet currentSet in alPkArray[langCounter])
                            {
                                // An out-of-date set opens the vendor section; otherwise a pending
                                // conversion, password change or any outside change opens it too.
                                // Both paths need at least one set in the list, so an empty list
                                // leaves the flag as it was.
                                if (currentSet.IsLocalOutOfDate)
                                {
                                    oLogUtil.PostMessage(LanguageLocations[langCounter] + " PK Vendor client mdb update detected for set " + currentSet.SetNumber + ". " +
                                        "Highest version: " + currentSet.HighestCurrentVersion +
                                        ", local version was " + currentSet.LocalCurrentVersion,
                                        "AutoloaderLib.CreateAutoloaderManifest");
                                    bOpenActivitiesUpdate = true;
                                }
                                else if (bSchemaCentralizedErrorDbUpdate ||
                                        bBraberenDBPasswordChange ||
                                        alChanges.Count > 0)
                                {
                                    bOpenActivitiesUpdate = true;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // When bBraberenDBValid is false, the schema section is forced open. No
                    // sets are listed, since vslDbSchemaHighestVersionList stays null.
                    dbSchemaUpdateRequired = true;
                }

                //Are we skipping the pk update?
                if (skipPKUpdate == false)
                {
                    // Both lookups must succeed; because of short-circuiting, the server is not
                    // asked when the local read fails, and no configurator actions are produced
                    // then. UserID must parse as a Guid or the constructor throws.
                    if (GetLocalConfigurators(alLocalConfigurators, iSetZeroVersion) &&
                        GetServerConfigurators(alServerConfigurators, new System.Guid(UserID)))
                    {
                        //Go through all the local configurators
                        //and get the server's response
                        //If the server hasn't specified anything out of the ordinary,
                        //then do not send anything back to the client
                        for (int ConfigLoop = 0;
                            ConfigLoop < alServerConfigurators.Count;
                            ConfigLoop++)
                        {
                            // The loop is driven by the server list, so a configurator that exists
                            // only locally produces no entry at all.
                            bool bFoundConfigurator = false;
                            ConfiguratorStruct csCurConfigServer = (ConfiguratorStruct)alServerConfigurators[ConfigLoop];
                            for (int LocalConfigLoop = 0;
                                LocalConfigLoop < alLocalConfigurators.Count;
                                LocalConfigLoop++)
                            {
                                ConfiguratorStruct csCurConfigLocal = (ConfiguratorStruct)alLocalConfigurators[LocalConfigLoop];
                                // The first local match by ID is used; the break at the end of
                                // this block stops the search so duplicates further down the local
                                // list are ignored.
                                if (csCurConfigLocal.ConfiguratorID == csCurConfigServer.ConfiguratorID)
                                {
                                    bFoundConfigurator = true;
                                    ConfiguratorStruct csConfigReturn = new ConfiguratorStruct();

                                    // Name differences are compared after trimming and win over
                                    // version differences: an entry is Edit even when its versions
                                    // also differ. Example: local "Alpha " and server "Alpha" trim
                                    // to the same text and fall through to the version test.
                                    if (csCurConfigLocal.ConfiguratorName.Trim() != csCurConfigServer.ConfiguratorName.Trim() ||
                                        csCurConfigLocal.SecondaryConfiguratorName.Trim() != csCurConfigServer.SecondaryConfiguratorName.Trim() ||
                                        csCurConfigLocal.SecondaryClassName.Trim() != csCurConfigServer.SecondaryClassName.Trim())
                                    {
                                        csConfigReturn.Action = ConfiguratorAction.Edit;
                                    }
                                    else
                                    {
                                        // Example: local ConfiguratorVersion 3 against server new
                                        // version 4 gives UpdateVersion; versions 4 and 4 with PK
                                        // versions 10 and 10 give None, and that entry is dropped
                                        // below.
                                        if (csCurConfigLocal.ConfiguratorVersion < csCurConfigServer.ConfiguratorNewVersion ||
                                            csCurConfigLocal.PKVersion < csCurConfigServer.PKNewVersion)
                                            csConfigReturn.Action = ConfiguratorAction.UpdateVersion;
                                        else
                                            csConfigReturn.Action = ConfiguratorAction.None;
                                    }
                                    // The result takes identity, names, path and new versions from
                                    // the server but current versions from the local copy, so the
                                    // writer can compare the two for each Version and PKVersion
                                    // status.
                                    csConfigReturn.ConfiguratorID = csCurConfigServer.ConfiguratorID;
                                    csConfigReturn.ConfiguratorName = csCurConfigServer.ConfiguratorName;
                                    csConfigReturn.ConfiguratorVersion = csCurConfigLocal.ConfiguratorVersion;
                                    csConfigReturn.ConfiguratorNewVersion = csCurConfigServer.ConfiguratorNewVersion;
                                    csConfigReturn.ConfiguratorVersionID = csCurConfigServer.ConfiguratorVersionID;
                                    csConfigReturn.PKVersion = csCurConfigLocal.PKVersion;
                                    csConfigReturn.PKNewVersion = csCurConfigServer.PKNewVersion;
                                    csConfigReturn.WorkingPath = csCurConfigServer.WorkingPath;
                                    csConfigReturn.SecondaryConfiguratorName = csCurConfigServer.SecondaryConfiguratorName;
                                    csConfigReturn.SecondaryClassName = csCurConfigServer.SecondaryClassName;
                                    // Entries with action None are not kept, so bConfigArray.Count
                                    // alone tells whether any configurator needs work.
                                    if (csConfigReturn.Action != ConfiguratorAction.None)
                                    {
                                        //Bother with it only if we need to
                                        bConfigArray.Add(csConfigReturn);
                                    }
                                    break;
                                }
                            }
                            if (bFoundConfigurator == false)
                            {
                                // A server configurator with no local match becomes New with both
                                // current versions 0, so its Version and PKVersion elements are
                                // open whenever the server's new versions are above 0.
                                ConfiguratorStruct csConfigReturn = new ConfiguratorStruct();
                                csConfigReturn.Action = ConfiguratorAction.New;
                                csConfigReturn.ConfiguratorID = csCurConfigServer.ConfiguratorID;
                                csConfigReturn.ConfiguratorName = csCurConfigServer.ConfiguratorName;
                                csConfigReturn.ConfiguratorVersion = 0;
                                csConfigReturn.ConfiguratorVersionID = csCurConfigServer.ConfiguratorVersionID;
                                csConfigReturn.ConfiguratorNewVersion = csCurConfigServer.ConfiguratorNewVersion;
                                csConfigReturn.PKVersion = 0;
                                csConfigReturn.PKNewVersion = csCurConfigServer.PKNewVersion;
                                csConfigReturn.WorkingPath = csCurConfigServer.WorkingPath;
                                csConfigReturn.SecondaryConfiguratorName = csCurConfigServer.SecondaryConfiguratorName;
                                csConfigReturn.SecondaryClassName = csCurConfigServer.SecondaryClassName;
                                bConfigArray.Add(csConfigReturn);
                            }
                        }
                    }
                }
            }


            //Get the current user assignments and determine if it has changed
            m_bUserHasAccessToAllBrands = false;
            // Both members are cleared before the lookup so that a failed call writes no brands
            // from an earlier run; the ProductKnowledge writer reads them later.
            m_iUserBrands = null;

            // This block runs in the service too; only the configurator update itself is limited
            // to non-service runs.
            if (GetMostRecentConfiguratorPKInformation(ref iNewConfiguratorVersion, ref sDelimeter, ref iUserBrandAssignmentVersion,
            ref m_bUserHasAccessToAllBrands, ref m_iUserBrands, ConfiguratorID, new System.Guid(UserID)))
            {
                currentConfiguratorVer = GetCurrentConfiguratorVer();
                currentPKVer = GetCurrentPKVer();
                // From the service a newer configurator is only logged as nothing; the flag never
                // opens there.
                if (currentConfiguratorVer < iNewConfiguratorVersion && RunningFromService == false)
                {
                    oLogUtil.PostMessage("New configurator detected; new version: " +
                    iNewConfiguratorVersion.ToString() + ", old version: " +
                    currentConfiguratorVer.ToString(), "AutoloaderLib.CreateAutoloaderManifest");
                    bConfiguratorUpdate = true;
                }
                //Are we skipping the pk update?
                if (skipPKUpdate == false)
                {
                    BrandVersionList brandVersionList = null;
                    // Example with iUserBrandAssignmentVersion 8: a current PK version of 7 gives
                    // true; 8 gives true only when IsPKExist returns false for the local brand
                    // versions; 9 gives false. IsPKExist is called only in the equal case.
                    bool bNewPKAvailable = currentPKVer < iUserBrandAssignmentVersion ||
                        (currentPKVer == iUserBrandAssignmentVersion &&
                          IsPKExist(sDelimeter, iUserBrandAssignmentVersion,
                            GetLocalBrandVersions(GetConfiguratorType(ConfiguratorID), iUserBrandAssignmentVersion),
                            out brandVersionList, null) == false);
                    // The full-cache role always checks the cache. Any other role checks only when
                    // a new PK exists, the manifest cache check is not skipped, and the run is the
                    // service, downloads are not yet offered, or the role is cache-only.
                    bool bCheckCache = m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache ||
                        (bNewPKAvailable && !SkipManifestCacheCheck &&
                          (RunningFromService || !DownloadsAvailable || m_oCacheRole == CacheRoles.UpdateFromCacheOnly));
                    // Reset here so only the branches below can open the PK section.
                    bPKUpdate = false;
                    if (bCheckCache)
                    {
                        // A false result drives three independent branches: outside the service a
                        // new PK turns DownloadsAvailable on; the full-cache role, or the service
                        // with a new PK, opens the PK section; the cache-only role with a new PK
                        // records an error.
                        if (!CheckCacheForPkDataNew(iUserBrandAssignmentVersion, iNewConfiguratorVersion, sDelimeter, new System.Guid(UserID),
                            m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache, -1, ref cacheValidationErrors))
                        {
                            if (!RunningFromService && bNewPKAvailable)
                            {
                                DownloadsAvailable = true;
                            }
                            if (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache || (RunningFromService && bNewPKAvailable))
                            {
                                bPKUpdate = true;
                            }
                            if (m_oCacheRole == CacheRoles.UpdateFromCacheOnly && bNewPKAvailable)
                            {
                                // Appends rather than replaces, keeping earlier messages. Example:
                                // version 52 appends "4:pk52" and a newline, in the number:item
                                // form the caller expects.
                                ErrorMessages = ErrorMessages + 4.ToString() + ":pk" + iUserBrandAssignmentVersion.ToString() + "\n";
                                // Bitwise OR keeps any sections already marked as failed by the
                                // caller or by earlier probes.
                                FailedSections |= AutoloaderSectionsThatCanFail.PKFiles;
                            }
                        }
                    }
                    // Outside the service a new PK always opens the section, whatever the cache
                    // check found; in the service it opens only through the cache branch above.
                    if (!RunningFromService && bNewPKAvailable)
                    {
                        bPKUpdate = true;
                    }
                }
            }

            // When no SQLite reporting update is available the probe is not called,
            // iReportingDbCurrVersion stays 0 and ReportingDB is written closed.
            if (reportingSqliteUpdateAvailable)
            {
                bReportingDBUpdate = CheckForReportingDatabaseUpdate(ReportingDBNewVersion, ref iReportingDbCurrVersion,
                ref DownloadsAvailable,
                ref ErrorMessages, ref FailedSections, ref cacheValidationErrors);
            }

            List<DBStruct> downloadTOCTables = null;
            // The first call passes false and, for the full-cache role, a second call passes true;
            // the results are OR-combined and both calls share downloadTOCTables by ref, so the
            // writer sees whatever the second call leaves there.
            bDBUpdate = CheckDatabaseUpdate(ref downloadTOCTables, remoteBraberenManifest, ref DownloadsAvailable,
                ref ErrorMessages, ref FailedSections, false, ref cacheValidationErrors);
            if (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache)
            {
                bDBUpdate |= CheckDatabaseUpdate(ref downloadTOCTables, remoteBraberenManifest, ref DownloadsAvailable,
                    ref ErrorMessages, ref FailedSections, true, ref cacheValidationErrors);
            }

            List<DBStruct> downloadBrandedTOCTables = null;
            // Same two-pass pattern as the integration databases, with its own list and flag for
            // the BrandedDatabases section.
            bBrandedDBUpdate = CheckBrandedDatabaseUpdate(ref downloadBrandedTOCTables, remoteBraberenManifest, ref DownloadsAvailable,
                ref ErrorMessages, ref FailedSections, false, ref cacheValidationErrors);
            if (m_oCacheRole == CacheRoles.UpdateFromServerAndPopulateFullCache)
            {
                bBrandedDBUpdate |= CheckBrandedDatabaseUpdate(ref downloadBrandedTOCTables, remoteBraberenManifest, ref DownloadsAvailable,
                    ref ErrorMessages, ref FailedSections, true, ref cacheValidationErrors);
            }

            List<DBStruct> downloadTOCTablesForSqlToAccess = null;
            // Only one pass is made here; the returned flag is the SqlToAccess status and also
            // counts towards writing the manifest.
            bool rebuildAllSqlToAccessTables = CheckSQLToAccessUpdate(ref downloadTOCTablesForSqlToAccess, remoteBraberenManifest, ref DownloadsAvailable,
                ref ErrorMessages, ref FailedSections, ref cacheValidationErrors);

            List<ZipFileStruct> zipFileArray = null;
            // The ZipFiles writer enumerates this list without a null check, so
            // CheckForZipFileUpdate has to leave it non-null whenever a manifest gets written.
            bZipFileUpdate = CheckForZipFileUpdate(ref zipFileArray, remoteBraberenManifest,
                ref DownloadsAvailable, ref ErrorMessages, ref FailedSections, ref cacheValidationErrors);

            List<ZipFileStruct> cfrUpdateFiles;
            // The writer checks this list for both null and empty before writing its element.
            bCFRUpdate = CheckForCentralizedFilteringRulesUpdate(out cfrUpdateFiles, remoteBraberenManifest,
                ref DownloadsAvailable, ref ErrorMessages, ref FailedSections, ref cacheValidationErrors);

            bool bApplicationInstallsUpdate = false;
            ApplicationInstalls appInstalls = null;
            // Installs are examined only outside the service; from the service appInstalls stays
            // null and Installs is written closed and empty.
            if (!RunningFromService)
            {
                bApplicationInstallsUpdate = CheckApplicationInstalls(ref appInstalls);
            }

            XmlTextWriter xmlWriter;
            MemoryStream memoryStream;

            string retDoc = "";
            // Any one flag or non-empty list is enough. alChanges.Count > 0 alone triggers a
            // manifest even when every change is an autoloader file that ends up outside the Files
            // element.
            if (alChanges.Count > 0 || bDBUpdate || rebuildAllSqlToAccessTables || bConfiguratorUpdate || bPKUpdate || dbSchemaUpdateRequired || bReportingDBUpdate
                || bConfigArray.Count > 0 || bRatesTablesUpdate || bZipFileUpdate || bBrandedDBUpdate || bApplicationInstallsUpdate
                || bOpenActivitiesUpdate || bSchemaCentralizedErrorDbUpdate || bBraberenDBPasswordChange
                || bCFRUpdate)
            {
                memoryStream = new MemoryStream();
                // No XML declaration is written because WriteStartDocument is never called; the
                // output starts directly with the root element.
                xmlWriter = new XmlTextWriter(memoryStream, System.Text.Encoding.ASCII);

                xmlWriter.Formatting = Formatting.Indented;

                xmlWriter.WriteStartElement("AutoloaderManifest");
                // bool.ToString yields "False" here, with a capital letter, unlike the literal
                // "true"/"false" values written for some attributes further down.
                xmlWriter.WriteElementString("SkipAutoloaderNextLogin", false.ToString());
                // Written in local time using the current culture's date format.
                xmlWriter.WriteElementString("DateCreated", System.DateTime.Now.ToString());
                xmlWriter.WriteElementString("RootDirectory", RootDirectory);
                xmlWriter.WriteElementString("UpdateServer", UpdateServer);
                xmlWriter.WriteElementString("ConfiguratorID", ConfiguratorID.ToString());


                // The element is written only when backup creation is enabled, so its value is
                // always "true" whenever it appears.
                if (m_bIsBackupCreateEnabled)
                {
                    xmlWriter.WriteStartElement("CreateClientBackup");
                    xmlWriter.WriteValue(m_bIsBackupCreateEnabled ? "true" : "false");
                    xmlWriter.WriteEndElement();
                }

                /* Configurator */
                xmlWriter.WriteStartElement("Configurator");
                // newversion is the latest configurator version reported for this ConfiguratorID;
                // status opens only for a newer version outside the service.
                xmlWriter.WriteAttributeString("newversion", iNewConfiguratorVersion.ToString());
                xmlWriter.WriteAttributeString("currentversion", currentConfiguratorVer.ToString());
                if (bConfiguratorUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");
                xmlWriter.WriteEndElement();

                /* Product Knowledge */
                xmlWriter.WriteStartElement("ProductKnowledge");
                // The PK newversion is the user's brand assignment version, the same number
                // compared against the current PK version when bNewPKAvailable was computed.
                xmlWriter.WriteAttributeString("newversion", iUserBrandAssignmentVersion.ToString());
                xmlWriter.WriteAttributeString("currentversion", currentPKVer.ToString());
                xmlWriter.WriteAttributeString("UserHasAccessToAllBrands", m_bUserHasAccessToAllBrands.ToString());
                if (bPKUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");

                // A null list from a failed lookup, or an empty one, omits the UserBrands child
                // entirely.
                if (m_iUserBrands != null && m_iUserBrands.Length > 0)
                {
                    xmlWriter.WriteStartElement("UserBrands");
                    foreach (int iBrandID in m_iUserBrands)
                    {
                        xmlWriter.WriteStartElement("UserBrand");
                        xmlWriter.WriteAttributeString("ID", iBrandID.ToString());
                        xmlWriter.WriteEndElement();
                    }
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();

                /* Braberen DB validity checks */
                if (RunningFromService == false)
                {
                    // For an invalid Braberen DB this writes status open, isvalid False,
                    // setzeroversion -1 and no set children. Only out-of-date sets are listed.
                    xmlWriter.WriteStartElement("BraberenDB");
                    xmlWriter.WriteAttributeString("status", (dbSchemaUpdateRequired ? "open" : "closed"));
                    xmlWriter.WriteAttributeString("isvalid", bBraberenDBValid.ToString());
                    xmlWriter.WriteAttributeString("setzeroversion", iSetZeroVersion.ToString());
                    if (vslDbSchemaHighestVersionList != null)
                    {
                        foreach (VersionsSet currentSet in vslDbSchemaHighestVersionList)
                        {
                            if (currentSet.IsLocalOutOfDate)
                            {
                                xmlWriter.WriteStartElement("set");
                                xmlWriter.WriteAttributeString("number", currentSet.SetNumber.ToString());
                                xmlWriter.WriteAttributeString("localversion",
                                    currentSet.LocalCurrentVersion.ToString());
                                xmlWriter.WriteAttributeString("highversion",
                                    currentSet.HighestCurrentVersion.ToString());
                                xmlWriter.WriteEndElement();
                            }
                        }
                    }
                    xmlWriter.WriteEndElement();
                }

                /* Child client DB checks */
                if (RunningFromService == false)
                {
                    // When bOpenActivitiesUpdate is true, alPkArray was allocated, since that flag
                    // is set only inside the vendor loop; the other branch checks alPkArray
                    // itself, so the loop below can index it.
                    if (bOpenActivitiesUpdate || ((bBraberenDBPasswordChange || bSchemaCentralizedErrorDbUpdate || alChanges.Count > 0) && alPkArray != null && alPkArray.Length > 0))
                    {
                        xmlWriter.WriteStartElement("PKVendorClientDBs");
                        for (int langCounter2 = 0; langCounter2 < alPkArray.Length; langCounter2++)
                        {
                            bool langareaMustBeUpdated = false;
                            // A conversion, password change or outside change opens every
                            // language's element; otherwise the element opens only when one of its
                            // sets is out of date.
                            if (bBraberenDBPasswordChange || bSchemaCentralizedErrorDbUpdate || alChanges.Count > 0)
                            {
                                langareaMustBeUpdated = true;
                            }
                            else
                            {
                                foreach (VersionsSet currentSet in alPkArray[langCounter2])
                                {
                                    if (currentSet.IsLocalOutOfDate)
                                    {
                                        langareaMustBeUpdated = true;
                                        break;
                                    }
                                }
                            }

                            xmlWriter.WriteStartElement("PKVendorClientDB");
                            xmlWriter.WriteAttributeString("status", (langareaMustBeUpdated ? "open" : "closed"));
                            xmlWriter.WriteAttributeString("backendname", LanguageLocations[langCounter2]);
                            foreach (VersionsSet currentSet in alPkArray[langCounter2])
                            {
                                // With a conversion pending every set is listed, even current
                                // ones; a password change or outside changes open the element but
                                // list only out-of-date sets.
                                if (currentSet.IsLocalOutOfDate || bSchemaCentralizedErrorDbUpdate)
                                {
                                    xmlWriter.WriteStartElement("set");
                                    xmlWriter.WriteAttributeString("number", currentSet.SetNumber.ToString());
                                    xmlWriter.WriteAttributeString("localversion",
                                        currentSet.LocalCurrentVersion.ToString());
                                    xmlWriter.WriteAttributeString("highversion",
                                        currentSet.HighestCurrentVersion.ToString());
                                    xmlWriter.WriteEndElement();
                                }
                            }
                            xmlWriter.WriteEndElement();
                        }
                        xmlWriter.WriteEndElement();
                    }
                }

                /* Reporting Database */
                xmlWriter.WriteStartElement("ReportingDB");
                // Written in every run, service included; newversion comes from
                // GetMostRecentReportingDBVersionAndPKVendors even when no update is pending.
                xmlWriter.WriteAttributeString("newversion", ReportingDBNewVersion.ToString());
                xmlWriter.WriteAttributeString("currentversion", iReportingDbCurrVersion.ToString());
                if (bReportingDBUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");
                xmlWriter.WriteEndElement();

                // Convert Braberen DB
                xmlWriter.WriteStartElement("ConvertBraberenDB");
                if (bSchemaCentralizedErrorDbUpdate)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");
                xmlWriter.WriteEndElement();

                // Change Braberen DB password
                xmlWriter.WriteStartElement("ChangeBraberenDBPassword");
                if (bBraberenDBPasswordChange)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");
                xmlWriter.WriteEndElement();

                /* Configurators */
                if (RunningFromService == false)
                {
                    // Written in every non-service run, left empty when no configurator needs an
                    // action.
                    xmlWriter.WriteStartElement("Configurators");
                    if (bConfigArray != null && bConfigArray.Count > 0)
                    {
                        for (int ConfigLoop = 0;
                            ConfigLoop < bConfigArray.Count;
                            ConfigLoop++)
                        {
                            ConfiguratorStruct cCurConfig = (ConfiguratorStruct)bConfigArray[ConfigLoop];

                            xmlWriter.WriteStartElement("ConfiguratorType");
                            xmlWriter.WriteAttributeString("id", cCurConfig.ConfiguratorID.ToString());
                            xmlWriter.WriteAttributeString("name", cCurConfig.ConfiguratorName);
                            xmlWriter.WriteAttributeString("action", cCurConfig.Action.ToString());
                            xmlWriter.WriteAttributeString("secondaryconfiguratorname", cCurConfig.SecondaryConfiguratorName);
                            xmlWriter.WriteAttributeString("secondaryclassname", cCurConfig.SecondaryClassName);

                            xmlWriter.WriteStartElement("Version");
                            xmlWriter.WriteAttributeString("currentversion", cCurConfig.ConfiguratorVersion.ToString());
                            xmlWriter.WriteAttributeString("newversion", cCurConfig.ConfiguratorNewVersion.ToString());
                            xmlWriter.WriteAttributeString("workingpath", cCurConfig.WorkingPath);
                            // Sub-element statuses are recomputed from the versions, not from
                            // Action: an Edit entry with equal versions has both Version and
                            // PKVersion closed.
                            if (cCurConfig.ConfiguratorVersion < cCurConfig.ConfiguratorNewVersion)
                                xmlWriter.WriteAttributeString("status", "open");
                            else
                                xmlWriter.WriteAttributeString("status", "closed");
                            xmlWriter.WriteEndElement();

                            xmlWriter.WriteStartElement("PKVersion");
                            xmlWriter.WriteAttributeString("currentversion", cCurConfig.PKVersion.ToString());
                            xmlWriter.WriteAttributeString("newversion", cCurConfig.PKNewVersion.ToString());
                            if (cCurConfig.PKVersion < cCurConfig.PKNewVersion)
                                xmlWriter.WriteAttributeString("status", "open");
                            else
                                xmlWriter.WriteAttributeString("status", "closed");
                            xmlWriter.WriteEndElement();

                            xmlWriter.WriteEndElement();
                        }
                    }
                    xmlWriter.WriteEndElement();
                }

                xmlWriter.WriteStartElement("DBIntegration");
                if (bDBUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");

                // Every database returned by the probe is written as open; the section status
                // still comes from the combined flag.
                if (downloadTOCTables != null)
                {
                    foreach (DBStruct db in downloadTOCTables)
                    {
                        xmlWriter.WriteStartElement("Database");
                        xmlWriter.WriteAttributeString("name", db.DBName);
                        xmlWriter.WriteAttributeString("status", "open");
                        xmlWriter.WriteAttributeString("path", db.DBPath);
                        xmlWriter.WriteAttributeString("download", db.DownloadNewDB.ToString());
                        xmlWriter.WriteAttributeString("version", db.DBVersion.ToString());
                        if (db.SupportManifestName != null && db.SupportManifestName.Length > 0)
                        {
                            xmlWriter.WriteAttributeString("manifest", db.SupportManifestName);
                        }

                        xmlWriter.WriteAttributeString("forcachepopulation", db.ForCachePopulation.ToString());

                        foreach (DBTable table in db.alTables)
                        {
                            // When DownloadNewDB is true only tables carrying a GUID are listed;
                            // when it is false every table is listed, with the GUID attribute only
                            // when it is not empty.
                            if ((table.GUID != Guid.Empty || db.DownloadNewDB == false))
                            {
                                xmlWriter.WriteStartElement("Table");
                                xmlWriter.WriteAttributeString("name", table.TableName);
                                xmlWriter.WriteAttributeString("currentversion", table.CurrentVersion.ToString());
                                xmlWriter.WriteAttributeString("newversion", table.NewVersion.ToString());
                                if (table.GUID != Guid.Empty)
                                    xmlWriter.WriteAttributeString("GUID", table.GUID.ToString());

                                // One XMLFile child is written for each name in the table's list,
                                // in list order.
                                foreach (string sXMLFile in table.alXMLFiles)
                                {
                                    xmlWriter.WriteStartElement("XMLFile");
                                    xmlWriter.WriteAttributeString("name", sXMLFile);
                                    xmlWriter.WriteEndElement();
                                }

                                xmlWriter.WriteEndElement();
                            }
                        }

                        xmlWriter.WriteEndElement();
                    }
                }

                xmlWriter.WriteEndElement();

                /* Branded Databases*/
                xmlWriter.WriteStartElement("BrandedDatabases");
                if (bBrandedDBUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");

                if (downloadBrandedTOCTables != null)
                {
                    foreach (DBStruct db in downloadBrandedTOCTables)
                    {
                        xmlWriter.WriteStartElement("Database");
                        xmlWriter.WriteAttributeString("name", db.DBName);
                        xmlWriter.WriteAttributeString("status", "open");
                        xmlWriter.WriteAttributeString("path", db.DBPath);
                        xmlWriter.WriteAttributeString("download", db.DownloadNewDB.ToString());
                        xmlWriter.WriteAttributeString("version", db.DBVersion.ToString());
                        if (db.SupportManifestName != null && db.SupportManifestName.Length > 0)
                        {
                            xmlWriter.WriteAttributeString("manifest", db.SupportManifestName);
                        }

                        xmlWriter.WriteAttributeString("forcachepopulation", db.ForCachePopulation.ToString());
                        foreach (DBTable table in db.alTables)
                        {
                            if ((table.GUID != Guid.Empty || db.DownloadNewDB == false))
                            {
                                xmlWriter.WriteStartElement("Table");
                                xmlWriter.WriteAttributeString("name", table.TableName);
                                xmlWriter.WriteAttributeString("currentversion", table.CurrentVersion.ToString());
                                xmlWriter.WriteAttributeString("newversion", table.NewVersion.ToString());
                                if (table.GUID != Guid.Empty)
                                    xmlWriter.WriteAttributeString("GUID", table.GUID.ToString());

                                foreach (string sXMLFile in table.alXMLFiles)
                                {
                                    xmlWriter.WriteStartElement("XMLFile");
                                    xmlWriter.WriteAttributeString("name", sXMLFile);
                                    xmlWriter.WriteEndElement();
                                }

                                xmlWriter.WriteEndElement();
                            }
                        }

                        xmlWriter.WriteEndElement();
                    }
                }

                xmlWriter.WriteEndElement();

                /* Zip files*/
                xmlWriter.WriteStartElement("ZipFiles");
                if (bZipFileUpdate == true)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");
                // Each zip file carries its own status from zFile.Open, separate from the section
                // status.
                foreach (ZipFileStruct zFile in zipFileArray)
                {
                    xmlWriter.WriteStartElement("ZipFile");
                    xmlWriter.WriteAttributeString("name", zFile.FileName);
                    xmlWriter.WriteAttributeString("basepath", zFile.BasePath);
                    xmlWriter.WriteAttributeString("status", zFile.Open ? "open" : "closed");
                    xmlWriter.WriteAttributeString("filesize", zFile.FileSize.ToString());
                    xmlWriter.WriteAttributeString("filechunk", zFile.FileChunk.ToString());
                    xmlWriter.WriteAttributeString("version", zFile.Version.ToString());
                    xmlWriter.WriteAttributeString("fullrelease", zFile.FullRelease.ToString());
                    xmlWriter.WriteAttributeString("allowbrand", zFile.CurrentUserHasAccessToBrand ? "true" : "false");
                    xmlWriter.WriteEndElement();
                }
                xmlWriter.WriteEndElement();

                // Unlike the other sections, this element is omitted entirely when there are no
                // filtering-rule files, rather than written closed.
                if ((cfrUpdateFiles != null) && (cfrUpdateFiles.Count != 0))
                {
                    xmlWriter.WriteStartElement("CentralizedProductFilterRuleVersionsFiles");
                    foreach (ZipFileStruct cfrFile in cfrUpdateFiles)
                    {
                        xmlWriter.WriteStartElement("CentralizedProductFilterRuleVersionsFile");
                        xmlWriter.WriteAttributeString("name", cfrFile.FileName);
                        xmlWriter.WriteAttributeString("basepath", cfrFile.BasePath);
                        xmlWriter.WriteAttributeString("filesize", cfrFile.FileSize.ToString());
                        xmlWriter.WriteAttributeString("filechunk", cfrFile.FileChunk.ToString());
                        xmlWriter.WriteAttributeString("version", cfrFile.Version.ToString());
                        xmlWriter.WriteAttributeString("brandid", cfrFile.BrandID.ToString());
                        xmlWriter.WriteAttributeString("allowbrand", cfrFile.CurrentUserHasAccessToBrand ? "true" : "false");
                        xmlWriter.WriteAttributeString("addversiontobasepath",
                                            cfrFile.AddVersionToBasePath ? "true" : "false");
                        xmlWriter.WriteAttributeString("skipruleupdate",
                                            cfrFile.SkipRuleUpdate ? "true" : "false");
                        xmlWriter.WriteEndElement();
                    }
                    xmlWriter.WriteEndElement();
                }

                /* SQLToAccess */
                xmlWriter.WriteStartElement("SqlToAccess");
                if (rebuildAllSqlToAccessTables)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");

                // The SqlToAccess databases add password attributes, table-level data attributes
                // and a subtabledata filter per table on top of the integration layout.
                if (downloadTOCTablesForSqlToAccess != null)
                {
                    foreach (DBStruct db in downloadTOCTablesForSqlToAccess)
                    {
                        xmlWriter.WriteStartElement("Database");
                        xmlWriter.WriteAttributeString("name", db.DBName);
                        xmlWriter.WriteAttributeString("status", "open");
                        xmlWriter.WriteAttributeString("path", db.DBPath);
                        xmlWriter.WriteAttributeString("download", db.DownloadNewDB.ToString());
                        xmlWriter.WriteAttributeString("version", db.DBVersion.ToString());

                        xmlWriter.WriteAttributeString("forcachepopulation", db.ForCachePopulation.ToString());

                        // Each of the two attributes is written only when its value is non-empty,
                        // so a reader must treat a missing attribute as empty.
                        if (!string.IsNullOrEmpty(db.Password))
                        {
                            xmlWriter.WriteAttributeString("databaseinfo1", db.Password);
                        }
                        if (!string.IsNullOrEmpty(db.PasswordAccessKey))
                        {
                            xmlWriter.WriteAttributeString("databaseinfo2", db.PasswordAccessKey);
                        }

                        // The counter restarts for each database and counts across all its tables.
                        // Example: a table "orders" with both flags yields tld1="ORDERS-.-parents"
                        // and tld2="ORDERS-.-vendors"; the next flagged table continues at tld3.
                        int allTableLevelDataId = 0;
                        foreach (KeyValuePair<string, TableLevelData> td in db.AllTableLevelData)
                        {
                            string tableName = td.Key.ToUpper();
                            TableLevelData TableData = td.Value;
                            if (TableData.IncludeParentClients)
                            {
                                allTableLevelDataId++;
                                xmlWriter.WriteAttributeString("tld" + allTableLevelDataId.ToString(), tableName + "-.-" + "parents");
                            }
                            if (TableData.IncludeVendorClients)
                            {
                                allTableLevelDataId++;
                                xmlWriter.WriteAttributeString("tld" + allTableLevelDataId.ToString(), tableName + "-.-" + "vendors");
                            }
                        }

                        foreach (DBTable table in db.alTables)
                        {
                            if ((table.GUID != Guid.Empty || db.DownloadNewDB == false))
                            {
                                xmlWriter.WriteStartElement("Table");
                                xmlWriter.WriteAttributeString("name", table.TableName);
                                xmlWriter.WriteAttributeString("currentversion", table.CurrentVersion.ToString());
                                xmlWriter.WriteAttributeString("newversion", table.NewVersion.ToString());
                                if (table.GUID != Guid.Empty)
                                    xmlWriter.WriteAttributeString("GUID", table.GUID.ToString());

                                SQLToAccessFilterType filterType = table.FilterType;
                                if (filterType != SQLToAccessFilterType.None)
                                {
                                    TableLevelData TableLevelData;
                                    // TryGetValue leaves TableLevelData null when the uppercased
                                    // name is not a key, and the Client case then falls to
                                    // UserClients.
                                    db.AllTableLevelData.TryGetValue(table.TableName.ToUpper(), out TableLevelData);
                                    string filterTypeString = null;
                                    // Mapping: Client with vendor clients included gives
                                    // UserOrVendorClient, Client otherwise gives UserClients, and
                                    // every other non-None filter type gives ClientGroupings.
                                    if (filterType == SQLToAccessFilterType.Client)
                                    {
                                        if (TableLevelData != null && TableLevelData.IncludeVendorClients)
                                        {
                                            filterTypeString = "UserOrVendorClient";
                                        }
                                        else
                                        {
                                            filterTypeString = "UserClients";
                                        }
                                    }
                                    else
                                    {
                                        filterTypeString = "ClientGroupings";
                                    }
                                    xmlWriter.WriteAttributeString("subtabledata", filterTypeString);
                                }

                                xmlWriter.WriteEndElement();
                            }
                        }

                        xmlWriter.WriteEndElement();
                    }
                }
                xmlWriter.WriteEndElement();

                /* Unzipped client files */
                xmlWriter.WriteStartElement("Files");
                // The zipped attribute is written only when the check returns true, and then
                // carries the value it set through the ref.
                if (CheckIfManifestFilesWereZipped(remoteBraberenManifest, ref aManifestFileWasZipped))
                {
                    xmlWriter.WriteAttributeString("zipped", aManifestFileWasZipped.ToString());
                }
                bool bAddedFiles = false;
                // Each ArrayList item is cast to FileStruct, so any other item type throws.
                // Autoloader files, matched uppercased against AutoloaderFiles, are left out here
                // and open AutoloaderUpdates instead; with skipAutoloaderUpdater set they are
                // listed like any other file.
                foreach (FileStruct fCurrent in alChanges)
                {
                    if (!skipAutoloaderUpdater && AutoloaderFiles.Contains(fCurrent.FileName.ToUpper()))
                    {
                        bAddedFiles = true;
                    }
                    else
                    {
                        xmlWriter.WriteStartElement("File");
                        xmlWriter.WriteAttributeString("name", fCurrent.FileName);
                        xmlWriter.WriteAttributeString("basepath", fCurrent.BasePath);
                        xmlWriter.WriteAttributeString("status", "open");
                        xmlWriter.WriteAttributeString("filesize", fCurrent.FileSize.ToString());
                        xmlWriter.WriteAttributeString("filechunk", fCurrent.FileChunk.ToString());
                        // filechunksize is optional and written only when the nullable value is
                        // present.
                        if (fCurrent.FileChunkSize != null)
                        {
                            xmlWriter.WriteAttributeString("filechunksize", fCurrent.FileChunkSize.Value.ToString());
                        }
                        xmlWriter.WriteAttributeString("version", fCurrent.Version);
                        // The zip type is written as its integer value, not its enum name.
                        xmlWriter.WriteAttributeString("zip", ((int)fCurrent.ZipType).ToString());
                        xmlWriter.WriteAttributeString("unversioned", fCurrent.UnversionedFile.ToString());
                        xmlWriter.WriteAttributeString("fileexistsonlocalmachine", fCurrent.FileExistsOnLocalMachine.ToString());
                        xmlWriter.WriteEndElement();
                    }
                }
                xmlWriter.WriteEndElement();

                /* AutoloaderUpdater update element */
                xmlWriter.WriteStartElement("AutoloaderUpdates");
                // Open only when at least one autoloader file was held back from the Files list
                // above.
                xmlWriter.WriteAttributeString("status", bAddedFiles ? "open" : "closed");
                xmlWriter.WriteEndElement();

                /* Installs Swu and Exe files */
                xmlWriter.WriteStartElement("Installs");
                if (bApplicationInstallsUpdate)
                    xmlWriter.WriteAttributeString("status", "open");
                else
                    xmlWriter.WriteAttributeString("status", "closed");

                if (appInstalls != null)
                {
                    // WriteRaw inserts the serialization without escaping, so it must already be
                    // well-formed XML to keep the manifest readable.
                    xmlWriter.WriteRaw(appInstalls.GetSerialization());
                }
                xmlWriter.WriteEndElement();

                // Closes the AutoloaderManifest root; Flush then pushes the buffered text into the
                // memory stream before it is read back.
                xmlWriter.WriteEndElement();
                xmlWriter.Flush();

                // The stream is rewound before reading; since it is a MemoryStream, one Read fills
                // the whole buffer, and the bytes decode with the same ASCII encoding they were
                // written in.
                memoryStream.Seek(0, System.IO.SeekOrigin.Begin);
                Byte[] byteData = new Byte[memoryStream.Length];
                memoryStream.Read(byteData, 0, byteData.Length);
                retDoc = System.Text.Encoding.ASCII.GetString(byteData);

                memoryStream.Close();
            }

            // Empty when no probe found work, which tells the caller there is nothing for the next
            // run.
            return retDoc;
        }

        #endregion public functions
    }
}
