using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using System.Windows.Forms;
using System.Reflection;
using System.Runtime.Remoting;
using System.Globalization;

using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.FormulaEvaluator;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.KitItemPublishing;
using TormeVex.KitItemPublishing.Persistence;
using TormeVex.KitItemPublishing.Runtime;
using TormeVex.KitItemPublishing.Variables;
using TormeVex.ModelPersistence;
using TormeVex.ModelRuntime;
using TormeVex.Quotation;
using TormeVex.TerminalServer;
using ZALDETIA.IDataAccess;
using WeltaRia;
using WeltaRia.KitItemPublishing.Persistence;
using WeltaRia.ProgrammingPoints;
using WeltaRia.StandardAttributes;
using WeltaRia.WebCommon;


namespace ZALDETIA.CallOldParadigm
{
    public partial class CallConfigurator : IDisposable
    {
        /// <summary>
        /// Copies host state into a configurator that runs in the host's own domain, then calls
        /// InitializeNoDomain and records the PK access. Everything must be assigned before
        /// InitializeNoDomain, since that call is the last step and the configurator reads these
        /// values while it initializes.
        /// </summary>
        private void SetupConfigurator(IConfiguratorNoDomain IConfig,
                                       ConfiguratorStruct versioninfo,
                                       Guid gClientID,
                                       bool SpecialOrder,
                                       bool KeepPrices,
                                       bool KeepCustomerPrices,
                                       bool PassPreferences,
                                       DateTime LastModified,
                                       int iBrandID,
                                       bool IsDealerQuoteLine,
                                       bool forCaching,
                                       int? PKVendorID,
                                       clsLineItemMaster lineItemMaster,
                                       bool runNomenclaturePKTest,
                                       bool loadImageOverlayRepository,
                                       CPBrandList availableBrands,
                                       ClientInformationPassedToConfigurator clientInfoForConfigurator,
                                       PKVendorList activePKVendors,
                                       Dictionary<int, Guid> pkVendorClientMapping)
        {
            // Calculate discount based on discount date
            DateTime discountEffectiveDate;

            // Local collection to store applied promotions for each client group
            var appliedPromos = new Dictionary<string, AppliedPromotionList>();

            // Pass preferences to configurators
            IConfig.DataAccessMode = DataAccessMode;

            /// pass over if we want to source the costs and the override pricing
            IConfig.KeepOverRidePricing = KeepPrices;
            IConfig.KeepOverriddenCustomerPricing = KeepCustomerPrices;
            IConfig.SpecialOrderUnit = SpecialOrder;
            IConfig.LastModified = LastModified;
            IConfig.IsDealerQuoteLine = IsDealerQuoteLine;
            IConfig.WebContext = WebContext;
            IConfig.UpdateAssessmentBasedOnConfiguration = UpdateAssessmentBasedOnConfiguration;

            // If we have an application icon, then pass it to the configurator.
            if (icon != null)
            {
                IConfig.AppIcon = icon;
            }

            // Pass running cache generation details.
            IConfig.RunningCacheGeneration = forCaching;

            // If running configurator for caching, check if limited to a specific version to filter out or not
            if ((clsApplicationObject.ConfiguratorPKCaches != null) && (clsApplicationObject.ConfiguratorPKCaches.ContainsKey((ConfiguratorTypes)versioninfo.ConfiguratorType)))
            {
                var tmpCache = clsApplicationObject.ConfiguratorPKCaches[(ConfiguratorTypes)versioninfo.ConfiguratorType];

                // version limit is set to none or this version
                if (tmpCache.LimitedToVersion == Guid.Empty || tmpCache.LimitedToVersion == versioninfo.Version)
                {
                    IConfig.PKDataCache = tmpCache.PKDataCache;
                }
            }

            // Always pass these
            IConfig.ManufacturerMeasurementType = Convert.ToInt32(BackEndType);
            IConfig.UserMeasurementType = Convert.ToInt32(UserType);
            IConfig.FractionTolerance = Convert.ToInt32(FractionTolerance);

            // Get the brand and pk version to use to populate the configurator
            if (oLDA != null)
            {
                SetupBrandPKVersionsAndDLLList((IConfigurator)IConfig, IConfig, versioninfo, gClientID, iBrandID, oLDA,
                    m_oAppObj, m_bRespectBrandVersionFilteringRule, m_oConfiguratorsToVersions);
            }
            else
            {
                SetupBrandPKVersionsAndDLLList((IConfigurator)IConfig, IConfig, versioninfo, gClientID, iBrandID, oDA,
                    m_oAppObj, m_bRespectBrandVersionFilteringRule, m_oConfiguratorsToVersions);
            }

            IConfig.CompiledPKDLLType = versioninfo.CompiledPKDLLType;
            IConfig.ConfiguratorType = versioninfo.ConfiguratorType;
            IConfig.CurrentVersion = versioninfo.Version;
            IConfig.CurrentVersionNumber = versioninfo.VersionNumber;
            IConfig.ConfiguratorID = versioninfo.ConfiguratorID;
            IConfig.PrivatePath = versioninfo.WorkingPath;
            IConfig.EnableTranslator = m_bEnableTranslator;
            IConfig.ParentWindowHandle = ParentWindowHandle;
            IConfig.AssessmentConfiguratorController = AssessmentConfiguratorController;

            // Preferences are applied to the data access object only when the host is not passing
            // user preferences itself.
            IConfig.SetPreferencesOnDataAccessObject = !PassingUserPreferences;

            // Now, set local information about configurator
            GetPaths(versioninfo, out var cfgDllPath, out var paradigmPlusConfigFilePath, out var overrideDllPath, out var overrideConfigFilePath);

            IConfig.OperatingPath = paradigmPlusConfigFilePath;

            IConfig.PKPath = paradigmPlusConfigFilePath;

            //Attribute current brand Id
            IConfig.CurrentBrandID = iBrandID;
            IConfig.DebugMode = DebugMode;
            IConfig.PKVersionNumber = GetPKVersionNumber(versioninfo);
            IConfig.LocalDataAccessType = (LocalDataAccessTypes)oCS.LocalDataAccessType;

            //Attribute current screen required flag
            IConfig.ScreensRequired = bScreensRequired;
            IConfig.EffectiveDate = dtEffectiveDate;
            IConfig.MarkupDate = m_dtMarkupDate;

            // Pass some information if we are running in a billable transaction
            if (m_oQuote != null)
            {
                IConfig.NextMinorLineNumber = m_oQuote.NextLineItemNumber;
                IConfig.PricingVersion = (PricingVersions)m_oQuote.GetSpecialHeaderDataInt("PricingVersion");
                IConfig.TestMode = m_oQuote.GetSpecialHeaderDataBool("TestMode");

                // Aggregates are computed before promotion information and the cloned quote are
                // built, so both see current totals.
                m_oQuote.ComputeAggregateValues();

                if (availableBrands == null)
                {
                    // Database access
                    availableBrands = oDA.GetAllBrands(false);
                }

                appliedPromos = m_oQuote.BuildTotalPromotionInformationForConfigurator(availableBrands, lineItemMaster?.LineItemMasterID ?? Guid.Empty);

                // Pass the information. (Use a clone so the configurator doesn't delete something that the host doesn't expect. Also strip out external data service
                // related items which cannot be serialized and can cause the IConfigurator remote call an issue.)
                IConfig.QuoteNoDomain = m_oQuote.SmartClone(false, false);
                IConfig.QuoteNoDomain.QuoteTemplateID = m_oQuote.QuoteTemplateID;
                IConfig.Token = m_oQuote.Token;

                // We set this always to quote.Brandsallowed, in case we are forcing callpd go down the quote brands allowed path even
                // if we were passed in a user that doesn't have brand restrictions.
                IConfig.BrandsAllowed = m_oQuote.BrandsAllowed;

                if (m_oProgrammingPoints != null)
                {
                    var param_getdiscounteffectivedate = new GetDiscountEffectiveDateParams(m_oAppObj, m_oQuote);
                    discountEffectiveDate = m_oProgrammingPoints.GetDiscountEffectiveDate(param_getdiscounteffectivedate);
                }
                else
                {
                    discountEffectiveDate = m_oQuote.GetDiscountEffectiveDate();
                }
            }
            else
            {
                // Set the effective date to today if there's no quote
                discountEffectiveDate = DateTime.Today;

                IConfig.PricingVersion = m_ePricingVersion;

                // We have known cases where the brand access is not set before hand, so log call paradigm this and just go for it.
                // Brand access checks can be skipped, e.g. for manufacturers.
                if (oLDA != null && oUser is { } && !SkipUserBrandAccessChecks)
                {
                    oLDA.GetUserBrandAccess(oUser.UserID, out var bBrandsAllowed, out var alBrandsAllowed);

                    // Apply brand allowed restrictions
                    if (!bBrandsAllowed)
                    {
                        // this means that the user has not allowed for all brands, so send over a list
                        // of brands allowed
                        IConfig.BrandsAllowed = alBrandsAllowed;
                    }
                }
            }

            if (oUser is not null)
            {
                // Set default choices
                IConfig.UserXML = oUser.ConfiguratorSecurityXML;
                IConfig.UserObjNoDomain = oUser;
                IConfig.CalculateDPRatings = oUser.ApplicationPreferences.CalculateDPRatings && oUser.ValidateSecurity("CalculateDPRatings");
            }

            // Pass the application configurator info
            if (m_oAppConfig is not null)
            {
                IConfig.AppConfigNoDomain = m_oAppConfig;
            }

            // Client data is sent only for a known client. A positive PK vendor ID sends
            // vendor-specific client info instead of the regular client, filter rule and vendor
            // mapping setup.
            if (gClientID != Guid.Empty)
            {
                if (PKVendorID != null && PKVendorID.Value > 0)
                {
                    GetPKVendorClientDBDataAccess(PKVendorID.Value, out var pkVendorInfo, out var vendorDA);
                    // If the vendor is not active or has no data access, no vendor data is sent
                    // and no error is raised.
                    if (pkVendorInfo is not null && vendorDA is not null)
                    {
                        var clientInfoForPKVendor = vendorDA.GetClientInformationPassedToConfigurator(gClientID, Guid.Empty, false, discountEffectiveDate.Date, false, new List<int>());
                        if (m_oProgrammingPoints is not null)
                        {
                            // Add 3143: run callparadigms programming point GetCustomDiscounts when processing vendor client
                            var getCustomDiscountsParam = new GetCustomDiscountsParameters(m_oQuote, m_oAppObj, oUser, clientInfoForPKVendor.Discounts, discountEffectiveDate.Date);
                            clientInfoForPKVendor.Discounts = m_oProgrammingPoints.GetCustomDiscounts(getCustomDiscountsParam).Discounts;
                        }

                        IConfig.SetPKVendorConfiguratorDataNoDomain(pkVendorInfo.BackendName,
                            new ConfiguratorInfoByPKVendor(clientInfoForPKVendor.ClientInfo,
                                clientInfoForPKVendor.Discounts,
                                clientInfoForPKVendor.Promotions,
                                null));
                    }
                }
                else
                {
                    if (availableBrands == null)
                    {
                        // Database access
                        availableBrands = oDA.GetAllBrands(false);
                    }

                    // Get the brand, if aplicable
                    var theBrand = lineItemMaster != null ? availableBrands.Find(cpb => cpb.BrandID == lineItemMaster.BrandID) : null;

                    // 3137 Run Configurator When Saving Information from the Shipping Dialog 
                    var runConfiguratorAfterShippingChanges = m_oAppConfig != null && m_oAppConfig.RunConfiguratorAfterShippingChanges;

                    SetupConfiguratorClientInfo(ref clientInfoForConfigurator, gClientID, m_gClientShipID,
                                                runConfiguratorAfterShippingChanges,
                                                m_oAppObj, oDA, m_oProgrammingPoints,
                                                oUser, m_oQuote, appliedPromos,
                                                discountEffectiveDate, lineItemMaster, theBrand, IConfig,
                                                false);

                    // set-up for the quote
                    UpdateClientInfoForConfiguratorFromQuoteCallParadigm(clientInfoForConfigurator, oShippingInfo,
                        sContactName, sContactID, alAdditionalDiscounts);

                    // pass info
                    var currentClientInfo = clientInfoForConfigurator.ClientInfo;
                    IConfig.ClientInfoNoDomain = currentClientInfo;
                    IConfig.AvailablePromotionsNoDomain = clientInfoForConfigurator.Promotions;
                    IConfig.AvailableDiscountsNoDomain = clientInfoForConfigurator.Discounts;
                    IConfig.WarrantiesAvailable = clientInfoForConfigurator.Warranties;

                    if (OverrideCPFRs != null)
                    {
                        IConfig.CentralizedProductFilterRulesNoDomain = OverrideCPFRs;
                    }
                    else if (oLDA != null)
                    {
                        // Populate these to support readonly mode
                        if (m_bReadOnly && lineItemMaster != null)
                        {
                            // use, but dont attempt to fall back to Latest Version
                            if (lineItemMaster.CentralizedProductFilterRuleVersion > 0)
                            {
                                var cpfrVersion = lineItemMaster.CentralizedProductFilterRuleVersion;
                                IConfig.CentralizedProductFilterRulesNoDomain = oLDA.LoadCentralizedProductFilterSets(
                                    currentClientInfo.ClientID, currentClientInfo.Groupings, cpfrVersion);
                            }
                        }
                        else
                        {
                            IConfig.CentralizedProductFilterRulesNoDomain = oLDA.LoadCentralizedProductFilterSets(
                                currentClientInfo.ClientID, currentClientInfo.Groupings);
                        }
                    }
                    else if (m_oAppObj is not null && m_oAppObj.RemoteDataAccessSQL is not null)
                    {
                        IConfig.CentralizedProductFilterRulesNoDomain = m_oAppObj.RemoteDataAccessSQL.LoadCentralizedProductFilterSets(
                            currentClientInfo.ClientID, currentClientInfo.Groupings, iBrandID);
                
                    }
                
                
                    SetupConfiguratorPKVendorClientInfo(activePKVendors, pkVendorClientMapping, gClientID, m_gClientShipID,
                                                        m_oAppObj, oDA, m_oProgrammingPoints,
                                                        oUser, m_oQuote, appliedPromos,
                                                        discountEffectiveDate, lineItemMaster, theBrand, IConfig,
                                                        false);
                }
            }

            IConfig.ApplicationObject = m_oAppObj;
            IConfig.ProgrammingPoints = ProgrammingPoints;

            IConfig.RunNomenclaturePKTest = runNomenclaturePKTest;

            // Only bother with loading the overlay if we:
            //  a) Need to actually load it
            //  b) Actually have prodnodes being generated
            if (loadImageOverlayRepository && m_oProgrammingPoints is not null)
            {
                //4020 - Apps are not handling the PP AppSettings
                var param_skiploadingimageoverlayrepro = new SkipLoadingImageOverlayRepositoryParam(m_oQuote);
                loadImageOverlayRepository = !m_oProgrammingPoints.SkipLoadingImageOverlayRepository(param_skiploadingimageoverlayrepro);
            }
            if (loadImageOverlayRepository && m_oAppObj is not null)
            {
                LoadProdNodeImageOverlayRepository(m_oAppObj);
                IConfig.ProdNodeImageOverlayRepository = ProdNodeImageOverlayRepository.Instance;
            }

            IConfig.UserConfigurationChanges = UserConfigurationChanges;

            var abConsumer = IConfig as IABTestConsumer;
            if ((abConsumer is not null) && (m_oQuote is not null) && (m_oAppObj is not null))
            {
                abConsumer.SetEvaluatedABTestCodes(m_oQuote.TestCodes.Clone());

                if (m_oAppObj is not null)
                {
                    abConsumer.SetABTestDefinitions(m_oAppObj.GetABTestDefinitions());

                    abConsumer.SetBroker(new ApplicationQuery.Broker.CachingBraberenQueryBroker(m_oAppObj,
                        m_oQuote, m_oProgrammingPoints));
                }
            }

            var paramList_initialize = new InitializeNoDomainParams();
            // The override config path is passed only when GetPaths reports an override base path.
            // Otherwise it is null and the configurator uses its default.
            paramList_initialize.ParadigmPlusConfigFileOverridePath = overrideConfigFilePath ? paradigmPlusConfigFilePath : null;

            if ((alPreferences is not null) && (PassPreferences))
            {
                // Preferences are deep-copied so the configurator cannot change the host's list.
                paramList_initialize.PreferencesList = alPreferences.CloneMe(true);
            }

            // Setup configurator, and let it go
            IConfig.InitializeNoDomain(paramList_initialize);
            UpdatePKLastAccessed(versioninfo.Version, IConfig.OperatingPath, versioninfo.PKVersion);
        }

