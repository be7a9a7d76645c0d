#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml;

#endregion

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, CommonLibrary.ABTesting.IABTestConsumer,
        CommonLibrary.ABTesting.IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator,
        IConfiguratorNoDomain
    {
        public virtual string GetLeadTime(CommonLibrary.Quotation.clsLineItemMaster lom)
        {
            var leadTimes = @"<LeadTime></LeadTime>";
            var doc = new XmlDocument();
            doc.LoadXml(leadTimes);
            var child = doc.DocumentElement as XmlNode;
            var iLeadTime = 0;
            var index = 0;
            var node = doc.CreateNode(XmlNodeType.Element, "leadtime", "");
            var attrVersion = doc.CreateAttribute("version");
            attrVersion.Value = "1.0";
            node.Attributes.Append(attrVersion);
            child.AppendChild(node);

            // The code works inside the single "leadtime" element that was just appended. Its
            // OuterXml is returned, not the root "LeadTime".
            child = child.FirstChild;

            GetConvertor();
            var winGroups = ConvertExistingLIMToWG(lom, false).mullWindowGroups;
            foreach (AMullWindowGroup mWG in winGroups)
            {
                iLeadTime = mWG.LeadTime;

                node = doc.CreateNode(XmlNodeType.Element, "LI", "");

                var attrID = doc.CreateAttribute("ID");
                // Window groups are paired with line items by position. Groups beyond the number
                // of line items get Guid.Empty as their ID.
                if (index < lom.LineItems.Count)
                {
                    var existingLine = lom.LineItems[index] as CommonLibrary.Quotation.clsLineItem;
                    attrID.Value = existingLine.LineItemID.ToString();
                }
                else
                {
                    attrID.Value = Guid.Empty.ToString();
                }
                node.Attributes.Append(attrID);

                var attrLeadTime = doc.CreateAttribute("LT");
                attrLeadTime.Value = iLeadTime.ToString();
                node.Attributes.Append(attrLeadTime);

                var attrPLeadTime = doc.CreateAttribute("PLT");
                attrPLeadTime.Value = mWG.PurchasingLeadTime.ToString();
                node.Attributes.Append(attrPLeadTime);

                child.AppendChild(node);
                index++;
            }

            return child.OuterXml;
        }

        public bool GetLineItemMaster(ref CommonLibrary.Quotation.clsLineItemMaster lom)
        {
            var bRet = false;

            if (windowgroup != null)
            {
                lom = ConvertWGToLIMForNewLine(lom, windowgroup);
                bRet = true;
            }

            return bRet;
        }

        public bool GenerateLineItemMaster(AWindowGroup oWG, out CommonLibrary.Quotation.clsLineItemMaster OutputLine,
            CommonLibrary.Quotation.clsLineItemMaster oOriginalLine)
        {
            var bRet = false;
            OutputLine = null;

            if (oWG != null)
            {
                if (oOriginalLine == null)
                {
                    OutputLine = ConvertWGToLIMForNewLine(null, oWG);
                }
                else
                {
                    OutputLine = ConvertWGToLIMForExistingLine(oOriginalLine, oWG);
                }

                bRet = true;
            }

            return bRet;
        }

        /// <summary>
        ///     Uses the window group converted from the line to update the PK Data values
        /// </summary>
        public bool GetPKData(CommonLibrary.Quotation.clsLineItemMaster lom, ref string Data)
        {
            // Every entry is matched against every window. An entry whose ID is Guid.Empty matches
            // all windows, so the last matching window's value wins.
            var PKData = new CommonLibrary.NameValue.NameGuidValueList();
            PKData.LoadSerialization(Data);

            // bRet is set to true only when the update completes. Exceptions are
            // swallowed, and in that case Data keeps its input value.
            var bRet = false;

            try
            {
                // The same flag is cleared in finally, whether or not conversion fails.
                ModfifyPkErrorXML(true);
                GetConvertor();
                var wg = ConvertExistingLIMToWG(lom);

                foreach (CommonLibrary.NameGuidValue nameValue in PKData)
                    foreach (AWindowset set in wg.WindowSets)
                    foreach (AWindow win in set.Windows)
                        if (nameValue.ID == Guid.Empty || win.ID == nameValue.ID)
                            foreach (QuestionGroup qg in win.QuestionGroups)
                            foreach (Question question in qg.Questions)
                                if (question.DisplayName == nameValue.Name ||
                                    question.BackendName == nameValue.Name)
                                {
                                    nameValue.Value = question.CurrentStringValue;
                                    break;
                                }

                Data = PKData.GetSerialization();
                bRet = true;
            }
            catch
            {
            }
            finally
            {
                ModfifyPkErrorXML(false);
            }

            return bRet;
        }

        public ArrayList GetPrimeContainers(CommonLibrary.Quotation.clsLineItemMaster lom, int DrawSection)
        {
            var wg = ConvertExistingLIMToWG(lom);
            return GetPrimeContainers(wg, DrawSection);
        }

        public ArrayList GetPrimeContainersFromUnitConfig(string UnitConfiguration, int DrawSection)
        {
            var convertor = GetConvertor();
            var unitCfgConvertParams = new BusinessLogic.ConvertLIMToWGParams
            {
                DataAccess = oDA,
                ScreensRequired = bScreensRequired,
                ParentConfiguratorType = ParentConfiguratorType,
                UpdateTheWorld = true
            };

            var wg = convertor.ConvertConfigToWG(UnitConfiguration, unitCfgConvertParams);

            return GetPrimeContainers(wg, DrawSection);
        }

        private ArrayList GetPrimeContainers(AWindowGroup oWG, int DrawSection)
        {
            DrawingSection handle = null;
            var drawingSections = (oWG as WindowGroup)?.GetAvailableDrawings();

            if (drawingSections != null)
            {
                handle = drawingSections.FindByDrawMeNumber(DrawSection);
            }

            var result = new ArrayList();

            // Grille steps are set up before any prime containers are requested.
            oWG.GrilleEngine.SetupSteps();
            // DrawingSection draw sections are 1-n
            // AWindowGroup.GetPrimeContainers(integer) is 0 - n
            // Here we pass in DrawSection which is 0-(n+1) as a result we pass DrawSection into
            // GetPrimeContainers because DrawSection defaults to 0.  
            if (null == handle)
                result.Add(oWG.GetPrimeContainers(DrawSection));
            // draw the header frame
            else
                result.Add(oWG.GetPrimeContainers(handle));
            // draw the header frame
            // draw the mulls
            foreach (AMullWindowGroup mg in oWG.GetMullWindowGroups(true))
                result.Add(mg.GetPrimeContainers(handle));

            return result;
        }

        public ArrayList GetPrimeContainers(CommonLibrary.Quotation.clsLineItemMaster lom)
        {
            var result = new ArrayList();

            var wg = ConvertExistingLIMToWG(lom);
            result.Add(wg.GetPrimeContainers(false));

            // draw the mulls
            foreach (AMullWindowGroup mg in wg.GetMullWindowGroups(true))
                result.Add(mg.GetPrimeContainers());

            return result;
        }


        /// <summary>
        ///     No Domain intialization method.
        /// </summary>
        /// <param name="inputParams"></param>
        public void InitializeNoDomain(InitializeNoDomainParams inputParams)
        {
            CommonLibrary.Preferences.clsPreferencesList preferencesList = null;
            string paradigmPlusConfigFileOverridePath = null;

            if (inputParams != null)
            {
                preferencesList = inputParams.PreferencesList;
                paradigmPlusConfigFileOverridePath = inputParams.ParadigmPlusConfigFileOverridePath;
            }

            m_bRunNomenclaturePKTesting = RunNomenclaturePKTest;
            m_lPreferences = preferencesList;

            m_ahPropertyBag = new Hashtable();

            if (WebContext == CommonLibrary.WebConfiguratorContext.DesignPointEngineBasedConfigurator)
            {
                m_ahPropertyBag.Add("DesignPoint", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.TabletBrabeRen)
            {
                m_ahPropertyBag.Add("TabletBrabeRen", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.SecondMeasure)
            {
                m_ahPropertyBag.Add("SecondMeasure", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.WebApi)
            {
                //Turn off AllowChangeBrandEdit for WebApi
                AllowChangeBrandOnEdit = false;
                m_ahPropertyBag.Add("WebAPI", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.WebBrabeRen)
            {
                //Turn off AllowChangeBrandEdit for WebBraberen
                AllowChangeBrandOnEdit = false;
                m_ahPropertyBag.Add("WebBrabeRen", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.Inspire)
            {
                //Turn off AllowChangeBrandEdit for Inspire
                AllowChangeBrandOnEdit = false;
                m_ahPropertyBag.Add("Inspire", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.TouchQuoteForWindows)
            {
                m_ahPropertyBag.Add("TouchQuoteForWindows", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.View)
            {
                //Turn off AllowChangeBrandEdit for View
                AllowChangeBrandOnEdit = false;
                m_ahPropertyBag.Add("View", true);
            }
            else if (WebContext == CommonLibrary.WebConfiguratorContext.ImportUnit)
            {
                m_ahPropertyBag.Add("ImportUnit", true);
            }


            var appConfig = new ParadigmPlusAppConfig(UserXML, paradigmPlusConfigFileOverridePath ?? string.Empty);
            m_ConfigAppObject.AppConfig = appConfig;
            appConfig.CalculateDPRatings = bCalculateDPRatings;
            appConfig.LockMullType = bLockMullType;

            PrepareAppConfigCP();
            appConfig.CommentDefaultValue = m_oAppConfigCP.CommentDefaultValue;
            appConfig.CommentRoomFieldLength = m_oAppConfigCP.CommentRoomFieldLength;
            appConfig.CommentRoomFieldTitle = m_oAppConfigCP.CommentRoomFieldTitle;

            appConfig.CustomRenderBackgroundImage = m_oAppConfigCP.CustomRenderBackgroundImage;
            appConfig.TerminalServerDatabaseDirectory = m_oAppConfigCP.TerminalServerDatabaseDirectory;
            appConfig.UseSharedAppFolderForTerminalServices = m_oAppConfigCP.UseSharedAppFolderForTerminalServices;
            appConfig.SharedDatabasesForTerminalServices = m_oAppConfigCP.SharedDatabasesForTerminalServices;
            appConfig.TerminalServicesSharedPKDatabaseMinimumPKVersion =
                m_oAppConfigCP.TerminalServicesSharedPKDatabaseMinimumPKVersion;

            if (DebugMode)
            {
                appConfig.CanViewQAScriptHistory = true;
            }

            if (m_oAppConfigCP.CheckForTranslatedPrefsGlobalChanges)
            {
                CommonLibrary.Preferences.QuotingPreferences.CheckForTranslation = true;
            }
            else
            {
                CommonLibrary.Preferences.QuotingPreferences.CheckForTranslation = false;
            }

            if (ProgrammingPoints == null)
            {
                // Only created when none was supplied, so an injected instance is kept.
                var pkPath = spkpath.ToLower().Replace(sprivatepath.ToLower(), "");
                ProgrammingPoints =
                    global::WeltaRia.ProgrammingPoints.ProgrammingPointsHelper.CreateProgrammingPoints(
                        m_oAppConfigCP, pkPath);
            }

            // Deserialised only when no instance exists and serialized data is present.
            if (ApplicationObject == null && !string.IsNullOrEmpty(ApplicationObjectSerialized))
            {
                ApplicationObject = new global::ZALDETIA.ApplicationObject.clsApplicationObject(true);

                var appDataParams = new global::ZALDETIA.ApplicationObject.ApplicationObjectCreationParams();
                appDataParams.AppConfig = m_oAppConfigCP;
                appDataParams.User = m_oUser;

                ApplicationObject.LoadSerialization(ApplicationObjectSerialized, appDataParams);
            }

            if (ProdNodeImageOverlayRepository == null && !string.IsNullOrEmpty(ProdNodeImageOverlayRepositorySerialized))
            {
                ProdNodeImageOverlayRepository = CommonLibrary.ProdNodeImageOverlayRepository.Instance;
                ProdNodeImageOverlayRepository.LoadSerialization(ProdNodeImageOverlayRepositorySerialized);
            }

            if (appConfig.GeneratePerformanceCounters)
            {
                ppl = new CommonLibrary.ParadigmPerformanceList();
            }
            else
            {
                ppl = null;
            }

            // Stock units are disabled when there is no user or the user lacks CanUseStockUnits.
            if (m_oUser == null || !m_oUser.ValidateSecurity("CanUseStockUnits"))
            {
                m_NoClientStockUnits = true;
            }

            // Brand changing can only be narrowed here: a context that already cleared it stays
            // off.
            if (AllowChangeBrandOnEdit)
            {
                AllowChangeBrandOnEdit = appConfig.LoadAllBrandsIntoProductTree && !appConfig.UseTokenFiltering &&
                                         WindowAndDoorConfiguratorType !=
                                         WindowAndDoorConfiguratorTypes.Sunroom &&
                                         UseUXConfigurator(appConfig);
            }

            oDA = InitializeDataAccess(bRemote, false, false, null, appConfig);
            // The token translation needs the data access, so it must follow InitializeDataAccess.
            m_iToken = TranslateToken(m_sToken, oDA);
            // get the previous brand selected and tree testing (Writting Nomenclature).  reset TreeID - not used
            // (changing and existing line or not on initial configuration row selected)
            m_iPrevBrandID = m_iCurrentBrandID;
            m_iPrevTreeID = -1;

            // In local debug mode, DB-driven PK data requires a local database that supports it;
            // otherwise initialisation throws.
            if (!bRemote && bDebug)
                if (ePKDataMethod == PKDataMethods.DBDriven)
                    if (((Data.LocalDataAccess) oDA).CannotUseDBDriven())
                        throw new ApplicationException(Strings
                            .TheLocalDatabaseForThisPKVersionDoesNotSupportTheFromDBOptionDBDrivenPKSwitchToTheFromPKOptionPKDrivenPKOrUseTheRemoteDatabase);

            if (ConfigurationSessionPerformanceData != null)
            {
                ConfigurationSessionPerformanceData.UseUXConfigurator = UseUXConfigurator(oDA.ParadigmPlusAppConfig);
            }
        }

        /// <summary>
        ///     This will initialize and create the DataAccess
        /// </summary>
        /// <param name="RemoteParam"></param>
        /// <param name="AlreadyInitialized"></param>
        /// <param name="SpecificBrandID">
        ///     Providing this will fetch the Brands and initialize DataAccess as if RunningCacheGeneration
        ///     was true but return a single dataaccess specific to this brandID
        /// </param>
        /// <param name="appConfig"></param>
        /// <returns></returns>
        private Data.IAppDataAccess InitializeDataAccess(bool RemoteParam, bool Nonversioned, bool AlreadyInitialized,
            int? SpecificBrandID, ParadigmPlusAppConfig appConfig)
        {
            // SpecificBrandID and AlreadyInitialized must come together: a brand switch passes
            // both, the first start-up passes neither. Any other pairing throws ArgumentException
            // before any state is touched.
            if (SpecificBrandID.HasValue && !AlreadyInitialized) throw new ArgumentException();
            if (!SpecificBrandID.HasValue && AlreadyInitialized) throw new ArgumentException();
            bool isPKVersioned;
            // unversioned (live) pk
            if (pkversionnum < 0)
                isPKVersioned = false;
            // versioned (test)
            else if (m_brandPKversions != null)
                isPKVersioned = true;
            else
                throw new CommonLibrary.MissingPKException(Strings.NoVersionsError);

            // Key 0 holds the main PK version for a versioned load. Later code reads
            // m_brandPKversions[0] directly, so its absence is reported here as a clear error.
            if (isPKVersioned && !m_brandPKversions.ContainsKey(0)) throw new CommonLibrary.MissingPKException(Strings.NoMainPKVersionError);
            // unversioned pk, no brand versions are loaded
            if (!isPKVersioned)
            {
                m_brandPKversions = null;
                BrandConfiguratorVersions = null; // not used, might be helpful to braberen to check.
            }

            var debug = 0;
            var testharness = false;

            // for test project, we do not login so need to remember setting
            // test harness also sets the combination of EDAdconfig settings that allow us to simulate a login (bRemote false, InitializeForLocalLogin called after inital)
            // implicitly setting this flag if there are EDAD's loaded registered for the tests.

            // test harness will use "if local, the default path, else terminal services folder" to get the latest hotfix.
            // it can also use the the shared database for pk version 3045 and above.
            // it is not going to use brand versions, it will locate the correct version of the non versioned label pk in the main database folder.
            var useTestHarnessLocalLogic = false;
            // note - Test harness and EDAD might not play well together.  A manual "login" for these tests may need to be 
            // written to make EDAD testing easier.

            if (!testharness)
                useTestHarnessLocalLogic = appConfig.UseSharedAppFolderForTerminalServices &&
                                           CommonLibrary.TerminalServer.TerminalServer.IsTerminalSession();

            // Strips the private folder name out of the PK path, case-insensitively. For example
            // "C:\App\Priv\PK" with private folder "priv" becomes "C:\App\\PK".
            var pkPath = System.Text.RegularExpressions.Regex.Replace(spkpath, System.Text.RegularExpressions.Regex.Escape(sprivatepath), "", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            m_ConfigAppObject.AppPath = pkPath;

            var dbSharedDir = pkPath;

            if (useTestHarnessLocalLogic)
                dbSharedDir = appConfig.TerminalServerDatabaseDirectory;

            if (debug != 0) dbSharedDir = CommonLibrary.Constants.GeneralConstants.DEBUGProjectsDirectory + "ZALDETIA\\asikernel\\database";

            // Versioned directories get no number here; the per-brand version is appended later,
            // so "...\pk" plus 3045 becomes "...\pk3045". Unversioned ones carry pkversionnum now,
            // for example "...\pk-1".
            var pkDir = testharness
                ? "C:\\test"
                : Path.Combine(spkpath, "pk" + (isPKVersioned ? "" : pkversionnum.ToString()));
            var pkDirShared = pkDir;
            // On a terminal session with the shared app folder enabled, the shared PK directory
            // moves under TerminalServerDatabaseDirectory. This happens unless sharing is enabled
            // and the version meets the minimum, and pkversionnum is also positive.
            if (!testharness && useTestHarnessLocalLogic)
            {
                if (!appConfig.SharedDatabasesForTerminalServices.HasFlag(CommonLibrary.SharedDatabasesForTerminalServices.USE) ||
                    appConfig.TerminalServicesSharedPKDatabaseMinimumPKVersion > pkversionnum ||
                    pkversionnum <= 0) // don't use the shared database if we have a version less than specified.
                    // pkversionnum is be 0 when running against test pk for harness tests
                    pkDirShared = Path.Combine(appConfig.TerminalServerDatabaseDirectory, sprivatepath, "pk" +
                                  (isPKVersioned ? "" : pkversionnum.ToString()));
                // For unversioned PK on a terminal session the local directory follows the shared
                // one, so both point at the same files.
                if (pkversionnum < 0 && !testharness) pkDir = pkDirShared;
            }

            var imagesPathLocal = testharness
                ? "C:\\test\\Images"
                : Path.Combine(Path.GetDirectoryName(spkpath), "Images");
            var imagesPathNetwork = pkPath + "\\Images";
            if (debug != 0)
                imagesPathNetwork = CommonLibrary.Constants.GeneralConstants.DEBUGProjectsDirectory + "Zaldetia\\Braberen\\Images\\";
            var dbPath = testharness ? "C:\\test" : dbSharedDir;

            //- Populate braberen data with brand table entries from the database.
            var rdbcSQL = string.Empty;
            var rdbcCPP = string.Empty;
            var defaultBrand = CommonLibrary.Brands.BrandsHelper.GetDefaultBrand(
                CommonLibrary.SQLHelper.GetConnectionStringField(appConfig.SqlSeverConnectionString, "database"));
            CommonLibrary.DataProviderType? dataProvider = null;

            if (RemoteParam)
            {
                rdbcCPP = appConfig.BraberenConnectionString;
                rdbcSQL = appConfig.SqlSeverConnectionString; // this one gets modified for versioned connections

                if (!Nonversioned)
                    if (pkversionnum >= 0)
                    {
                        // A versioned load uses the main brand's version. A value of -1 there
                        // means the brand itself is unversioned, so the global pkversionnum is
                        // used instead.
                        var ver = isPKVersioned ? m_brandPKversions[0] : pkversionnum;

                        if (ver == -1)
                            ver =
                                pkversionnum; // if we have non versioned PK, but the brand gets versioned by braberen.
                        rdbcSQL = CommonLibrary.Brands.Brand.CreateVersionedParadigmPlusConnectionStringFromUnversionedParadigmPlusConnectionString(
                            rdbcSQL, ver);
                    }
                    else if (pkversionnum < -1)
                    {
                        var hotFixDatabase = GetLatestHotFixDatabase(0, rdbcCPP);
                        if (String.IsNullOrEmpty(hotFixDatabase))
                            throw new ApplicationException(
                                Strings.UnableToReadTheHotfixDatabaseNamesFromTheBrabeRenOrFENMERODatabase);
                        rdbcSQL = CommonLibrary.Brands.BrandsHelper.GetSqlConnectionFromParadigmConnection(rdbcSQL,
                            hotFixDatabase);
                    }

                defaultBrand.SqlConnectionString = rdbcSQL;
            }
            else
            {
                switch (eLocalDataAccessType)
                {
                    case LocalDataAccessTypes.OLEDB:
                        // A .sdf Braberen file is preferred when both exist; otherwise the .mdb
                        // path is used even if that file is absent.
                        if (File.Exists(Path.Combine(dbSharedDir, "Braberen.sdf")))
                            rdbcCPP = Path.Combine(dbSharedDir, "Braberen.sdf");
                        else
                            rdbcCPP = Path.Combine(dbSharedDir, "Braberen.mdb");
                        var dir = pkDirShared;
                        // The main database folder carries the main brand's version suffix when
                        // versioned.
                        if (isPKVersioned) dir += m_brandPKversions[0];

                        var dbType = CommonLibrary.Brands.BrandsHelper.Exists_PPlusDBFile(dir);
                        if (dbType == CommonLibrary.Brands.BrandDatabaseType.AccessPPlusDB)
                        {
                            rdbcSQL = Path.Combine(dir, "paradigmplus.mdb");
                            dataProvider = CommonLibrary.DataProviderType.Microsoft;
                        }
                        else if (dbType == CommonLibrary.Brands.BrandDatabaseType.SqliteDB)
                        {
                            rdbcSQL = Path.Combine(dir, "ParadigmPlus.db3");

                            dataProvider = CommonLibrary.DataProviderType.Sqlite;
                        }
                        else
                        {
                            // No recognised local ParadigmPlus database was found. The message
                            // differs between the test PK (negative version) and a numbered PK.
                            throw new CommonLibrary.MissingTestHarnessLocalDBException(string.Format(
                                pkversionnum < 0
                                    ? Strings.ErrorForMissingLocalTestDatabase
                                    : Strings.ErrorForMissingLocalDatabase, dir));
                        }

                        defaultBrand.LocalDatabaseLocation = rdbcSQL;

                        break;
                    case LocalDataAccessTypes.ADONET:
                        throw new NotSupportedException(Strings.TheCodeBaseDataAccessTypeIsNoLongerSupported);
                    default:
                        throw new Exception(Strings.UnknownLocalDatabaseType);
                }
            }


            // mainVer is the schema version of the main database. Only brand 0's data access
            // receives it further down.
            DBSchemaVersions mainVer;
            var brands = RemoteParam
                ? GetBrandsFromRemoteDatabase(rdbcSQL, out mainVer)
                : GetBrandsFromLocalDatabase(rdbcSQL,
                    dataProvider,
                    out mainVer);

            #region Loop through Brands and Remove those that are out of scope - inactive, blocked by security, missing from PK.

            var iPKUnavailableBrands = new Dictionary<int, string>();
            var iAvailableBrandCount = 0;
            // The loop walks backwards so that RemoveAt does not shift brands that have not been
            // visited yet. Every removed brand records its reason in iPKUnavailableBrands, which a
            // later error reports.
            for (var e = brands.Count - 1; e >= 0; e--)
            {
                var b = brands[e];

                // With a versioned PK, any brand that has no version entry cannot be located on
                // disk and is dropped.
                if (isPKVersioned && !m_brandPKversions.ContainsKey(b.BrandID))
                {
                    brands.RemoveAt(e);
                    iPKUnavailableBrands.Add(b.BrandID, string.Format(Strings.BrandIsNotAccessible, b.DisplayName));
                    continue;
                }

                // check for pk updating --- instead of including the internal backendname we should really use the external electrical catalog name for testing if the brand exists - by the data access class.
                if (!Directory.Exists(Path.Combine(pkDir + (isPKVersioned ? m_brandPKversions[b.BrandID].ToString() : ""),
                                      b.BackendName)))
                {
                    brands.RemoveAt(e);
                    if (pkversionnum < 0)
                        iPKUnavailableBrands.Add(b.BrandID, string.Format(Strings.BrandIsNotInTestPK, b.DisplayName));
                    else
                        iPKUnavailableBrands.Add(b.BrandID,
                            string.Format(Strings.MissingRequiredPKFolderForBrand, b.DisplayName,
                                pkDir + (isPKVersioned ? m_brandPKversions[b.BrandID].ToString() : "") + "\\" +
                                b.BackendName));
                    continue;
                }

                // The current top-level brand is never filtered here. Other top-level brands must
                // pass the allowed-ID list (null allows all) and be Active. Top-level brands are
                // not counted in iAvailableBrandCount.
                if (b.IsTopLevel)
                {
                    // we have a top level brand that is going to be used.  

                    if (b.BrandID != m_iCurrentBrandID) // the current brand always gets loaded
                    {
                        // we have found a top level brand that is not going to be loaded.
                        // lets also make sure it is loadable - a number of criteria
                        var usableBrand =
                            m_lBrandIdsAllowed == null ||
                            m_lBrandIdsAllowed.Contains(b.BrandID); // test for security reasons.
                        if (!usableBrand || b.Status != CommonLibrary.Brands.BrandStatus.Active)
                        {
                            // so - its not usable for some reason - the status is not active, or we have blocked it by security
                            brands.RemoveAt(e);
                            if (!usableBrand)
                                iPKUnavailableBrands.Add(b.BrandID,
                                    string.Format(Strings.BrandBlockedBySecurity, b.DisplayName));
                            else
                                iPKUnavailableBrands.Add(b.BrandID,
                                    string.Format(Strings.BrandIsInactive, b.DisplayName));
                        }
                    }
                }
//##! This is the big deal statement.  It restricts the running of the brands to the "appreopriate" set.  its implemented here for all data access.
//##! brands are db or pk or so driven in different ways.
                else if (b.Status != CommonLibrary.Brands.BrandStatus.Active)
                // security does not check this
                {
                    brands.RemoveAt(e);
                    iPKUnavailableBrands.Add(b.BrandID, string.Format(Strings.BrandIsInactive, b.DisplayName));
                }
                else
                {
                    // This counts the surviving non-top-level brands only. It sizes and gates the
                    // prototype parameter list built below.
                    iAvailableBrandCount++;
                }
            }

            #endregion

            foreach (var b in brands)
            {
                var dir = pkDirShared;
                if (isPKVersioned)
                    dir += m_brandPKversions[b.BrandID];

                SetBrandConnectionString(b, RemoteParam, Nonversioned, rdbcSQL, rdbcCPP, dir);
            }

            // The default brand is inserted at index 0 after filtering and connection setup, so it
            // skips both. Its connection details were set in the remote and local branches above.
            brands.Insert(0, defaultBrand);

            if (!AlreadyInitialized)
            {
                // The stored list keeps the connection strings. appConfig gets clones with them
                // cleared, so the config object never carries connection strings.
                m_lBrands = brands;
                // just assigning the brands, syncs them with m_lBrands, all the modifications
                var brandsDataLessConnStrings = new CommonLibrary.Brands.BrandList(brands.Count);
                foreach (var b in brands)
                {
                    var cloneNoConnStrings = b.Clone();
                    cloneNoConnStrings.ClearConnectionStrings();
                    brandsDataLessConnStrings.Add(cloneNoConnStrings);
                }

                appConfig.Brands = brandsDataLessConnStrings;
            }

            // moClassFactory was already initialized if we have come in because of a brand switch.
            if (!AlreadyInitialized)
            {
                moClassFactory = new TelvoTia();

                // Version information is populated before the class factory is initialised with
                // the versioned directory.
                if (isPKVersioned) // populate loaded brands mapped to version numbers.
                    PopulateBrandVersionInformation(pkDir);

                // The class factory uses the global pkversionnum suffix when versioned, not a
                // per-brand one.
                var pkDirTemp = isPKVersioned ? pkDir + pkversionnum : pkDir;
                // we pass in the local path if testharness logic is on, because this is where the files will all be.
                // in fact, this could be made consistent for all usage - as the local path might well be better for all usages.
                moClassFactory.Initialize(bDebug, null, pkDirTemp, appConfig.CompanyNamespace,
                    // when we support 2 PK's running we will need to work out what to do here.
                    spkpath, m_alPKDLLList,
                    Convert.ToInt32(m_eCompiledPKDLLTypes),
                    m_oPKDataCache, m_lBrands, pkversionnum, RemoteParam, testharness, sprivatepath,
                    appConfig.NGENCompliantPKLoading,
                    RemoveConfiguratorDirectoryFromPrivateBinPaths,
                    appConfig.LogPKCacheUsage,
                    false);
            }

            // get stock units DA if the client info is loaded (creates only one)
            if (!m_NoClientStockUnits && m_oSKUDA == null && m_oUser != null && oClientInfo != null &&
                oClientInfo.ClientID != Guid.Empty)
                InitializeSKUDataAccess(dbSharedDir, appConfig);

            // create data access for each brand

            List<Data.BrandDataAccessInitialization> prototypeParams = null;
            // Prototype parameters are built only for non-top-level brands; they stay null when
            // none survived the filtering.
            if (iAvailableBrandCount != 0)
            {
                prototypeParams = new List<Data.BrandDataAccessInitialization>(iAvailableBrandCount);

                foreach (var b in brands)
                    if (!b.IsTopLevel)
                    {
                        var pkDirLocalVers = pkDir;
                        var pkDirSharedVers = pkDirShared;
                        var pkVersionThisBrand = pkversionnum;
                        if (isPKVersioned)
                        {
                            pkVersionThisBrand = m_brandPKversions[b.BrandID];
                            pkDirLocalVers += pkVersionThisBrand;
                            pkDirSharedVers += pkVersionThisBrand;
                        }

                        var newInitParam = GetBrandDataAccessSetup(b, RemoteParam, pkDirLocalVers, imagesPathLocal,
                            pkDirSharedVers, rdbcCPP, pkVersionThisBrand);
                        prototypeParams.Add(newInitParam);
                    }
            }

            // load all brands into product tree for nomenclature testing == add all brands into the product tree regardless of AllowChangeBrand
            var activeBrands = new List<int>();
            var activeBrandsForRuntime = new List<int>();
            int runtimeBrandID;
            // A brand switch loads only the requested brand.
            if (SpecificBrandID.HasValue)
            {
                activeBrands.Add(SpecificBrandID.Value);
                runtimeBrandID = SpecificBrandID.Value;
                activeBrandsForRuntime.Add(SpecificBrandID.Value);
            }
            else if (m_iCurrentBrandID == -1 &&
                     appConfig
                         .LoadAllBrandsIntoProductTree) // so that in runtime, each Brand can be selected in Change Brand drop down
            {
                foreach (var b in brands)
                    if (b.IsTopLevel)
                        activeBrands.Add(b.BrandID);
                activeBrandsForRuntime.AddRange(activeBrands);
                runtimeBrandID = m_iCurrentBrandID >= 0
                    ? m_iCurrentBrandID
                    : 0; // fix problem where PK editors under each mode are assuming the default brand is 0;
            }
            else if (RunningCacheGeneration || AllowChangeBrandOnEdit)
            {
                foreach (var b in brands)
                    if (b.IsTopLevel)
                        activeBrands.Add(b.BrandID);
                activeBrandsForRuntime.AddRange(activeBrands);
                runtimeBrandID = m_iCurrentBrandID >= 0 ? m_iCurrentBrandID : 0;
            }
            else
            {
                //< RUNTIME
                //only get the Default (A.K.A Current) Brand and use it to generate Nomenclature Table of Contents 
                //This should be the mode used for
                // - Runtime with app ConfigureAllbrands set to false
                // - Runtime with app ConfigureAllbrands set to true and product tree selection is expected to differ with each Brand
                //A side effect of this is that if AllowChangeBrand is true in runtime, 
                // the TOC will be constructed using the Default Brand which can be a lesser subset on a config screen
                // than that of another Brand in the Edit Config screen
                if (m_iCurrentBrandID == -1)
                    m_iCurrentBrandID = 0;
                activeBrands.Add(m_iCurrentBrandID);
                runtimeBrandID = m_iCurrentBrandID;
                activeBrandsForRuntime.Add(m_iCurrentBrandID);
                foreach (var b in brands)
                    if (b.DefinesNomenclature && b.IsTopLevel && b.BrandID != m_iCurrentBrandID)
                        activeBrands.Add(b.BrandID);
            }

            // The runtime brand must have survived filtering and be active. A recorded removal
            // reason is reported in preference to the generic missing-database message.
            if (runtimeBrandID >= 0)
                if (brands.Find(runtimeBrandID) == null || !activeBrands.Contains(runtimeBrandID))
                {
                    string reason;
                    if (iPKUnavailableBrands.TryGetValue(runtimeBrandID, out reason))
                        throw new CommonLibrary.MissingPKException(reason);
                    throw new CommonLibrary.MissingPKException(SpecificBrandID.HasValue
                        ? string.Format(
                            Strings.TheBrandedPKDatabaseSpecifiedForThisOperationNoLongerExistsBrandIDIs0,
                            runtimeBrandID)
                        : string.Format(
                            Strings.TheBrandedPKDatabaseForThisConfigurationNoLongerExistsBrandIDIs0,
                            runtimeBrandID));
                }

            // Data access is created only for active brands, so looking up an inactive ID in das
            // throws KeyNotFoundException.
            var das = new Dictionary<int, Data.IAppDataAccess>(brands.Count);
            foreach (var b in brands)
                if (activeBrands.Contains(b.BrandID)
                ) // don't create this data access if the brand won't be participating (no debug table available in the PK)
                {
                    DBSchemaVersions? dbVersion = null;
                    if (b.BrandID == 0) dbVersion = mainVer;
                    var pkDirLocalVers = pkDir;
                    var pkDirSharedVers = pkDirShared;
                    var pkVersionThisBrand = pkversionnum;
                    if (isPKVersioned)
                    {
                        pkVersionThisBrand = m_brandPKversions[b.BrandID];
                        pkDirLocalVers += pkVersionThisBrand;
                        pkDirSharedVers += pkVersionThisBrand;
                    }

                    // The brand that is loaded, or runtime, shares the caller's appConfig. Every
                    // other brand gets its own copy, so per-brand changes stay isolated.
                    var appConfigClone = AlreadyInitialized
                        ? appConfig.LoadedBrandID == b.BrandID ? appConfig : new ParadigmPlusAppConfig(appConfig)
                        : runtimeBrandID == b.BrandID
                            ? appConfig
                            : new ParadigmPlusAppConfig(appConfig);

                    var newInitParam = GetBrandDataAccessSetup(b, RemoteParam, pkDirLocalVers, imagesPathLocal,
                        pkDirSharedVers, rdbcCPP, pkVersionThisBrand);

                    var da = InitializeSingleDataAccess(RemoteParam, b, newInitParam, dbPath,
                        pkPath, dbSharedDir, imagesPathNetwork, dbVersion, brands, prototypeParams, appConfigClone);

                    InitializeABTestFramework(da);

                    if (activeBrands.Contains(b.BrandID)) // put only data access for the active brands into the dictionary
                        das.Add(b.BrandID, da);
                }

            if (!AlreadyInitialized) // if we are initializing the tree - set the current brand	
            {
                // The current brand's configuration file is loaded before -1 is normalised to 0,
                // so an unset brand skips that load.
                m_dctDataAccess = new BusinessLogic.MultiBrandDataAccess(das, activeBrandsForRuntime);
                if (m_iCurrentBrandID >= 0)
                    das[m_iCurrentBrandID].LoadBrandConfigurationFile();
                if (m_iCurrentBrandID == -1)
                    m_iCurrentBrandID = 0;
            }

            // A brand switch returns that brand's data access; otherwise the current brand's data
            // access is returned.
            return SpecificBrandID.HasValue ? das[SpecificBrandID.Value] : das[m_iCurrentBrandID];
        }
    }
}
