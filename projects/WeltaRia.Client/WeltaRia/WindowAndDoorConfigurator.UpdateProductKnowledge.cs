using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationQueryInterface;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.AutoFailSubject;
using TormeVex.Brands;
using TormeVex.Parts;
using TormeVex.PKConformanceRules;
using TormeVex.Quotation;
using TormeVex.Serialization;
using TormeVex.Services.Bounty.Engine;
using ZALDETIA.DEC;
using ZALDETIA.IASIClassFactory;
using ZALDETIA.IConfigurator;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ProgrammingPoints;
using WeltaRia.UI;
using ZALDETIA.User;
using CollectDoorHandleRequirements = WeltaRia.BusinessLogic.CollectDoorHandleRequirements;

namespace WeltaRia

{
    /// <summary>
    /// WindowAndDoorConfigurator -- 
    /// overall interface object for the configurator.
    /// </summary>

    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {      
        /// <summary>
        /// calls the PK update routine, given the line item master from input
        /// has the specified database been updated since line item master created?  If so, then the PK update data will be the same.
        /// </summary>
        /// <param name="updatePKParams"></param>
        /// <param name="ForceSaveSKUs"></param>
        /// <returns></returns>
        public virtual bool UpdateProductKnowledge(UpdateProductKnowledgeParams updatePKParams, bool ForceSaveSKUs)
        {
            // Only the final isGood check sets true. Early returns and the catch block leave
            // false.
            var isGood = false;
            var changesXML = "";
            // Starts empty, so an empty result list is serialized when no rules are configured.
            var conformanceRules = new PKConformanceRuleList();

            var oLIM = new clsLineItemMaster();
            // Deserialization runs outside the try block, so a bad serialized line throws to the
            // caller instead of becoming fatal-error XML.
            oLIM.LoadSerialization(updatePKParams.SerializedLineItemMaster);

            try
            {
                if (ProgrammingPoints != null && ApplicationObject != null)
                {
                    var ppProperties = new ConfiguratorUpdateProductKnowledgeSettings(ApplicationObject, m_oQuote,
                        oLIM);
                    if (oClientInfo != null)
                    {
                        ppProperties.ClientID = oClientInfo.ClientID;
                    }
                    else if (m_oQuote != null)
                    {
                        ppProperties.ClientID = m_oQuote.ClientID;
                    }

                    ppProperties.ParentWindowHandle = ParentWindowHandle;
                    ppProperties.KeepCustomerPrices = KeepOverriddenCustomerPricing;
                    ppProperties.KeepPrices = KeepOverRidePricing;

                    // On false, only the custom logic's changes are passed back. The early return
                    // skips the serialization at the end, but the finally block still switches PK
                    // error XML off.
                    if (!ProgrammingPoints.RunCustomLogicForConfiguratorUpdateProductKnowledge(ppProperties))
                    {
                        updatePKParams.ChangesXML = ppProperties.Changes;
                        return false;
                    }
                }

                // a little goofy, but this is our signal to the data access layer of a new division of reporting context.
                // The config session Id, which is on the config app obj, is used in data access.
                // If it's the same as the last time, the data access object will refresh its caches.

                m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
                // Keeps the performance data keyed to the same new session ID.
                ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

                // VCR - Remove source/target brand compatibility check for AVSA AE and Touchquote

                // If we're using VCR or AVSA AE to create the line, the line will remain unchanged. If we try to merge
                // the line with the new brand it may not be compatible with the old brand.

                var transformVcr = oLIM.HasAssessmentWithoutConfiguration();
                // VCR lines (an assessment without a configuration) skip the brand check because
                // they are converted with the assessment brand's data access.
                if (!transformVcr)
                {
                    // determine the transformation matching rule if applicable
                    if (oLIM.BrandID != m_iCurrentBrandID)
                    {
                        // A brand mismatch returns before conversion. The caller's serialized line
                        // is not rewritten, because the early return skips the serialization at
                        // the end.
                        var bPKError = string.Format(Strings.TheCurrentBrand0DoesNotMatchTheBrandOfTheLineBeingUpdated1,
                    m_iCurrentBrandID, oLIM.BrandID);
                        updatePKParams.ChangesXML = GenerateErrorXML(bPKError,
                        PKConversionErrorLevels.Error, bPKError);
                        return false;
                    }
                }

                // Switched on here and always switched off in the finally block. Anything that
                // throws between the two still leaves it off.
                ModfifyPkErrorXML(true);

                var convertor = GetConvertor();
                var convertParams = GetConverionParametersForUpdate(updatePKParams, oLIM);
                var wGroup = convertor.ConvertLIMToWG(oLIM, convertParams);
                changesXML = convertParams.PKUpdateMessages;
                // The nomenclature test further down reads this.windowgroup, so this assignment
                // must come before it.
                windowgroup = wGroup;

                // If we are using touchquote, there may not exist a TQ product ID on the line
                // because the line could be serialized from a from the pricing console. In that case,
                // we'll set the TQ product id on the line master.

                if (m_oAppConfigCP != null && m_oAppConfigCP.TouchQuoteUsesRealCatalogs)
                {
                    if (oLIM.TouchQuote == null || oLIM.TouchQuote.ProductId == 0)
                    {                                
                        // WINCFIG-1028 The transformed line must preserve its
                        // TouchQuote product ID, otherwise the transformation tool will throw an error
                        // because it expects all products in a company to be assigned to a TQ product.
                        //
                        // Ensure that the TouchQuote price data is set with at least the defaults
                        // extracted from the line item master.
                        if (oLIM.TouchQuote == null)
                        { 
                            oLIM.TouchQuote = new TouchQuoteLineItemMasterData();
                        }

                        // Extracts only the pure TQ fields from the LIM, never overwrites any value that was
                        // loaded from the TQ XML.
                        oLIM.TouchQuote.SetFromLineItemMaster(oLIM);

                        SetTouchQuoteProductID(wGroup, oLIM, m_dctDataAccess.All[oLIM.BrandID]);
                        // Once a TouchQuote product ID is assigned, the line no longer counts as a
                        // VCR transformation. It then goes through the assessment, brand-mapping
                        // and transformation steps like any other line.
                        transformVcr = false;
                    }
                }

                // Code to load configuration for an assessment window

                AWindowGroup assessmentWG = null;

                IAppDataAccess assessmentDataAccess;

                // Builds the assessment window group only when the line's configurator ID matches
                // the assessment's and the assessment brand's data access is loaded.
                if (!transformVcr                                                   // We are converting or transforming directly from AVSA
                    && oLIM.TouchQuote != null
                    && oLIM.TouchQuote.HasAssessmentUnitConfiguration()             // There is information about an assessment
                    && oLIM.ConfiguratorID == oLIM.TouchQuote.AssessmentConfiguratorID      // Did the line have the same config id?                       
                    && m_dctDataAccess.All.TryGetValue(oLIM.TouchQuote.AssessmentBrandID, out assessmentDataAccess))
                {
                    // Load the assessment brand configuration   
                    assessmentDataAccess.LoadBrandConfigurationFile();
                                 
                    // We also need to create the windowgroup from the assessment
                    convertParams.PKUpdateMessages = null;
                    convertParams.LoadAssessmentConfiguration = TQWinAssessmentTypes.CurrentAssessmentVersion;
                    // convertParams is not used again after this, so switching its data access to
                    // the assessment brand does not affect the main conversion.
                    convertParams.DataAccess = assessmentDataAccess;
                    
                    assessmentWG = convertor.ConvertLIMToWG(oLIM, convertParams);

                    changesXML = Convertor.MergeMessagesXML(changesXML, convertParams.PKUpdateMessages);
                  }

                // Populate Q&A
                if (updatePKParams.AnswerUnansweredQuestions)
                {
                    // Mull groups are recalculated with false before answering and with true
                    // after. Keep this bracket around the answering call.
                    wGroup.CalcMullWindowGroups(false);
                    BusinessLogicQandA.AnswerUnansweredQuestions(wGroup, NumericDisplayParameters, m_dctDataAccess, ConfigAppObject);
                    wGroup.CalcMullWindowGroups(true);
                }

                // assessmentWG is null unless the assessment branch ran. transformVcr is passed so
                // the VCR case is handled on the way back.
                oLIM = ConvertWGToLIMForExistingLine(oLIM, wGroup,
                    true, true, false, true, false, false,
                    true, TormeVex.InitialConfigurationMethods.PreviousRestore, false, assessmentWG, transformVcr);

                // On a failed transformation this is replaced with the fatal transformation error.
                updatePKParams.ChangesXML = changesXML;

                // determine the transformation matching rule if applicable
                if (oDA.CurrentSchemaVersion >= DBSchemaVersions.Version57 && !transformVcr)
                {
                    // Remote mode reads release data through the BrabeRen connection string in
                    // the app config, and local mode through the local BrabeRen database.
                    TransformationPKInfoList transformationReleaseList;
                    if (this.bRemote)
                    {
                        transformationReleaseList = this.oDA.GetTransformationPKInfo(this.oDA.ParadigmPlusAppConfig.BraberenConnectionString);
                    }
                    else
                    {
                        transformationReleaseList = this.oDA.GetTransformationPKInfo(m_oAppConfigCP.LocalBrabeRenDatabase);
                    }

                    var DetermineTransformationRelease = false;
                    var doWindowsetsMatchSingleBrand = false;

                    // The first release row for this brand marked as a transformation release is
                    // enough, and the loop stops there.
                    foreach (var transformationRelease in transformationReleaseList)
                    {
                        if (transformationRelease.BrandID == oLIM.BrandID)
                        {
                            if (transformationRelease.IsTransformationRelease)
                            {
                                DetermineTransformationRelease = true;
                                break;
                            }
                        }
                    }

                    if (DetermineTransformationRelease)
                    {
                        var listWSIDs = new List<int>();
                        foreach (AWindowset window in wGroup.WindowSets)
                        {
                            listWSIDs.Add(window.WSID);
                        }

                        // All WSIDs go in one call, and the mappings are matched to windowsets
                        // below.
                        var listMappings = wGroup.DataAccess.GetTransformationMappings(listWSIDs);
                        var oAVSALib = (AVSALibrary)((IDataAccess)oDA).GetLibrary();
                        var oArguements = new CalculateTransformationMappingArguments();
                        var windowsetMappings = new Dictionary<AWindowset, TransformationMapping>();
                        // After the loop this holds the target of the last mapped windowset. The
                        // transformation below only runs when every mapping shares one target, so
                        // any one of them is representative. For example, A→7 and B→7 gives 7,
                        // while A→7 and B→9 stops the transformation.
                        var targetBrandID = 0;
                        foreach (AWindowset window in wGroup.WindowSets)
                        {
                            foreach (var mapping in listMappings)
                            {
                                // Only the first mapping whose source matches a windowset is kept.
                                if (window.WSID == mapping.SourceWSID)
                                {
                                    targetBrandID = mapping.TargetBrandID;
                                    windowsetMappings.Add(window, mapping);
                                    break;
                                }
                            }
                        }
                        oArguements.WindowsetMapping = windowsetMappings;
                        oArguements.SourceWindowGroup = wGroup;
                        oArguements.Brands = null;
                        // Set before the call and checked after it, so the library can veto the
                        // transformation by clearing it.
                        oArguements.DoTransformation = true;

                        oAVSALib.CalculateTransformationMapping(oArguements);

                        // were all of the windowsets mapped
                        if (oArguements.DoTransformation)
                        {
                            // Every windowset needs a mapping. With three windowsets and two
                            // mappings, no transformation happens.
                            var allWindowsetsMapped = true;
                            foreach (AWindowset window in wGroup.WindowSets)
                            {
                                if (!windowsetMappings.ContainsKey(window))
                                {
                                    allWindowsetsMapped = false;
                                    break;
                                }
                            }
                            // all windowsets mapped to same brand
                            var singleBrandSet = true;
                            {
                                // -1 means no target brand has been seen yet. The first mapping
                                // sets it, and any later mapping with a different target clears
                                // singleBrandSet.
                                var windowsetBrandID = -1;
                                foreach (var mapping in windowsetMappings.Values)
                                {
                                    if (windowsetBrandID == -1)
                                    {
                                        windowsetBrandID = mapping.TargetBrandID;
                                        continue;
                                    }
                                    if (windowsetBrandID != mapping.TargetBrandID)
                                    {
                                        singleBrandSet = false;
                                        break;
                                    }
                                }
                                if (allWindowsetsMapped && singleBrandSet)
                                {
                                    doWindowsetsMatchSingleBrand = true;
                                }
                            }
                        }

                        if (DetermineTransformationRelease && doWindowsetsMatchSingleBrand)
                        {
                            // The target data access is used here so the line
                            // is transformed into the target brand and not upgraded.

                            IAppDataAccess upgradeDA = null;

                            // Reuses the target brand's loaded data access or initializes one for
                            // it.
                            if (m_dctDataAccess.All.ContainsKey(targetBrandID))
                            {
                                upgradeDA = m_dctDataAccess.All[targetBrandID];
                            }
                            else
                            {
                                upgradeDA = InitializeDataAccess(bRemote, false, true,
                                                                 targetBrandID, oDA.ParadigmPlusAppConfig);
                            }

                            // Ensure that the Target DA is initialized
                            // like the source DA

                            upgradeDA.ClearPropertyBag();

                            // The target data access gets A/B testing and its brand configuration
                            // file, like the source, before the global changes run.
                            InitializeABTestFramework(upgradeDA);
                            upgradeDA.LoadBrandConfigurationFile();

                            var transformationParms = new GlobalChangesSeriesParameters(oLIM, "", "", -1, true, true);
                            transformationParms.SynchronizationContextInt = (int)UpgradeSynchronizationContext.Transformation;

                            // These instance fields are set before the global changes run and stay
                            // set after this method returns.
                            m_dctFinalMappings = oArguements.WindowsetMapping;
                            // Use the target data access to do this transformation
                            m_oTargetDataAccess = upgradeDA;

                            // On success the transformed line replaces oLIM and is the one
                            // serialized back.
                            if (ApplyGlobalChangesSeries(transformationParms))
                            {
                                oLIM = transformationParms.LIM;
                            }
                            else
                            {
                                changesXML = GenerateErrorXML("Transformation Error", PKConversionErrorLevels.Fatal,
                                transformationParms.ErrorMessage);
                                updatePKParams.ChangesXML = changesXML;
                                isGood = false;

                                // Clearing IgnoreChangedPKData makes the Fatal transformation
                                // message count at the final isGood check, so only ForceSaveSKUs
                                // can still make the update succeed. oLIM stays the converted but
                                // untransformed line and is serialized as such.
                                updatePKParams.IgnoreChangedPKData = false;
                            }
                        }
                    }
                }

                // run the conformance rules
                if (!string.IsNullOrEmpty(PKConformanceRulesSerialized))
                {
                    // A null or empty rule serialization skips the conformance rules.
                    var conformanceRulesToRun = new PKConformanceRuleList();
                    conformanceRulesToRun.LoadSerialization(PKConformanceRulesSerialized);

                    conformanceRules = RunPKConformanceRules(wGroup, conformanceRulesToRun);
                }
                
                if (updatePKParams.RunNomenclaturePKTest)
                {
                    var data = BusinessLogicNomenclature.CreateNomenclaturePKTestData(
                        this.m_dctDataAccess,
                        this.m_ConfigAppObject,
                        this.windowgroup);
                    updatePKParams.SerializedNomenclaturePKTestData = data.GetSerialization();
                }

                if (updatePKParams.CalculateQASnapshot)
                {
                    var brandIDToConfiguratorIDMap = new Dictionary<int, Guid>();
                    var sectionSubsectionGUIDs = new Dictionary<Guid, Dictionary<int, Guid>>();
                    var optionsAndFeaturesGUIDs = new Dictionary<Guid, Dictionary<Guid, Guid>>();
                    var mullGroupWindowIDs = new List<Guid>();
                    var windowSubsectionGUIDs = new Dictionary<int, Guid>();
                    var windowImageOverrideGUIDs = new Dictionary<int, Guid>();
                    var handlesVisibilityGUIDs = new Dictionary<Guid, Dictionary<Guid, Guid>>();
                    var handlesCapabilityGUIDs = new Dictionary<Guid, Dictionary<Guid, Guid>>();

                    // Mull groups are recalculated with false before the snapshots and are not set
                    // back to true.
                    wGroup.CalcMullWindowGroups(false);

                    var snapshots = BusinessLogicQandA.BuildSnapshots(
                        wGroup,
                        null,
                        brandIDToConfiguratorIDMap,
                        sectionSubsectionGUIDs,
                        NumericDisplayParameters,
                        optionsAndFeaturesGUIDs,
                        mullGroupWindowIDs,
                        windowSubsectionGUIDs,
                        windowImageOverrideGUIDs,
                        handlesVisibilityGUIDs,
                        handlesCapabilityGUIDs,
                        true, 
                        true, 
                        true);

                    // The new snapshots are returned whether or not a comparison is requested.
                    updatePKParams.OutputQASnapshotSerialized = snapshots.SerializeObject();

                    // if the user is comparing against another QA Snapshot list, perform the comparison.
                    if (!string.IsNullOrEmpty(updatePKParams.InputQASnapshotSerialized))
                    {
                        var firstSnapshotList = new List<QASnapshot>();
                        firstSnapshotList = firstSnapshotList.DeserializeObject(updatePKParams.InputQASnapshotSerialized);

                        var diffs = new QADifferencesList();
                        // The caller's input snapshots are the first list and the freshly built
                        // ones the second.
                        diffs.Build(firstSnapshotList, snapshots, false, true);

                        updatePKParams.OutputQADifferences = diffs.ConvertToPKTestQAErrors();
                    }
                }

                // Worked example: with IgnoreChangedPKData false, one Fatal message and
                // ForceSaveSKUs false, the result is false. With ForceSaveSKUs true it is true
                // despite the Fatal message. Error-level messages alone never make this false.
                isGood = (updatePKParams.IgnoreChangedPKData || MessageCount(changesXML, PKConversionErrorLevels.Fatal) <= 0) || ForceSaveSKUs;
            }
            catch (Exception e)
            {
                // oLIM keeps whatever state it had reached when the exception occurred and is
                // still serialized below.
                changesXML = GenerateFatalErrorXML(e);
                updatePKParams.ChangesXML = changesXML;
                isGood = false;
            }
            finally
            {
                // Errors while switching off are swallowed so they cannot replace the result or
                // the exception already being handled.
                try
                {
                    ModfifyPkErrorXML(false);
                }
                catch
                { }
            }

            // This runs after the catch block too, so results and the line are written back after
            // an exception. The early returns above skip it.
            if (conformanceRules != null)
            {
                updatePKParams.SerializedConformanceRuleResults = conformanceRules.GetSerialization();
            }

            if (oLIM != null)
            {
                updatePKParams.SerializedLineItemMaster = oLIM.GetSerialization();
            }

            return isGood;
        }

        /// <summary>
        /// This method finds the first windowset and touch quote product id for the windowset
        /// using the data access. It allows us to get line items that have the TouchQuote id's on the line item without
        /// having the data to really populate it in the configurator's configuration file.
        /// </summary>
        /// <param name="wg">The windowgroup to create a TQ product id out of.</param>
        /// <param name="lim">The line item master to put the product id on.</param>
        /// <param name="dataAccess">The data access to use.</param>
        private void SetTouchQuoteProductID(AWindowGroup wg, clsLineItemMaster lim, IAppDataAccess dataAccess)
        {
            // An empty window group leaves the product ID untouched. Only the first windowset is
            // consulted.
            if (wg.WindowSets.Count < 1)
                return;

            // The caller creates lim.TouchQuote before calling, and both assignments below depend
            // on it.
            int wsid = wg.WindowSets[0].WSID;

            // fetch and set the windowset block independent product id
            int? touchQuoteProductIdIndependentOfBrand = dataAccess.GetTouchQuoteProductIdFromWSID(wsid);
            if (touchQuoteProductIdIndependentOfBrand.HasValue)
                lim.TouchQuote.ProductId = touchQuoteProductIdIndependentOfBrand.Value;   

            // fetch and choose the first productId in the single assessment table and
            // set the consolidated product id to that, overwriting whatever was there
            AssessmentTQProduct tqProduct = dataAccess.GetTouchQuoteProducts().FirstOrDefault();
            // When both lookups return a value, this one wins because it is assigned last.
            if (tqProduct != null)
            {
                lim.TouchQuote.ProductId = tqProduct.ProductId;
            }
        }

        /// <summary>
        /// Gets the conversion paramaters to be used with the Update Pricing loop
        /// </summary>
        /// <param name="updatePKParams">The input parameters to convert</param>
        /// <param name="oLIM">The line item masger that we need to determine transformation information</param>
        /// <returns>The conversion parameters for converting the project to the new product knowledge.</returns>
        protected ConvertLIMToWGParams GetConverionParametersForUpdate(UpdateProductKnowledgeParams updatePKParams, clsLineItemMaster oLIM)
        {
            // Uses the same VCR test as the caller, so both agree on which data access converts
            // the line.
            var transformVcr = oLIM.HasAssessmentWithoutConfiguration();

            var useDataAccess = oDA;
            var assessmentType = TQWinAssessmentTypes.None;

            if (transformVcr) // We are transforming from a VCR
            {
                // A VCR line is read with the assessment brand's data access, whose configuration
                // file must be loaded before conversion.
                useDataAccess = m_dctDataAccess.All[oLIM.TouchQuote.AssessmentBrandID];
                useDataAccess.LoadBrandConfigurationFile(); // We need to load the configuration file for the assessment DA if we override the DA

                assessmentType = TQWinAssessmentTypes.VCR;
            }
           
            // Preferences follow the setting of the data access actually used, so a VCR line uses
            // the assessment brand's setting.
            return new ConvertLIMToWGParams()
            {
                LoadAssessmentConfiguration = assessmentType,
                DataAccess = useDataAccess,
                ScreensRequired = bScreensRequired,
                CheckPKUpdate = true,
                Preferences = useDataAccess.ParadigmPlusAppConfig.ApplyPrefsToLostAnswersOnUpdate ? m_lPreferences : null,
                ParentConfiguratorType = ParentConfiguratorType,
                ForCopy = updatePKParams.ForCopy,

                // The UpdateTheWorld flag is set to true here regardless, rather than
                // making a proliferation of Window and Door settings.
                UpdateTheWorld = true
            };
        }

        /// <summary>
        /// Method renamed from CreateWindowGroupFromSerializedLine to
        /// ReconstructConfiguration as a rule described in the team working agreements.
        /// 
        /// Rewritten to use the new architecture and needed to be
        /// simplified for PK testing.
        /// </summary>
        /// <param name="inputParamSerialized">The serialized UpdateProductKnowledgeParams</param>
        /// <returns>The generated PKTestingReconstructConfigurationOutput</returns>
        public PKTestingReconstructConfigurationOutput ReconstructConfiguration(string inputParamSerialized)
        {
            // A null or empty input returns null instead of throwing.
            if (!string.IsNullOrEmpty(inputParamSerialized))
            {
                // deserialize the UpdateProductKnowledgeParams input param and pass
                // only what is required to ReconstructConfiguration as it is being used for PK Req Testing
                var updPKInputParams = new UpdateProductKnowledgeParams();
                updPKInputParams.LoadSerialization(inputParamSerialized);
                return ReconstructConfiguration(updPKInputParams);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Method renamed from CreateWindowGroupFromSerializedLine to
        /// ReconstructConfiguration as a rule described in the team
        /// working agreements.  Rewritten to use the new architecture and needed to
        /// be simplified for PK testing.
        /// </summary>
        /// <param name="inputParam"></param>        
        /// <returns></returns>
        public PKTestingReconstructConfigurationOutput ReconstructConfiguration(UpdateProductKnowledgeParams inputParam)
        {
            // Created up front so an exception can be reported through its Errors list.
            var returnVal = new PKTestingReconstructConfigurationOutput();

            var changesXML = "";

            var oLIM = new clsLineItemMaster();
            oLIM.LoadSerialization(inputParam.SerializedLineItemMaster);

            try
            {
                // a little goofy, but this is our signal to the data access layer of a new division of reporting context.
                // The config session Id, which is on the config app obj, is used in data access.
                // If it's the same as the last time, the data access object will refresh its caches.

                m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
                ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

                // A brand mismatch returns null, not the output object, and reports only through
                // inputParam.ChangesXML. Unlike the update path, VCR lines get no exemption.
                if (oLIM.BrandID != m_iCurrentBrandID)
                {
                    var bPKError = string.Format(Strings.TheCurrentBrand0DoesNotMatchTheBrandOfTheLineBeingUpdated1,
                    m_iCurrentBrandID, oLIM.BrandID);
                    inputParam.ChangesXML = GenerateErrorXML(bPKError,
                    PKConversionErrorLevels.Error, bPKError);
                    return null;
                }

                ModfifyPkErrorXML(true);

                var convertor = GetConvertor();
                // Always uses the current data access and never loads an assessment configuration.
                var convertParams = new ConvertLIMToWGParams()
                {
                    DataAccess = oDA,
                    ScreensRequired = bScreensRequired,
                    CheckPKUpdate = true,
                    Preferences = oDA.ParadigmPlusAppConfig.ApplyPrefsToLostAnswersOnUpdate ? m_lPreferences : null,
                    ParentConfiguratorType = ParentConfiguratorType,
                    ForCopy = inputParam.ForCopy,

                    // The UpdateTheWorld flag is set to true here regardless, rather than
                    // making a proliferation of Window and Door settings.
                    UpdateTheWorld = true
                };

                var wGroup = convertor.ConvertLIMToWG(oLIM, convertParams);
                changesXML = convertParams.PKUpdateMessages;
                windowgroup = wGroup;

                oLIM = ConvertWGToLIMForExistingLine(oLIM, wGroup,
                    true, true, false, true, false, false,
                    true, TormeVex.InitialConfigurationMethods.PreviousRestore, false, null, false);

                inputParam.ChangesXML = changesXML;

                // Can only handle SINGLE windowsets
                if ((wGroup != null) && (wGroup.WindowSets != null) && (wGroup.WindowSets.Count == 1))
                {
                    var reconstructOutput = BusinessLogicReconstruction
                        .ReconstructWindowGroup(
                            new ReconstructWindowGroupParam(
                                wGroup,
                                NumericDisplayParameters,
                                this.m_dctDataAccess,
                                this.m_ConfigAppObject,
                                this.ApplicationObject,
                                modelpath: "",
                                pkVersion: pkversionnum,
                                pricingVersion: m_ePricingVersion,
                                quote: m_oQuote,
                                markupDate: m_dtMarkupDate));

                    returnVal = reconstructOutput.ReturnReconstructOutput;

                    // Times only the normalizing conversion, reported in milliseconds as
                    // AcceptConfigurationTime.
                    var watch = new Stopwatch();
                    watch.Start();

                    // Added to normalize the window group with what is actually saved in the DB in addition
                    // to re-normalizing the configuration so we account for drift.
                    ConvertWGToLIMForNewLine(oLIM, reconstructOutput.ReconstructedWindowGroup,
                        ConfigurationStatus.Draft, false, true);

                    watch.Stop();

                    returnVal.PerformanceMetrics.AcceptConfigurationTime = watch.Elapsed.TotalMilliseconds;
                }
                else
                {
                    returnVal.Errors.Add(new PKTestingReconstructError(PKTestingReconstructErrorType.GeneralError,
                        "Multiple windowsets are not supported"));
                }

                return returnVal;
            }
            catch (Exception e)
            {
                changesXML = GenerateFatalErrorXML(e);
                inputParam.ChangesXML = changesXML;
                // The full exception text, stack trace included, goes into the error.
                returnVal.Errors.Add(new PKTestingReconstructError(PKTestingReconstructErrorType.Threw, e.ToString()));
            }
            finally
            {
                try
                {
                    ModfifyPkErrorXML(false);
                }
                catch
                { }
            }

            // Reached only after an exception. The normal path returns inside the try block.
            return returnVal;
        }

        private AWindowGroup CreateWindowGroupFromImportData(
            FENMEROImport nameValues,
            clsLineItemMaster shellLine,
            IAppDataAccess oBrandDA,
            FENMEROUnitImportLog logger)
        {

            ConfigurationSessionParameters sessionParams = CreateSessionParameters(shellLine, null, null, false, false, AllowMultiSelect, null, false, null, null, false);
            // The property and the return value refer to the same window group.
            Windowgroup = CreateWindowGroupFromValues.CreateWindowGroupFromNameValues(nameValues, sessionParams, oBrandDA, logger);
            return Windowgroup;
        }        

        /// <summary>
        /// NewWindowGroupFromWSIDAndLayout 
        /// creates a window group based on a specific WSID
        /// </summary>
        /// <param name="WSID"></param>
        /// <returns></returns>
        public bool NewWindowGroupFromWSIDAndLayout(int WSID)
        {
            var businessLogic = new AddFormBusinessLogic(m_dctDataAccess, m_ConfigAppObject, false);
            var wg = GetNewWindowGroup();

            var retrieveOptions = new WindowSetImages()
            {
                BrandID = m_iCurrentBrandID,
                CanDisplayNumberWide = false,
                WindowSetID = WSID
            };

            var oWindowsetObject = businessLogic.RetrieveChosenWindowsetObject(retrieveOptions, wg, false, false);

            // Windowgroup is replaced only once the windowset is found. On false, the previous
            // group stays.
            if (oWindowsetObject == null)
            {
                return false;
            }

            Windowgroup = wg;

            var bPerformMull = false;
            // New units are added as left-handed.
            businessLogic.RunLogicForWindowSetAdd(out _, ref wg, oWindowsetObject, EUnitType.LeftHanded, null, Guid.Empty, null);
            businessLogic.PerformMullValidation(wg, oWindowsetObject);

            //////////////////////////////////////////////////////////
            // windowSetGroup Level
            //////////////////////////////////////////////////////////

            foreach (AWindow oWindow in oWindowsetObject.Windows)
            {
                // Each window is drawn and gets its grilles before the group-level layout below.
                oWindow.DrawMe();
                oWindow.GrilleEngine.SetupSteps();
                oWindow.GrilleEngine.ApplyGrilles();
            }

            //////////////////////////////////////////////////////////
            // windowgroup level
            //////////////////////////////////////////////////////////

            wg.LoadGrillesTruncations(true);
            wg.GrilleEngine.SetupSteps();
            wg.CalcMullWindowGroups(true);

            // Start Ys are calculated explicitly only when DrawMe does not update them. Mull
            // groups are then recalculated again before drawing.
            if (!wg.DrawMeUpdatesStartYs)
                wg.CalculateStartYs();

            wg.CalcMullWindowGroups(true);
            wg.DrawMe();

            wg.GrilleEngine.ApplyGrilles();
            // Truncations are loaded with true before grille setup and with false after the
            // grilles are applied. The final draw reflects the second load.
            wg.LoadGrillesTruncations(false);

            wg.DrawMe();

            return true;
        }

        public clsUser UserObjNoDomain
        {
            get
            {
                return m_oUser;
            }
            set
            {
                // Keeps the config app object's user in step with this one when the app object
                // exists.
                m_oUser = value;
                if (m_ConfigAppObject != null)
                {
                    m_ConfigAppObject.User = value;
                }
            }
        }

        /// <summary>
        /// Calls the add form to get the new WSID from the Tree (like on BoH)
        /// </summary>
        /// <param name="WindowsetDisplayImage">out var -- the display image</param>
        /// <param name="WindowsetDisplayName">out var -- the name of the new windowset</param>
        /// <returns>WSID; -1 if the user aborted</returns>
        public int CallAddFormForWindowsetID(ref Image WindowsetDisplayImage, ref string WindowsetDisplayName)
        {
            // Stays -1 when the dialog is cancelled. The ref arguments are then left unchanged.
            var iReturnValue = -1;
            var frmAdd = new UI.ProductSelectionForm(
                (AWindowGroup)GetWindowGroup(),
                false,
                false,
                m_iToken,
                NumericDisplayParameters,
                m_ConfigAppObject,
                true,
                iconAppIcon, 
                ParentWindowHandle);

            // Set the form's properties
            // PartsButtonVisible should be set to false when using the ProductSelection form inside the configurator
            // this ensures that the SKUs radio button is hidden so that only the templates and windowsets display in
            // the Product Selection tree
            frmAdd.PartsButtonVisible = false;

            //we need to set the form to open the node the user left off on 
            if (m_iPrevTreeID > 0)
            {
                frmAdd.SelectTreeNode(m_iPrevTreeID, m_iPrevBrandID, m_ePrevTreeType);
                frmAdd.TreeNodeIsSet = true;
            } 

            //Set mouse cursor to standard cursor so that when the dialog opens
            //the cursor's image isn't set to what it was when it was set to the
            //progress cursor.
            Cursor.Current = Cursors.Default;

            var result = frmAdd.ShowDialog();

            // A null or false dialog result both count as a cancel.
            if (result.HasValue && result.Value == true)
            {
                
                iReturnValue = frmAdd.SelectedWSID;
                WindowsetDisplayImage = frmAdd.SelectedImage;
                WindowsetDisplayName = frmAdd.SelectedDisplayName;
            }

            return iReturnValue;
        }

        /// <summary>
        /// Run PK Conformance Rules
        /// </summary>
        /// <param name="windowGroup"></param>
        /// <param name="rulesToRun"></param>
        /// <returns></returns>
        public PKConformanceRuleList RunPKConformanceRules(AWindowGroup windowGroup, PKConformanceRuleList rulesToRun)
        {
            var returnVal = new PKConformanceRuleList();

            // Produces one result per input rule, in input order, including rules that fail or
            // cannot be created.
            foreach (var rule in rulesToRun)
            {
                // use the ruleToRun as base, then add conformance rule ID, etc.
                var resultRule = rule.Clone();
                resultRule.WindowGroupID = windowGroup.ID;

                // run the rule
                var instance = PKConformanceRulesStatic.CreateRunConformanceRule(resultRule.Assembly, resultRule.Class);

                if (instance != null)
                {
                    instance.ConformanceRule = resultRule;
                    instance.Environment = new PKEnvironment(
                                                        windowGroup.DataAccess.ConnectionString,
                                                        windowGroup.DataAccess.ConfiguratorImagesPath);

                    // Starting false means an exception in Conforms gives a Fail status, the
                    // exception message and a failed-record count of 0.
                    var isGood = false;
                    string outputMessage;
                    int failedRecordCount;

                    // catch any exceptions that occur within the rule code.
                    try
                    {
                        isGood = instance.Conforms(windowGroup, out outputMessage, out failedRecordCount);
                    }
                    catch (Exception ex)
                    {
                        outputMessage = ex.Message;
                        failedRecordCount = 0;
                    }

                    // populate results
                    if (isGood)
                    {
                        resultRule.RunStatus = RuleRunStatuses.Success;
                    }
                    else
                    {
                        resultRule.RunStatus = RuleRunStatuses.Fail;                        
                    }

                    // stuff msg into rule (normally, success/fail methods are in the calling code)
                    resultRule.RunOutputMessage = outputMessage;
                    resultRule.FailedRecordCount = failedRecordCount;
                }
                else
                {
                    // When no instance can be created, FailedRecordCount is left as cloned from
                    // the input rule.
                    resultRule.RunStatus = RuleRunStatuses.Fail;
                    resultRule.RunOutputMessage = 
                        string.Format(Strings.CouldNotCreateInterfaceUsingAssemblyAndClass, resultRule.Assembly, resultRule.Class);
                }

                returnVal.Add(resultRule);
            }

            return returnVal;
        }

        public bool KeepLineNumbersOnCopy
        {
            get { return m_bKeepLineNumbersOnCopy; }
            set { m_bKeepLineNumbersOnCopy = value; }
        }

        public bool EnableTranslator
        {
            get { return m_bEnableTranslator; }
            set { m_bEnableTranslator = value; }
        }

        /// <summary>
        /// Execute the custom function found in the solution knowledge library for the brand.
        /// </summary>
        /// <param name="libraryID">the solution knowledge library containing the custom function</param>
        /// <param name="functionName">the name of the function found in the library</param>
        /// <param name="createWindowgroupFromFirstParameter">create a windowgroup from the first parameter if it
        /// is a wsid</param>
        /// <param name="parameters">parameters used to execute the function found in the library</param>
        public object RunCustomPKFunction(int libraryID, string functionName, bool createWindowgroupFromFirstParameter, params object[] parameters)
        {
            var library = (AVSALibrary)((IDataAccess)oDA).GetLibrary();

            // convert the windowset id to a windowgroup.
            // if a windowonly is passed into the configurator it will
            // be kept in the windowgroup when the wsgroup is created
            if (createWindowgroupFromFirstParameter && NewWindowGroupFromWSID((int)parameters[0]))
            {
                parameters[0] = Windowgroup;
            }

            var param = new RunCustomPKFunctionParams()
            {
                LibraryID = libraryID,
                FunctionName = functionName,
                Parameters = parameters
            };

            return library.RunCustomPKFunction(param);
        }

        public UserConfigurationChangeManager UserConfigurationChanges
        {
            get { return m_oUserConfigurationChanges;}
            set { m_oUserConfigurationChanges = value; }
        }

        public string UserConfigurationChangesSerialized
        {
            get
            {
                if (m_oUserConfigurationChanges != null)
                {
                    return m_oUserConfigurationChanges.GetSerialization();
                }
                else
                {
                    return null;
                }
            }
            set
            {
                // A null or empty string clears the change manager, and the getter then returns
                // null.
                if (!string.IsNullOrEmpty(value))
                {
                    m_oUserConfigurationChanges = new UserConfigurationChangeManager();
                    m_oUserConfigurationChanges.LoadSerialization(value);
                }
                else
                {
                    m_oUserConfigurationChanges = null;
                }
            }
        }

        public ManufacturerMeasurementTypes GetBackendMeasurementType()
        {
            // The current brand's data access comes first, then oDA, then the display parameters.
            if (m_dctDataAccess != null && m_dctDataAccess.All.ContainsKey(this.CurrentBrandID))
            {
                return m_dctDataAccess.All[this.CurrentBrandID].BackendMeasurementType;
            }
            else if (oDA != null)
            {
                return oDA.BackendMeasurementType;
            }

            return NumericDisplayParameters.BackendMeasurementType;
        }

        /// <summary>
        /// Provide the handle of the window that the configurator should be targeted at.
        /// </summary>
        public IntPtr ParentWindowHandle
        {
            get;
            set;
        }

        public void RunForLoadTranslationsData()
        {
            oDA.LoadTranslationsData();
        }

        protected void SetBrandPKAndConfiguratorVersion(clsLineItemMaster lom)
        {
            Convertor.SetLineConfiguratorAndVersion(lom, GetConfiguratorVersion());
        }

        protected ConfiguratorVersionInfo GetConfiguratorVersion()
        {
            return new ConfiguratorVersionInfo()
            {
                ConfiguratorID = configuratorID,
                OverallVersionID = CurrentVersion,
                OverallVerionNumber = PKVersionNumber,
                BrandConfiguratorVersions = BrandConfiguratorVersions,
                BrandPKVersions = BrandPKVersions
            };
        }

        public WeltaRia.BusinessLogic.NumericDisplayParameters NumericDisplayParameters
        {
            get;
            private set;
        }

        /// <summary>
        /// Loads the product tree for a brand: the tree nodes followed by the windowsets.
        /// </summary>
        /// <param name="BrandID">Brand ID</param>
        /// <returns>InTreeList</returns>
        public InTreeList GetProductTreeForBrand(int BrandID)
        {
            var treeItems = new InTreeList();
            // An unknown brand gives an empty list.
            var brand = this.m_lBrands.Find(BrandID);

            if (brand != null)
            {
                using (var conn = new SqlConnection(brand.SqlConnectionString))
                {
                    // One connection serves both queries and is closed by the using block. Tree
                    // nodes come first, then windowsets.
                    conn.Open();

                    treeItems.AddRange(this.GetTreeNodes(conn));
                    treeItems.AddRange(this.GetWindowsetsForTree(conn));
                }
            }

            return treeItems;

        }

        /// <summary>
        /// Reads the tree nodes of the brand database.
        /// </summary>
        /// <returns>The tree nodes.</returns>
        private InTreeList GetTreeNodes(SqlConnection oConn)
        {
            var treeItems = new InTreeList();

            // ID, Parent and Name are read without a DBNull check, so a NULL in those columns
            // throws. A NULL TreeOrder leaves the node's default, and SQL Server sorts NULLs first
            // within each parent.
            using (var oCmd = new SqlCommand("SELECT ID, Parent, Name, TreeOrder FROM Tree ORDER BY Parent, TreeOrder", oConn))
            {
                using (var dr = oCmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        var node = new ImageOverlayTreeNode();
                        node.ID = dr.GetInt32(0);
                        node.ParentTreeID = dr.GetInt32(1);

                        node.Name = dr.GetString(2);
                        if (!dr.IsDBNull(3))
                        {
                            node.TreeOrder = dr.GetInt32(3);
                        }
                        // Every node read here is tagged with the WindowSet tree type.
                        node.SetTreeType(InTreeTypes.WindowSet);
                        treeItems.Add(node);
                    }
                }
            }

            return treeItems;
        }
    }
}
