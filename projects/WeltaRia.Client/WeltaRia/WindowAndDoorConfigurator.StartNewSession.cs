/*
 * Starts, edits and restores configuration sessions, and builds new line items from EDI data, from
 * quick codes or from a single interactive run. The three session starters each stamp a fresh
 * session id on the shared configurator app object and its performance data. Each then goes
 * through CreateSessionParameters, which gathers the configurator's instance state into one
 * ConfigurationSessionParameters object before a ConfigurationSession is built from it. The parts
 * helpers build a parts data access, local or remote, that session parameters can be initialised
 * with. The line-item methods fill a window group and convert it to a clsLineItemMaster. They hand
 * results back through ref parameters or the params object, and the return code field decides
 * success on the single-line path.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Windows;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.ClientDataExchange;
using TormeVex.Constants;
using TormeVex.Messaging;
using TormeVex.Other;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using TormeVex.UI;
using TormeVex.Utils.Security;
using TormeVex.WebServiceGateway;
using ZALDETIA.Configurator;
using ZALDETIA.DataAccess;
using ZALDETIA.ErrorNotifier;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ZALRAZO;
using WeltaRia.ZALRAZO.Classes;
using WeltaRia.EA;
using WeltaRia.EDI;
using WeltaRia.ErrorNotifier;
using WeltaRia.ICA;
using WeltaRia.Layout;
using WeltaRia.ProductCatalog;
using WeltaRia.ProgrammingPoints;
using WeltaRia.RC;
using WeltaRia.Sections;
using WeltaRia.UserSecurity;
using WeltaRia.UserSecurity.Classes;
using ZALDETIA.Parts.Parts2;
using ZALDETIA.Parts.Parts2.Interfaces;
using ZALDETIA.PartsConfigurator;
using ZALDETIA.Programming;
using ZALDETIA.Services.CommonDataStructures;
using ZALDETIA.Services.MessageSchema.MessageBodyParts;
using ZALDETIA.Services.PricingService.Request;
using ZALDETIA.Services.PricingService.Response;
using ZALDETIA.Services.PricingService.Shared;
using ZALDETIA.Services.ProductSelectionService.Returns;
using ZALDETIA.User;
using ZALDETIA.Utility.Logger;
using ZALDETIA.Windows;
using ZALDETIA.WindowSeries;
using Category = WeltaRia.BusinessLogic.Category;
using EUnitType = WeltaRia.BusinessLogic.EUnitType;

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator,
        IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {
        #region PP2 Configurator Methods

        /// <summary>
        /// Builds a session for adding a new line. There is no line being edited and no window
        /// group yet, so both go to CreateSessionParameters as null. CreateSessionParameters takes
        /// neither the steps flag nor the product list selections, so both are set on the
        /// parameters afterwards. The session is created in the Add context.
        /// </summary>
        public ConfigurationSession StartNewSession(
            clsLineItemMaster baseLine,
            TouchQuoteParameters touchQuoteParams,
            ProductListSelectionParameters productListParams,
            bool usingSteps,
            bool usingProductList,
            GlobalChangeList preferences,
            PresetDimensionParameters presetDimensionParams,
            bool skipTryAnswerProductSelectionWhenNoChoice
            )
        {
            // A new id is made on every session start, and copying it into the performance data
            // ties timing records to this session, so records from separate sessions stay apart.
            m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
            ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

            var sessionParams = CreateSessionParameters(baseLine, null, null, addingStandard:false, addingWindowSetStandard:false, allowMultiSelect:false, touchQuoteParams:touchQuoteParams, usingProductList:usingProductList, preferences:preferences, presetDimensionParams:presetDimensionParams, skipTryAnswerProductSelectionWhenNoChoice:skipTryAnswerProductSelectionWhenNoChoice);

            sessionParams.IsStepsConfigurator = usingSteps;
            // Selections are loaded through the configurator's data access dictionary from the
            // given product list parameters. Of the three session starters, only this one sets
            // initial product list selections.
            sessionParams.InitialProductListSelections = BusinessLogicProductLists.LoadProductListSelections(
                productListParams, m_dctDataAccess);

            ConfigurationSession session = new ConfigurationSession(sessionParams, ConfigurationSessionContexts.Add);
            return session;
        }

        /// <summary>
        /// Opens an existing line for editing. The line must belong to the brand the configurator
        /// is currently on. Otherwise an ArgumentException is thrown before any state changes, so
        /// the session id stays as it was.
        /// </summary>
        public ConfigurationSession StartEditSession(clsLineItemMaster lineToEdit,
            TouchQuoteParameters touchQuoteParams, clsLineItemMaster baseLine, bool usingSteps, bool usingProductList,
            GlobalChangeList preferences)
        {
            if (lineToEdit.BrandID != CurrentBrandID)
            {
                throw new ArgumentException("Line's brand does not match the configurator's current brand.");
            }
            m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
            ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

            // The line is turned into a window group (not for copy, assessment type Unknown), and
            // pre-edit processing runs on that group before it is stored in the parameters, so the
            // session starts from the processed group.
            var windowGroup = ConvertExistingLIMToWG(lineToEdit, false, TQWinAssessmentTypes.Unknown);
            BusinessLogicDEC.PerformPreEditProcessing(windowGroup);

            // Edit sessions pass no preset dimensions and never skip the product selection step
            // when there is no choice.
            var sessionParams = CreateSessionParameters(baseLine, lineToEdit, windowGroup, addingStandard: false, addingWindowSetStandard: false, allowMultiSelect: false, touchQuoteParams: touchQuoteParams, usingProductList: usingProductList, preferences: preferences, presetDimensionParams: null, skipTryAnswerProductSelectionWhenNoChoice: false);

            sessionParams.IsStepsConfigurator = usingSteps;

            ConfigurationSession session = new ConfigurationSession(sessionParams, ConfigurationSessionContexts.Edit);

            return session;
        }

        /// <summary>
        /// Rebuilds a session from a byte array saved earlier. lineToEdit is optional. With null,
        /// no brand check runs and the window group stays null. With a line, the same brand check,
        /// conversion and pre-edit processing as in StartEditSession apply.
        /// </summary>
        public ConfigurationSession RestoreSession(
            clsLineItemMaster baseLine,
            clsLineItemMaster lineToEdit,
            byte[] savedState,
            bool usingSteps,
            bool usingProductList)
        {
            if (lineToEdit != null && lineToEdit.BrandID != CurrentBrandID)
            {
                throw new ArgumentException("Line's brand does not match the configurator's current brand.");
            }
            m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
            ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

            AWindowGroup windowGroup = null;
            if (lineToEdit != null)
            {
                windowGroup = ConvertExistingLIMToWG(lineToEdit, false, TQWinAssessmentTypes.Unknown);
                BusinessLogicDEC.PerformPreEditProcessing(windowGroup);
            }

            // Touch quote parameters and preferences go in as null here, and the session is built
            // from the saved state instead of from a context value.
            var sessionParams = CreateSessionParameters(baseLine, lineToEdit, windowGroup, addingStandard: false, addingWindowSetStandard: false, allowMultiSelect: false, touchQuoteParams: null, usingProductList: usingProductList, preferences: null, presetDimensionParams: null, skipTryAnswerProductSelectionWhenNoChoice: false);
            sessionParams.IsStepsConfigurator = usingSteps;
            ConfigurationSession session = new ConfigurationSession(sessionParams, savedState);
            return session;
        }

        /// <summary>
        /// Gathers the configurator's instance fields together with the caller's arguments into one
        /// new parameters object. These fields include the quote, data access, token, display
        /// settings, programming points and performance data. All three session starters come
        /// through here, so a value a session needs from the configurator is added in this one
        /// place. Callers then set flags such as IsStepsConfigurator on the returned object.
        /// </summary>
        private ConfigurationSessionParameters CreateSessionParameters(
            clsLineItemMaster baseLIM,
            clsLineItemMaster editLIM,
            AWindowGroup windowGroup,
            bool addingStandard,
            bool addingWindowSetStandard,
            bool allowMultiSelect,
            TouchQuoteParameters touchQuoteParams,
            bool usingProductList,
            GlobalChangeList preferences,
            PresetDimensionParameters presetDimensionParams,
            bool skipTryAnswerProductSelectionWhenNoChoice
            )
        {
            var sessionParams = new ConfigurationSessionParameters(
                baseLIM: baseLIM,
                editLIM: editLIM,
                configAppObject: m_ConfigAppObject,
                quote: m_oQuote,
                allowMultiSelect: allowMultiSelect,
                screensRequired: bScreensRequired,
                odataAccess: oDA,
                dataAccess: m_dctDataAccess,
                token: m_sToken,
                displayMeasurementType: NumericDisplayParameters.DisplayMeasurementType,
                fractionTolerance: NumericDisplayParameters.FractionTolerance,
                revertToConfigDefaultValues: KeepOverRidePricing,
                revertToCustomerPricing: KeepOverriddenCustomerPricing,
                configuratorVersion: GetConfiguratorVersion(),
                isDealerQuoteLine: m_bIsDealerQuoteLine,
                nextMinorLineNumber: m_iNextMinorLineNumber,
                noClientStockUnits: m_NoClientStockUnits,
                addingStandard: addingStandard,
                addingWindowSetStandard: addingWindowSetStandard,
                readOnly: bReadOnly,
                applicationObject: ApplicationObject,
                programmingPoints: ProgrammingPoints,
                preferenceGroupsConfiguration: PreferenceGroupsConfiguration,
                preferenceGroupsConfigurationXML: PreferenceGroupsConfigurationXML,
                applicationConfiguration: m_oAppConfigCP,
                windowGroup: windowGroup,
                performance: ConfigurationSessionPerformanceData,
                remote: bRemote,
                clientInfo: oClientInfo,
                specialOrderUnit: bSpecialOrderUnit,
                touchQuoteParams: touchQuoteParams,
                userConfigurationChanges: UserConfigurationChanges,
                prodNodeImageOverlayRepository: ProdNodeImageOverlayRepository,
                usingProductList: usingProductList,
                preferences: preferences,
                presetDimensionParams: presetDimensionParams,
                skipTryAnswerProductSelectionWhenNoChoice: skipTryAnswerProductSelectionWhenNoChoice
                );

            // this needs to stay here for the Add From Quick Code Drawings
            sessionParams.UpdateAssessmentBasedOnConfiguration = UpdateAssessmentBasedOnConfiguration;

            return sessionParams;
        }

        /// <summary>
        /// Prepares parts support on the session parameters, and only when CanAddParts is true;
        /// otherwise the parameters are left untouched. The order matters. PrepareAppConfigCP runs
        /// before PartsAppConfig is built from m_oAppConfigCP, and the parts data access is built
        /// from that PartsAppConfig before both go into InitializeParts.
        /// </summary>
        private void InitializePartsForConfigurationSession(ConfigurationSessionParameters sessionParams)
        {
            if (CanAddParts)
            {
                // The install root is derived from the app path. For an AppPath of
                // C:\App\Configurators\PP\PP1, the lower-cased text c:\app\configurators\pp\pp1
                // loses its \configurators\pp\pp1 segment to become c:\app, and Path.Combine then
                // gives c:\app\Configurators\PT\PT1. Lower-casing first lets the replace match
                // whatever the case of the path. A path without that segment is kept whole, and
                // the parts folder is appended to it.
                string configuratorInstallationDrive = Path.Combine(ConfigAppObject.AppPath.ToLowerInvariant().Replace(@"\configurators\pp\pp1", ""), @"Configurators\PT\PT1");

                bool useProjectsFolder = false;

                string partImagesPhysicalPath = string.Empty;
                if (useProjectsFolder)
                {
                    partImagesPhysicalPath = GeneralConstants.DEBUGProjectsDirectory + @"Zaldetia\Configurators\Parts\Configurator\Images\";
                }
                else
                {
                    // Continuing the example, images are looked up under
                    // c:\app\Configurators\PT\PT1\pk1\Images\.
                    partImagesPhysicalPath = Path.Combine(configuratorInstallationDrive, @"pk1\Images\");
                }

                // Without a user object, the installable-flag comparison is off. With one, it
                // follows the PartsLineShowInstallableFlag security right.
                var compareVolumeParts = (m_oUser != null) ? m_oUser.ValidateSecurity("PartsLineShowInstallableFlag") : false;

                PrepareAppConfigCP();

                PartsAppConfig partsAppConfig = new PartsAppConfig(useProjectsFolder, configuratorInstallationDrive, m_oAppConfigCP);

                var partsDataAccess = GetPartsDA(useProjectsFolder, partsAppConfig, configuratorInstallationDrive);

                sessionParams.InitializeParts(CanAddParts, partsAppConfig, partsDataAccess, partImagesPhysicalPath, compareVolumeParts);
            }
        }

        /// <summary>
        /// Creates the parts data access: remote when the configurator runs remotely, otherwise
        /// local against a parts database file. Both branches pass the same settings to Initialize.
        /// Only the concrete type and the connection value differ: the SQL Server connection string
        /// from PartsAppConfig when remote, and a database path when local.
        /// </summary>
        private ZALDETIA.PartsConfigurator.Data.IDataAccess GetPartsDA(bool useProjectsFolder, PartsAppConfig partsAppConfig, string partsOperationPath)
        {
            ZALDETIA.PartsConfigurator.Data.IDataAccess partsDataAccess = null;

            // The brand list stays empty unless brands are enabled in the parts config. In that
            // case it holds one entry per product-selection brand, found in the app config's brand
            // list by that brand's current id.
            var enabledBrands = new BrandList();
            if (partsAppConfig.EnableBrands)
            {
                foreach (IAppDataAccess appDataAccess in m_dctDataAccess.ProductSelectionBrands)
                {
                    enabledBrands.Add(this.oDA.ParadigmPlusAppConfig.Brands.Find(appDataAccess.CurrentBrandID));
                }
            }

            if (bRemote)
            {
                partsDataAccess = new ZALDETIA.PartsConfigurator.Data.RemoteDataAccess();
                // GetCustomAllowedBrand is passed as a method, not as its result. It is therefore
                // evaluated whenever the receiver invokes it, against the quote and programming
                // points present at that time.
                partsDataAccess.Initialize(
                    sNewDalConnectionString: partsAppConfig.SqlSeverConnectionString,
                    bDebugMode: oDA.DebugMode,
                    oUserObject: oDA.UserObject,
                    appConfig: partsAppConfig,
                    sUserSecurityXML: oDA.UserSecurityXML,
                    BrandID: oDA.CurrentBrandID,
                    oBrands: enabledBrands,
                    enableBrands: partsAppConfig.EnableBrands,
                    fnetCustomAllowedBrand: GetCustomAllowedBrand,
                    oClientInfo: oClientInfo,
                    arrDiscounts: m_AvailableDiscounts,
                    Token: m_sToken,
                    vendorPKUsesVendorClients: m_oAppConfigCP.VendorPKUsesVendorClients,
                    configuratorInfoByPKVendorInformation: m_oConfiguratorInfoByPKVendor
                    );
            }
            else
            {
                string pathToPartsDatabase;
                if (useProjectsFolder)
                {
                    pathToPartsDatabase = GeneralConstants.DEBUGProjectsDirectory +
                                                        @"Zaldetia\Configurators\Parts\Configurator\Database\ParadigmPlusParts.mdb";
                }
                else
                {
                    // The unbranded parts database path comes from PartsAppConfig, given the
                    // constant 1 and the install root passed in as partsOperationPath.
                    pathToPartsDatabase = partsAppConfig.GetPathToUnbrandedPartsDatabase(1, partsOperationPath);
                }

                partsDataAccess = new ZALDETIA.PartsConfigurator.Data.LocalDataAccess();
                partsDataAccess.Initialize(
                    sNewDalConnectionString: pathToPartsDatabase,
                    bDebugMode: oDA.DebugMode,
                    oUserObject: oDA.UserObject,
                    appConfig: partsAppConfig,
                    sUserSecurityXML: oDA.UserSecurityXML,
                    BrandID: oDA.CurrentBrandID,
                    oBrands: enabledBrands,
                    enableBrands: partsAppConfig.EnableBrands,
                    fnetCustomAllowedBrand: GetCustomAllowedBrand,
                    oClientInfo: oClientInfo,
                    arrDiscounts: m_AvailableDiscounts,
                    Token: m_sToken,
                    vendorPKUsesVendorClients: m_oAppConfigCP.VendorPKUsesVendorClients,
                    configuratorInfoByPKVendorInformation: m_oConfiguratorInfoByPKVendor
                    );
            }
            return partsDataAccess;
        }

        /// <summary>
        /// Returns null unless programming points, the quote and the application object are all
        /// present. When they are, the programming point decides the allowed brand ids from the
        /// application object and the quote.
        /// </summary>
        private List<int> GetCustomAllowedBrand()
        {
            List<int> customAllowedBrand = null;
            if (ProgrammingPoints != null && Quote != null && ApplicationObject != null)
            {
                GetAllowedBrandsForPartConfiguratorParameters getAllowedBrandsParams = new GetAllowedBrandsForPartConfiguratorParameters(ApplicationObject, Quote);
                customAllowedBrand = ProgrammingPoints.GetAllowedBrandsForPartConfigurator(getAllowedBrandsParams);
            }
            return customAllowedBrand;
        }

        #endregion

        #region Methods 

        /// <summary>
        /// Loads the window group from an existing LineItemMaster
        /// </summary>
        /// <param name="lom"></param>
        /// <returns></returns>
        public virtual bool LoadLineItemMaster(clsLineItemMaster lom)
        {
            return this.LoadLineItemMaster(lom, false);
        }

        /// <summary>
        /// Replaces the windowgroup field with a group converted from the line. The result is
        /// always true; a failure in the conversion surfaces as an exception, not as a false
        /// return.
        /// </summary>
        public bool LoadLineItemMaster(clsLineItemMaster lom, bool forCopy)
        {
            windowgroup = ConvertExistingLIMToWG(lom, forCopy, TQWinAssessmentTypes.Unknown, true);
            return true;
        }

        #region "NEW METHODS"

        /// <summary>
        /// Builds a new line from EDI data. The window group is prepared with the line's id and
        /// number in the CartAdd context. lom is then cleared, so it comes back null unless the
        /// conversion branch writes a new line into it. The wait cursor and the PK error XML switch
        /// are both reset in finally, even when an exception is caught and its text is put in
        /// ErrorMessage.
        /// </summary>
        public bool NewEDILineItemMaster(ref clsLineItemMaster lom, EDIConfiguratorData oEdiData, ref string ErrorMessage)
        {
            bool bReturn = false;
            Cursor.Current = Cursors.WaitCursor;
            bool bHardLimit = ValidateSecurity("AllowHardLimitations");
            try
            {
                ModfifyPkErrorXML(true);

                AWindowGroup wg = (AWindowGroup)GetWindowGroup();
                wg.ScreensRequired = bScreensRequired;
                wg.LineItemMasterID = lom.LineItemMasterID;
                wg.Context = WindowGroupContexts.CartAdd;
                wg.BaseNumber = lom.Number;
                lom = null;
                ConfiguratorEDI oEDItoInch = new ConfiguratorEDI(oDA, NumericDisplayParameters.DisplayMeasurementType);
                // ConfiguratorEDI fills the window group from the EDI data and can write into
                // ErrorMessage. The group is converted to a line, and the method returns true,
                // only when NewWindowGroup returns false.
                if (!oEDItoInch.NewWindowGroup(wg, oEdiData, ref ErrorMessage, bHardLimit))
                {
                    //Convert to LIM
                    lom = ConvertWGToLIMForNewLine(lom, wg, ConfigurationStatus.none);
                    bReturn = true;
                }
            }
            catch (Exception ex)
            {
                ErrorMessage = ex.ToString();
                lom = null;
            }
            finally
            {
                ModfifyPkErrorXML(false);
                Cursor.Current = Cursors.Default;
            }
            return bReturn;
        }

        /// <summary>
        /// Will take the passed in QuickCode and create a LineItemMaster
        /// </summary>
        /// <param name="oParams"></param>
        /// <returns></returns>
        public bool NewLineItemMasterFromQuickCode(ConfiguratorLineItemMasterParams oParams)
        {
            bool bReturn = false;
            bool bError = false;
            bool bIsSerializedWindow = false;
            Cursor.Current = Cursors.WaitCursor;
            clsLineItemMaster lom = oParams.LineItemMaster;
            m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oParams.UpdatePreferences;

            m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
            ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

            QuickCode oQuickCode = null;
            oQuickCode = oDA.GetQuickCode(oParams.QuickCode);

            if (oQuickCode == null) //Missing QuickCode... might need to look for it.
            {
                // The search skips the current brand, which was already tried, and skips
                // nomenclature brands. It stops at the first brand that has the code, so when
                // several brands hold the same code, the first in ProductSelectionBrands order
                // wins and the configurator's current brand is switched to it.
                foreach (IAppDataAccess idao in m_dctDataAccess.ProductSelectionBrands)
                {
                    if (oDA.CurrentBrandID != idao.CurrentBrandID && !idao.IsNomenclatureBrand)
                    {
                        oQuickCode = idao.GetQuickCode(oParams.QuickCode);
                        if (oQuickCode != null)
                        {
                            SwitchCurrentBrand(idao);
                            break;
                        }
                    }
                }
            }

            if (oQuickCode != null)
            {
                // The new group is built from the incoming line, after which lom is cleared. From
                // here on, only a successful build sets lom again.
                AWindowGroup wg = (AWindowGroup)GetNewWindowGroup(lom);
                lom = null;

                bool bHardLimit = ValidateSecurity("AllowHardLimitations");

                //Special order unit check box has been selected from user interface.
                //Need to mark all mulwindowgroups that they are custom process order
                if (bSpecialOrderUnit)
                {
                    foreach (AMullWindowGroup mullWindowGroup in wg.GetMullWindowGroups(false))
                    {
                        mullWindowGroup.CommonDLL.CustomProcess = true;
                        mullWindowGroup.CommonDLL.UserSelectedCustomProcess = true;
                    }
                }

                switch (oQuickCode.QuickCodeType)
                {
                    // A Windowset code needs both non-empty quick code XML and a window set for
                    // its WSID; if either is missing, an error is marked. The standard is applied
                    // to the set after the set is added to the group. Then mulls are recalculated,
                    // and windows are filled last.
                    case QuickCodeTypes.Windowset:
                        //First Make sure the AnswerID is valid.
                        Int32 iWSID = oQuickCode.WSID;
                        string xml = oDA.GetQuickCodeXML(oQuickCode);
                        if (xml.Length > 0)
                        {
                            AWindowset oNewWS = (AWindowset)oDA.GetWindowSet(iWSID);
                            if (oNewWS != null) //Right now I need the AWindowSetCategory Field.
                            {
                                wg.WindowSets.Add(oNewWS); //Add it or DoProcessOnEquations Fails.
                                ApplyStandard applyStandard = new ApplyStandard();
                                Standard standard = (Standard)oDA.GetWindowSetStandardClass(oQuickCode.ID);
                                applyStandard.ApplyStandardToWindowSet(oNewWS, xml, oDA, false, true, standard);
                                wg.CalcMullWindowGroups(false);
                                oNewWS.FillWindowsWrap();
                            }
                            else
                            {
                                bError = true;
                            }
                        }
                        else
                        {
                            bError = true;
                        }
                        break;

                    // WindowSetStandard2 applies its standard class directly, with answers marked
                    // as given by the standard, and reads no XML. Unlike the Windowset case, it
                    // recalculates no mulls and fills no windows here.
                    case QuickCodeTypes.WindowSetStandard2:
                        AWindowset oNewWS33 = (AWindowset)oDA.GetWindowSet(oQuickCode.WSID);
                        if (oNewWS33 != null)
                        {
                            wg.WindowSets.Add(oNewWS33); //Add it or DoProcessOnEquations Fails.

                            ApplyStandard applyStandard = new ApplyStandard();
                            Standard standard = (Standard)oDA.GetWindowSetStandard2Class(oQuickCode.ID);
                            applyStandard.ApplyStandardToWindowSet(oNewWS33, oDA, standard, AnsweredBy.Standard);
                        }
                        else
                        {
                            bError = true;
                        }
                        break;

                    // Simple codes set only the unit size. In each WinSize layout question, the
                    // first answer whose FloatValue exactly equals NumberWide becomes the current
                    // answer. For example, with NumberWide 3 and answers 1, 2, 3, 4, the answer 3
                    // is chosen; when none match, the question keeps its answer. Layout changes
                    // are applied before windows are filled.
                    case QuickCodeTypes.Simple:
                        AWindowset oNewWS2 = (AWindowset)oDA.GetWindowSet(oQuickCode.WSID);
                        if (oNewWS2 != null)
                        {
                            //Look for the unit size question.
                            foreach (Question oQuestion in oNewWS2.LayoutQuestions)
                            {
                                if (oQuestion.LayoutQuestionType == LayoutQuestionTypes.WinSize)
                                {
                                    //Loop through the answers we are searching for the one that we need.                        
                                    foreach (Answer oAnswer in oQuestion.Answers)
                                    {
                                        //basically we look for the correct answer and break out of the loop.
                                        if (oAnswer.FloatValue == oQuickCode.NumberWide)
                                        {
                                            oQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.Standard);
                                            break;
                                        }
                                    }
                                }
                            }
                            wg.WindowSets.Add(oNewWS2); //Add it or DoProcessOnEquations Fails.
                            oNewWS2.ApplyLayoutChangesWrap();
                            oNewWS2.FillWindowsWrap();
                        }
                        else
                        {
                            bError = true;
                        }
                        break;

                    // A serialized window loads the whole group from the quick code XML. With the
                    // UX or step configurator, the combined product selection and DEC run on this
                    // group, and their line is taken only when the return code is ReturnData.
                    // bIsSerializedWindow then keeps the drawing and conversion below from
                    // replacing that line. Otherwise the DEC editor opens, and cancelling it
                    // counts as an error. Any exception in this case is caught and counted as an
                    // error.
                    case QuickCodeTypes.SerializedWindow:
                        try
                        {
                            string xml3 = oDA.GetQuickCodeXML(oQuickCode);
                            wg.LoadSerialization(xml3, false, true);
                            this.AllowMultiSelect = false;

                            if (this.UseUXConfigurator() || this.UseStepConfigurator())
                            {
                                clsLineItemMaster limNew;
                                RunCombinedProductSelectionAndDECForSingleNewLine(oParams.LineItemMaster, out limNew, oParams.QuoteOpenProgressDialog, oParams.TouchQuoteParametersSerialized, wg);

                                if (m_iReturnCode == ConfiguratorReturnCode.ReturnData)
                                {
                                    lom = limNew;
                                    bIsSerializedWindow = true; // flag to not override lom
                                    bReturn = true;
                                }
                                else
                                {
                                    bError = true;
                                }
                            }
                            else
                            {
                                bError = (EditWindowGroupDEC(wg, null, false) == DecDialogResults.Cancel);
                            }
                        }
                        catch
                        {
                            bError = true;
                        }
                        break;

                    // Other types leave bError false, so the group as returned by
                    // GetNewWindowGroup goes on to drawing and conversion.
                    default:
                        break;
                }
                // Limitations are computed after drawing. Users with AllowHardLimitations never
                // fail here. For other users, any limitation whose level is not HardLimit fails
                // the quick code, while HardLimit entries alone do not.
                if (!bError && !bIsSerializedWindow)
                {
                    wg.DrawMe();
                    ArrayList limitations = wg.CalcAllLimitations(true, false);
                    if (limitations != null && limitations.Count > 0 && !bHardLimit)
                    {
                        foreach (Limitations limitation in limitations)
                        {
                            if (limitation.LimitationLevel != LimitationLevels.HardLimit)
                                bError = true;
                        }
                    }
                }

                if (!bError && !bIsSerializedWindow)
                {
                    // The conversion starts from the caller's original line in oParams, not from
                    // lom, which is null at this point.
                    lom = ConvertWGToLIMForNewLine(oParams.LineItemMaster, wg);
                    bReturn = true;
                }
            }
            Cursor.Current = Cursors.Default;
            m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = false;
            oParams.LineItemMaster = lom;
            return bReturn;
        }

        /// <summary>
        /// Builds the window group, and in one case the window set, for an assessment unit. A brand
        /// id of 0 or more picks that brand's data access from the dictionary; -1 or lower picks
        /// the nomenclature brand. The product is read as assessment nomenclature info for the
        /// nomenclature brand and as touch quote info otherwise. Only a nomenclature product gets a
        /// window set, built through AddFormBusinessLogic with add logic and mull validation. A
        /// non-nomenclature product yields a standard group with a null set, and a missing product
        /// yields null for both.
        /// </summary>
        private void ConstructAssessmentUnit(int AssessmentNomenclatureID, int brandId, out AWindowGroup AssessmentWindowGroup, out AWindowset AssessmentWindowSet)
        {
            bool errorOccured = false;
            IAppDataAccess selectedDataAccess;
            if (brandId > -1)
            {
                selectedDataAccess = m_dctDataAccess.All[brandId];
            }
            else
            {
                selectedDataAccess = m_dctDataAccess.NomenclatureBrand;
            }
            AssessmentTQProduct assessmentProduct = null;
            if (selectedDataAccess.IsNomenclatureBrand)
            {              
                assessmentProduct = selectedDataAccess.GetAssessmentNomenclatureInfo(AssessmentNomenclatureID);
            }
            else
            {
                assessmentProduct = selectedDataAccess.GetTouchQuoteInfo(AssessmentNomenclatureID);
            }

            if ((assessmentProduct != null) && (selectedDataAccess.IsNomenclatureBrand))
            {
                AssessmentWindowGroup = (AWindowGroup)selectedDataAccess.GetWindowGroupStandardObject();
                AssessmentWindowSet = null;
                AddFormBusinessLogic oBusinessLogic = new AddFormBusinessLogic(m_dctDataAccess, m_ConfigAppObject);
                AssessmentWindowSet =
                    oBusinessLogic.RetrieveChosenWindowsetObject(assessmentProduct.WSID, selectedDataAccess.CurrentBrandID, AssessmentWindowGroup, false);

                // RunLogicForWindowSetAdd takes the group by ref and can replace it, so mull
                // validation runs on the group it leaves behind.
                oBusinessLogic.RunLogicForWindowSetAdd(ref errorOccured, ref AssessmentWindowGroup, AssessmentWindowSet,
                    EUnitType.WindowSet, null, Guid.Empty);
                oBusinessLogic.PerformMullValidation(AssessmentWindowGroup, AssessmentWindowSet);
            }
            else if (assessmentProduct != null)
            {
                AssessmentWindowGroup = (AWindowGroup)selectedDataAccess.GetWindowGroupStandardObject();
                AssessmentWindowSet = null;
            }
            else
            {
                AssessmentWindowGroup = null;
                AssessmentWindowSet = null;
            }
        }

        /// <summary>
        /// Runs one new-line configuration and reports success only when the return code is
        /// ReturnData. In assessment mode, the starting group comes from the existing line or from
        /// ConstructAssessmentUnit, and RunAssessmentConfigurator sets the code. Otherwise the UX
        /// or step configurator runs product selection and DEC together, or CreateNewLIM runs.
        /// Afterwards, preferences are read back for the brands in m_lsBrandIDsUsed, and the
        /// resulting line is returned through oParams.
        /// </summary>
        public virtual bool NewLineItemMasterSingle(ConfiguratorLineItemMasterParams oParams)
        {
            clsLineItemMaster lom = oParams.LineItemMaster;
            m_ConfigAppObject.DisableConfiguratorQty = oParams.ConfiguratorCalledFromPurchaseView;

            // because the Configurator can change the preference settings, pass this setting down to the configurator object
            m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oParams.UpdatePreferences;

            // The brand list is reset to just the current brand for this run; the preference read
            // at the end uses this list.
            m_lsBrandIDsUsed = new List<int> { m_iCurrentBrandID };

            if (oParams.InAssessmentMode.IsTrue())
            {
                AWindowGroup lim_wg = null;
                AWindowGroup existingUnit_wg = null;
                AWindowset lim_ws = null;
                // When starting from an existing configuration, a positive product id on the
                // line's touch quote rebuilds the group with assessment type Unknown. Otherwise
                // the group is rebuilt as the assessment nomenclature type, and a second,
                // Unknown-type group is built for the existing unit unless the line has an
                // assessment without configuration. Both paths take the first window set, so the
                // converted group must hold at least one.
                if (oParams.StartWithExistingConfiguration)
                {
                    // if TQ save from catalog besides having the prod search key, also store the userselections across standard, option and layout sections to TQ
                    if (oParams.LineItemMaster.TouchQuote.ProductId > 0)
                    {
                        lim_wg = ConvertExistingLIMToWG(oParams.LineItemMaster, true, TQWinAssessmentTypes.Unknown);
                        lim_ws = lim_wg.WindowSets[0];
                    }
                    else
                    {
                        //existing user selections across section got stored in TQ, so we want to construct the WG instead across standard, option-only and layout sections for this existing unit
                        lim_wg = ConvertExistingLIMToWG(oParams.LineItemMaster, true, TQWinAssessmentTypes.AssessmentNomenclatureType);
                        lim_ws = lim_wg.WindowSets[0];

                        // This is needed to enable street price and extinfo of the TQ windowset product
                        // However, TQ store reloads WG across standard and option-only sections
                        if (false == oParams.LineItemMaster.HasAssessmentWithoutConfiguration())
                            existingUnit_wg = ConvertExistingLIMToWG(oParams.LineItemMaster, true, TQWinAssessmentTypes.Unknown);
                    }
                }
                else if (oParams.TQUsesStandardCatalog && oParams.LineItemMaster != null)
                {                    
                      ConstructAssessmentUnit(oParams.AssessmentNomenclatureID, oParams.LineItemMaster.BrandID, out lim_wg, out lim_ws);
                }
                else
                {                   
                    ConstructAssessmentUnit(oParams.AssessmentNomenclatureID, m_iCurrentBrandID, out lim_wg, out lim_ws);
                }
                // Both groups take their number, quantity and id from oParams.LineItemMaster when
                // that line is set.
                if (lim_wg != null)
                {
                    if (oParams.LineItemMaster != null)
                    {
                        lim_wg.BaseNumber = oParams.LineItemMaster.Number;
                        lim_wg.Quantity = oParams.LineItemMaster.Quantity;
                        lim_wg.CallConfiguratorOnQtyChange = oParams.LineItemMaster.CallConfiguratorOnQtyChange;
                        lim_wg.LineItemMasterID = oParams.LineItemMaster.LineItemMasterID;
                    }
                    lim_wg.Context = WindowGroupContexts.CartAdd;
                    lim_wg.ScreensRequired = bScreensRequired;
                }
                // existingUnit_wg is built only from oParams.LineItemMaster, so that line is set
                // whenever this block runs.
                if (existingUnit_wg != null)
                {
                    existingUnit_wg.BaseNumber = oParams.LineItemMaster.Number;
                    existingUnit_wg.Quantity = oParams.LineItemMaster.Quantity;
                    existingUnit_wg.CallConfiguratorOnQtyChange = oParams.LineItemMaster.CallConfiguratorOnQtyChange;
                    existingUnit_wg.LineItemMasterID = oParams.LineItemMaster.LineItemMasterID;
                    existingUnit_wg.Context = WindowGroupContexts.CartAdd;
                    existingUnit_wg.ScreensRequired = bScreensRequired;
                }
                // Success maps to ReturnData and failure to Cancel, and this method's return value
                // follows from that code.
                if (RunAssessmentConfigurator(lim_wg, lim_ws, ref lom, false, Guid.Empty, string.Empty, AssessmentTQSpecialColumnType.NoSpecialColumns, existingUnit_wg, oParams.InAssessmentMode))
                    m_iReturnCode = ConfiguratorReturnCode.ReturnData;
                else
                    m_iReturnCode = ConfiguratorReturnCode.Cancel;
            }
            else
            {
                if (this.UseUXConfigurator() || this.UseStepConfigurator())
                {
                    clsLineItemMaster limNew;
                    RunCombinedProductSelectionAndDECForSingleNewLine(lom, out limNew, oParams.QuoteOpenProgressDialog, oParams.TouchQuoteParametersSerialized); //all logic for New Line Entry here			
                    // Nomenclature PK test results are handed back only when that testing is
                    // switched on.
                    if (m_bRunNomenclaturePKTesting)
                    {
                        oParams.NomenclatureTestResults = m_oNomenclaturePKTestData;
                    }
                    // lom keeps the caller's line unless the run returned data.
                    if (m_iReturnCode == ConfiguratorReturnCode.ReturnData)
                    {
                        lom = limNew;
                    }
                }
                else
                {
                    CreateNewLIM(ref lom); //pure AC      
                }
            }

            // The flag is cleared on every path, so it does not remain set after this call.
            m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = false;
            //get Updated Preferences...
            oParams.UpdatedPreferences = oDA.GetPreferences(m_lsBrandIDsUsed);
            oParams.LineItemMaster = lom;
            return m_iReturnCode == ConfiguratorReturnCode.ReturnData;
        }

        #endregion

        #endregion        
    }
}