        private void GetPKVendorClientDBDataAccess(int PKVendorID, out PKVendor PKVendorInfo, out IDataAccess.IDataAccess PKVendorDataAccess)
        {
            PKVendorInfo = null;
            PKVendorDataAccess = null;
            // The first active vendor with a matching ID wins. Both outputs remain null when none
            // matches.
            foreach (var info in oDA.GetActivePKVendors(true))
            {
                if (info.ID.Equals(PKVendorID))
                {
                    PKVendorInfo = info;
                    PKVendorDataAccess = oDA.GetPKVendorDataAccess(info);
                    break;
                }
            }
        }

        /// <summary>
        /// Given a configurator with specified version, populates it with PK versions if applicable.
        /// </summary>
        public static void SetupBrandPKVersionsAndDLLList(IConfigurator IConfig,
            IConfiguratorNoDomain IConfigND,
            ConfiguratorStruct versioninfo, Guid gClientID, int iBrandID,
            IDataAccess.IDataAccess da,
        clsApplicationObject appObject,
            bool respectBrandVersionFilteringRule,
        Hashtable configuratorsToVersions)
        {
            bool foundIt = false;

            // Brand version filtering applies only to the client's part catalog configurator, with
            // a known client, a non-negative PK version and filtering rules enabled. In every
            // other case foundIt stays false and the fallback list below is used.
            if (gClientID != Guid.Empty &&
                versioninfo.ConfiguratorType == (int)ConfiguratorTypes.ClientsPartKatalog &&
                versioninfo.PKVersion >= 0 && appObject is not null && da.CatalogVersionFilteringRulesEnabled)
            {
                if (respectBrandVersionFilteringRule)
                {
                    // Check brand filtering/restriction, which overrides version filtering
                    List<VersionFilterRule> rules = new List<VersionFilterRule>();

                    // Cached rules are used when the application object holds any. If the cache is
                    // non-empty but has no entry for this client, rules stays an empty list and
                    // the database is not queried.
                    if (appObject is not null && appObject.CurrentBrandVersionFilterRules is not null && appObject.CurrentBrandVersionFilterRules.Count > 0)
                    {
                        foreach (Guid guid in appObject.CurrentBrandVersionFilterRules.Keys)
                        {
                            if (gClientID.Equals(guid))
                            {
                                rules = appObject.CurrentBrandVersionFilterRules[guid];
                                break;
                            }
                        }
                    }
                    else
                    {
                        // this will almost never happen, since we group this call
                        rules = da.GetBrandVersionFilteringRules(gClientID, TormeVex.VersionType.PK);
                    }

                    var configuratorInstanceForCurrentVersion = (ConfiguratorStruct)null;

                    if ((configuratorsToVersions is not null) && configuratorsToVersions.ContainsKey(versioninfo.ConfiguratorID))
                    {
                        configuratorInstanceForCurrentVersion = (ConfiguratorStruct)configuratorsToVersions[versioninfo.ConfiguratorID];
                    }
                    else
                    {
                        foreach (ConfiguratorStruct config in da.GetAllConfigurators(false))
                        {
                            if (config.ConfiguratorID == versioninfo.ConfiguratorID)
                            {
                                configuratorInstanceForCurrentVersion = config;
                                break;
                            }
                        }
                    }

                    // The version counts as the client default when no stored configurator is
                    // found, or when the stored PK version matches the requested one.
                    bool thisConfiguratorVersionIsClientDefault = (configuratorInstanceForCurrentVersion is null ||
                                                                   configuratorInstanceForCurrentVersion.PKVersion == versioninfo.PKVersion);

                    bool thisBrandConfiguratorVersionIsBrandDefault = false;

                    if (iBrandID >= 0)
                    {
                        foreach (VersionFilterRule rule in rules)
                        {
                            if (rule.BrandID == iBrandID)
                            {
                                thisBrandConfiguratorVersionIsBrandDefault = (rule.BrandVersion == versioninfo.PKVersion);
                                break;
                            }
                        }
                    }

                    foundIt = true;

                    // A version that is neither the client default nor the brand default is
                    // accepted only for a real brand that has its own DLL list file. Otherwise the
                    // method falls back to the plain brand/PK version list.
                    if (!thisConfiguratorVersionIsClientDefault && !thisBrandConfiguratorVersionIsBrandDefault)
                    {
                        if (iBrandID < 0)
                        {
                            foundIt = false;
                        }
                        else if (!da.PKBrandHasDLLListFile(versioninfo.ConfiguratorID, versioninfo.PKVersion, iBrandID))
                        {
                            // NOTE: this means that we cannot rely on empty lists from version filtering rules to be recorded as accurate, since
                            //       we are attempting to populate a version filtering rule empty list with the version number. CallParadigm will
                            //       do this, and will still work with this retrieved data.

                            foundIt = false;
                        }
                    }

                    // Now create list of brand version specifications ...
                    if (foundIt)
                    {
                        foreach (VersionFilterRule rule in rules)
                        {
                            // For the current brand on a non-default version, the requested PK and
                            // configurator versions replace the rule's values. Every other brand
                            // keeps its rule values.
                            if (rule.BrandID == iBrandID && !thisConfiguratorVersionIsClientDefault)
                            {
                                // 5/4/2012 3821 Replace Concatenated String Brand & PKVersion.
                                IConfig.AddBrandPKVersion(rule.BrandID, versioninfo.PKVersion);
                                IConfig.AddBrandConfiguraotrVersion(rule.BrandID, versioninfo.Version);
                            }
                            else
                            {
                                // 5/4/2012 3821 Replace Concatenated String Brand & PKVersion.
                                IConfig.AddBrandPKVersion(rule.BrandID, rule.BrandVersion);
                                IConfig.AddBrandConfiguraotrVersion(rule.BrandID, rule.VersionID);
                            }
                        }
                    }
                }
            }

            // Fallback path. The brand/PK versions cached on versioninfo are preferred over a
            // database lookup. The no-domain interface receives PKDLLInfo, while the domain
            // interface receives PKVersionXML.
            if (!foundIt)
            {
                // 5/4/2012 3821 Replace Concatenated String Brand & PKVersion.
                // Populate these using the cached instance of the configurator from version selection

                if (versioninfo.BrandPKVersionInformation is not null)
                {
                    foreach (int brand in versioninfo.BrandPKVersionInformation.Keys)
                    {
                        IConfig.AddBrandPKVersion(brand, versioninfo.BrandPKVersionInformation[brand]);
                    }
                }
                else
                {
                    // Populate these by retrieving them
                    var cpVersions = da.GetBrandPKVersions(versioninfo.ConfiguratorType, versioninfo.PKVersion);

                    foreach (var kvp in cpVersions)
                    {
                        IConfig.AddBrandPKVersion(kvp.Key, kvp.Value);
                    }
                }

                if (IConfigND is not null)
                {
                    IConfigND.PKVersionXMLNoDomain = versioninfo.PKDLLInfo;
                }
                else
                {
                    IConfig.PKVersionXML = versioninfo.PKVersionXML;
                }
            }
        }

        /// <summary>
        /// This method pulls a reduced set of promotions that need to be pre-loaded whenever we launch the configurator so that
        /// the line item has all of the necessary information. It is only used in this context.
        /// </summary>
        public static List<int> PreloadForcedPromotions(clsQuotation quote, clsApplicationObject appObject, clsLineItemMaster lineItemMaster)
        {
            // The quote's forced promotion (ID above zero) comes first. For manufacturer users on
            // a quote that has been ordered (FirstOrderDate is set), every promotion applied on
            // the line is added as well. Duplicates are not removed.
            var promotionsToPreload = new List<int>();

            // 1. Manufacturers can load the forced promotions from all lines within a quote. Also load any promotions 
            //    forced on the quote here as well.
            if ((quote is not null))
            {
                if (quote.PromotionID > 0)
                {
                    promotionsToPreload.Add(quote.PromotionID);
                }

                if (lineItemMaster is not null && appObject is not null && appObject.User is not null && appObject.User.Manufacturer && quote is not null && quote.FirstOrderDate > DateTime.MinValue)
                {
                    // Load the promotions
                    var appliedPromotions = lineItemMaster.GetAllAppliedPromotions();
                    if (appliedPromotions is not null)
                    {
                        foreach (int promotionId in appliedPromotions.GetPromotionIDs())
                        {
                            promotionsToPreload.Add(promotionId);
                        }
                    }
                }
            }

            return promotionsToPreload;
        }

        private void UpdatePKLastAccessed(Guid versionID, string configuratorPath, int pkVersion)
        {
            // 50531: Make a switch to implement a new way for logging like this: if within a terminal server, and if using assembly resolver, then
            // add something to configuratorpath down here to create file called PK#/pk_access.txt (in the shared) folder and add a single word to it change the word date 
            if ((m_oAppConfig != null) && m_oAppConfig.UseSharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
            {
                var accessFile = configuratorPath + @"\" + "pk" + pkVersion.ToString() + @"\" + "pk_access.txt";

                // Use try/catch to write to this file, since StreamWriter can not be created if a user does not have rights to this shared directory.  
                // Not being able to write does not warrant throwing an exception.
                TryWriteFile(accessFile, DateTime.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture));
                return;
            }

            if (oLDA is not null)
            {
                oLDA.UpdatePKLastAccessed(versionID);
            }
        }

        /// <summary>
        /// Overwrites the file with one line. Every failure, including a failed close, is ignored,
        /// so callers cannot tell whether the write happened.
        /// </summary>
        private void TryWriteFile(string fileName, string data)
        {
            StreamWriter stream = null;

            try
            {
                stream = new StreamWriter(fileName, false);
                stream.WriteLine(data);
            }
            catch
            {

            }
            finally
            {
                try
                {
                    if (stream is not null)
                    {
                        stream.Close();
                    }
                }
                catch
                {
                }
            }
        }
        private IConfigurator CreateConfigurator(ConfiguratorStruct versioninfo, out AppDomain dom)
        {
            dom = null;
            var useCustomBuildPath = false;
            // UseAppDomain may set useCustomBuildPath, but that value is not used here.
            if (UseAppDomain((ConfiguratorTypes)versioninfo.ConfiguratorType, versioninfo.Version, (IncrementalPKTypes)versioninfo.IncrementalPKType, ref useCustomBuildPath))
            {
                return CreateConfiguratorInAppDomain(versioninfo, out dom);
            }
            else
            {
                return CreateConfiguratorWithoutAppDomain<IConfigurator>(versioninfo);
            }
        }

        private IConfiguratorNoDomain CreateConfigurator(ConfiguratorStruct versioninfo)
        {
            return CreateConfiguratorWithoutAppDomain<IConfiguratorNoDomain>(versioninfo);
        }

        /// <summary>
        /// Creates the assembly resolver in the new domain before the configurator itself, so the
        /// configurator's dependencies can be found in the CallParadigm folder and the other
        /// configurators' working paths. Swapping these two CreateInstanceFrom calls would make the
        /// configurator bind before any resolver is in place.
        /// </summary>
        private IConfigurator CreateConfiguratorInAppDomain(ConfiguratorStruct versioninfo, out AppDomain dom)
        {
            dom = null;
            GetPaths(versioninfo, out var cfgDllPath, out _, out var overrideDllPath, out _);

            var assemblyFullPath = Path.Combine(cfgDllPath, versioninfo.AssemblyName);
            var className = versioninfo.ClassToLoad == ConfiguratorClasses.PrototypePK ? versioninfo.SecondaryClassName : versioninfo.ClassName;

            var callParadigmPath = new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName;

            object newCfg = null;
            Exception innerException = null;

            try
            {
                var info = new AppDomainSetup();
                info.ApplicationBase = cfgDllPath;

                dom = AppDomain.CreateDomain("Configurator" + Guid.NewGuid(), null, info);
                var arguments = new object[] { callParadigmPath, GetWorkingPathsFromAllConfigurators(versioninfo.WorkingPath) };
                dom.CreateInstanceFrom(assemblyFullPath, className + "AssemblyResolver", false, BindingFlags.Default, null, arguments, null, null);
                newCfg = dom.CreateInstanceFrom(assemblyFullPath, className).Unwrap();

                // Change this to better indicate versions used
                if (newCfg is not null)
                {
                    var cfg = (IConfigurator)newCfg;
                    cfg.DestoryControlsInDispose = true;
                    return cfg;
                }
            }
            catch (Exception ex)
            {
                innerException = ex;
            }

            // The message picks the failing stage by what is still null. A null domain means the
            // domain was never created, a null instance means creation failed, and otherwise the
            // cast to IConfigurator failed.
            string detailedMessageFormat;

            if (dom is null)
            {
                detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForAppDomain;
            }
            else if (newCfg is null)
            {
                detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForClassInAppDomain;
            }
            else
            {
                detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForCastInAppDomain;
            }

            var detailedMessage = string.Format(detailedMessageFormat, cfgDllPath, callParadigmPath, className,
                nameof(IConfigurator));

            // A half-built domain is unloaded before throwing. The out parameter is reset to null,
            // so callers never receive a domain that is already unloaded. Unload errors are
            // swallowed so they cannot hide the original load failure.
            if (dom is not null)
            {
                try
                {
                    AppDomain.Unload(dom);
                }
                catch
                {
                }

                dom = null;
            }

            throw new ApplicationException(detailedMessage, innerException);
        }

        private T CreateConfiguratorWithoutAppDomain<T>(ConfiguratorStruct versioninfo) where T : class
        {
            GetPaths(versioninfo, out var dllPath, out _, out var overrideDllPath, out _);

            bool isAssemblyPath;
            string assemblyPath;

            // With an override base path, the assembly is loaded by full file path through
            // LoadFrom. Otherwise the working path is added as a private bin path and the assembly
            // is loaded by name, which is why a trailing ".dll" is stripped. For example,
            // "Cfg.dll" becomes "Cfg".
            if (overrideDllPath)
            {
                assemblyPath = Path.Combine(dllPath, versioninfo.AssemblyName);
                isAssemblyPath = true;
            }
            else
            {
                isAssemblyPath = false;
                PrivateBinPathManager.AddPrivateBinPath(versioninfo.WorkingPath);
                assemblyPath = versioninfo.AssemblyName;

                if (assemblyPath.EndsWith(".dll", StringComparison.InvariantCultureIgnoreCase))
                {
                    assemblyPath = assemblyPath.Substring(0, assemblyPath.Length - 4);
                }
            }

            string className = versioninfo.ClassToLoad == ConfiguratorClasses.PrototypePK ? versioninfo.SecondaryClassName : versioninfo.ClassName;

            // Create configurator using reflection, this will allow me to avoid referencing BaseDLL's from CallParadigm
            // This is also being done so if any of the objects().things being references in the baseDLL at run time are missing
            // or can't be bound to then a meaningful error message can be shown to user which would help them to resolve the issue

            Exception innerException = null;
            Assembly asm = null;
            object newCfg = null;

            try
            {
                asm = isAssemblyPath ? Assembly.LoadFrom(assemblyPath) : Assembly.Load(assemblyPath);

                if (asm != null)
                {
                    newCfg = asm.CreateInstance(className, true);

                    if (newCfg != null)
                    {
                        return (T)newCfg;
                    }
                }
            }
            catch (Exception ex)
            {
                innerException = ex;
            }

            string detailedMessageFormat;

            if (asm == null)
            {
                if (isAssemblyPath)
                    detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForAssemblyPath;
                else
                    detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForAssemblyName;
            }
            else if (newCfg == null)
            {
                if (isAssemblyPath)
                    detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForClassInAssemblyPath;
                else
                    detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForClassInAssemblyName;
            }
            else if (isAssemblyPath)
            {
                detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForCastInAssemblyPath;
            }
            else
            {
                detailedMessageFormat = CallParadigmResources.Strings.LoadFailedMessageForCastInAssemblyName;
            }

            // The format arguments are the assembly path or name, the working path, the class, the
            // loaded location (null if loading failed) and the expected interface name.
            var detailedMessage = string.Format(detailedMessageFormat, assemblyPath,
                                                versioninfo.WorkingPath, className, asm?.Location, typeof(T).Name);

            throw new ApplicationException(detailedMessage, innerException);
        }

        private void RetrieveConfigurator(ConfiguratorStruct versioninfo,
        out IConfiguratorNoDomain configuratorNoDomain, out IConfigurator configurator, out AppDomain domain)
        {
            var useAppDomain = UseAppDomainInterface(versioninfo);

            // This must run before any creation, so an unusable domain setup fails before anything
            // is loaded.
            ThrowIfUnableToUseAppDomain(useAppDomain);

            if (useAppDomain)
            {
                configuratorNoDomain = null;
                domain = null;
                configurator = RetrieveConfigurator(versioninfo, ref domain);
            }
            else
            {
                configurator = null;
                domain = null;
                configuratorNoDomain = RetrieveConfigurator(versioninfo);
            }
        }

        /// <summary>
        /// When caching is enabled, the first configurator created is reused for every later call,
        /// whatever versioninfo is passed. In that case dom is left untouched.
        /// </summary>
        private IConfigurator RetrieveConfigurator(ConfiguratorStruct versioninfo, ref AppDomain dom)
        {
            if (ConfiguratorCachingEnabled && (CurrentConfigurator is not null))
                return CurrentConfigurator;

            var cfg = CreateConfigurator(versioninfo, out dom);

            if (ConfiguratorCachingEnabled)
                CurrentConfigurator = cfg;

            return cfg;
        }

        private IConfiguratorNoDomain RetrieveConfigurator(ConfiguratorStruct versioninfo)
        {
            if (ConfiguratorCachingEnabled && (CurrentConfiguratorNoDomain is not null))
                return CurrentConfiguratorNoDomain;

            var cfg = CreateConfigurator(versioninfo);

            if (ConfiguratorCachingEnabled)
                CurrentConfiguratorNoDomain = cfg;

            return cfg;
        }

        /// <summary>
        /// A BrabeRen override path takes precedence over DebugAppPath, which takes precedence
        /// over this assembly's folder. Both override flags are set together. The PK path always
        /// equals the DLL path.
        /// </summary>
        private void GetPaths(ConfiguratorStruct versioninfo, out string dllPath, out string pkPath,
            out bool overrideDllPath, out bool overrideConfigFilePath)
        {
            string sBasePath;

            // Check for a braberen override path first. This is important in BrabeRen connected
            // deployments where Call* applications need to locate configurator DLLs that have been
            // relocated to an edit sandbox.
            if (!string.IsNullOrEmpty(BrabeRenOverridePath))
            {
                overrideDllPath = true;
                overrideConfigFilePath = true;
                sBasePath = BrabeRenOverridePath;
            }
            else if ((m_oAppConfig is not null) && !String.IsNullOrEmpty(m_oAppConfig.DebugAppPath))
            {
                overrideDllPath = true;
                overrideConfigFilePath = true;
                sBasePath = m_oAppConfig.DebugAppPath;
            }
            else
            {
                overrideDllPath = false;
                overrideConfigFilePath = false;
                sBasePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            }

            dllPath = Path.Combine(sBasePath, versioninfo.WorkingPath);
            pkPath = dllPath;
        }

        /// <summary>
        /// Gathers the working paths of all known configurators except the given one, for the
        /// assembly resolver in a new domain. Paths repeated among the other configurators are not
        /// merged.
        /// </summary>
        private List<string> GetWorkingPathsFromAllConfigurators(string excludedPath)
        {
            var paths = new List<string>();

            if (m_oConfiguratorsToVersions is not null)
            {
                foreach (ConfiguratorStruct versionInfo in m_oConfiguratorsToVersions.Values)
                {
                    // If we are using the same path as the incoming excludedPath which is part of versioninfo
                    // we dont need to add it a second time.
                    if (excludedPath != versionInfo.WorkingPath)
                        paths.Add(versionInfo.WorkingPath);
                }
            }

            return paths;
        }

        private void UpdateLIs(clsLineItemMaster oIM, Guid gClientID, bool KeepPrices, bool KeepCustomerPrices)
        {
            if (oIM == null)
                return;

            // Lines marked for update are removed, updated and reinserted at the same index, so
            // the loop position and order are kept. The flag is cleared so each line is updated
            // once, except for alternate cross-reference products, which must be updated on every
            // pass.
            for (int i = 0; i < oIM.LineItemCount(); i++)
            {
                clsLineItem oLI = (clsLineItem)oIM.LineItems[i];

                if (oLI.UpdateLine)
                {
                    // Only want to update this line 1x
                    oIM.LineItems.Remove(oLI);

                    UpdateLI(ref oLI, gClientID, KeepPrices, KeepCustomerPrices, oIM.BrandID, null);

                    if (oLI.ConfiguratorType != ConfiguratorTypes.AlternatesXrefProduct)
                    {
                        // #3268 Alternate Xref products that have been cloned need to get updated each time.
                        oLI.UpdateLine = false;
                    }

                    oIM.LineItems.Insert(i, oLI);
                }
                else
                {
                    UpdateLI(ref oLI, gClientID, KeepPrices, KeepCustomerPrices, oIM.BrandID, null);
                }
            }
        }

        /// <summary>
        /// Configurators are disposed only when caching is off. A cached instance must stay alive
        /// for reuse.
        /// </summary>
        private void CleanupIfNeeded(IConfiguratorNoDomain configuratorNoDomain,
            IConfigurator configurator, AppDomain domain)
        {
            if (!ConfiguratorCachingEnabled)
            {
                if (configurator is not null || domain is not null)
                    Cleanup(configurator, domain);

                if (configuratorNoDomain is not null)
                    Cleanup(configuratorNoDomain);
            }
        }

        /// <summary>
        /// Dispose runs before the domain unload, because the proxy cannot be used once its domain
        /// is gone. The query broker is disposed on every cleanup, even when no configurator or
        /// domain is passed.
        /// </summary>
        private void Cleanup(IConfigurator IConfig, AppDomain dom)
        {
            if (IConfig is not null)
                IConfig.Dispose();

            if (m_oAppDomainQueryBroker is not null)
            {
                m_oAppDomainQueryBroker.Dispose();
            }

            // Make sure to clean up
            if (dom is not null)
            {
                System.AppDomain.Unload(dom);
                CurrentConfiguratorNoDomain = null;
            }
        }

        private void Cleanup(IConfiguratorNoDomain IConfig)
        {
            if (IConfig is not null)
                IConfig.Dispose();
        }

        /// <summary>
        /// Either configurator or both may be null. Each non-null one is handled through its own
        /// overload.
        /// </summary>
        private void UpdateStateAfterConfigurator(IConfiguratorNoDomain configuratorNoDomain, IConfigurator configurator,
            bool checkForceQuoteSpecialOrderApproval)
        {
            if (configurator is not null)
            {
                UpdateStateAfterConfigurator(configurator, checkForceQuoteSpecialOrderApproval);
            }

            if (configuratorNoDomain is not null)
            {
                UpdateStateAfterConfigurator(configuratorNoDomain, checkForceQuoteSpecialOrderApproval);
            }
        }

    }
}
