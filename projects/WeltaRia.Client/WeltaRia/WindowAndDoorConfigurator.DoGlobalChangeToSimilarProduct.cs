#region Namespaces

using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.AProgrammingClassFactory;
using ZALDETIA.AProgrammingPoints;
using ZALDETIA.ApplicationQueryInterface;
using ZALDETIA.ASIVSA;
using ZALDETIA.BillOfMaterials;
using TormeVex;
using TormeVex.AssessmentQuestions;
using TormeVex.ExternalDataCache;
using TormeVex.ExtLib;
using TormeVex.Globalization;
using TormeVex.LogUtil;
using TormeVex.MiscInfo;
using TormeVex.NameValue;
using TormeVex.Parameters;
using TormeVex.PartCacheLib;
using TormeVex.Performance;
using TormeVex.Preferences;
using TormeVex.Quotation;
using TormeVex.RelatedItem;
using TormeVex.OrderAdditionalFees;
using TormeVex.Structs;
using TormeVex.SubConfigTransfer;
using TormeVex.Text;
using TormeVex.UserCtrl;
using TormeVex.VSA;
using TormeVex.WindowClassLibrary;
using TormeVex.WrappingLib;
using ZALDETIA.DataAccessInterface;
using ZALDETIA.IASIClassFactory;
using ZALDETIA.IConfigurator;
using WeltaRia.Data;
using WeltaRia.ZALRAZO;
using WeltaRia.DECGraphic;
using WeltaRia.TouchQuote;
using WeltaRia.PKTest.PKUpdate;
using WeltaRia.PKTest.PKValidation;
using WeltaRia.BusinessLogic;
using StockUnit.Common.Data;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Interop;

#endregion // Namespaces

namespace WeltaRia
{
    /// <summary>
    /// Configuration object
    /// </summary>
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, TormeVex.ABTesting.IABTestConsumer,
        TormeVex.ABTesting.IABTestConsumerInAppDomain, IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {
        /// <returns>true if the changes results in a successful configured unit, false otherwise.</returns>
        private bool DoGlobalChangeToSimilarProduct(GlobalChangesParameters parameters) {
            // This is filled by the step between product selection and DEC. When it stays null or
            // empty, the unit can be checked for completeness without the dialog.
            LimitationList oLimitations = null;

            // Only an empty or null change list is expected here. The override step below still
            // runs when changes are present.
            Debug.Assert(parameters.GlobalChanges == null || parameters.GlobalChanges.Count == 0,
                "Global Changes is not currently supported for this option");

            TormeVex.Quotation.clsLineItemMaster LIM = parameters.LIM;
            bool blnSuccessfullyChangeProduct = false;

            try {
                // This is paired with the reset in finally, so the PK error XML mode is restored
                // even when the nomenclature brand lookup throws.
                ModfifyPkErrorXML(true);
                //
                //Step1: Convert the LIM to WG.
                //
                WeltaRia.BusinessLogic.Convertor oConvertor = GetConvertor();
                WeltaRia.BusinessLogic.ConvertLIMToWGParams paramtersforConvertor =
                    new WeltaRia.BusinessLogic.ConvertLIMToWGParams {
                        DataAccess = oDA,
                        ScreensRequired = bScreensRequired,
                        ParentConfiguratorType = ParentConfiguratorType,
                        CheckPKUpdate = false,
                        Preferences = oDA.SeldaVexAppConfig.ApplyPrefsToLostAnswersOnUpdate
                            ? m_lPreferences
                            : null,
                        ForCopy = false,
                        LoadAssessmentConfiguration = TQWinAssessmentTypes.None,
                        UpdateTheWorld = true
                    };

                // IDs are reset on conversion only when update-lines logic is requested. The same
                // flag later drives the line conversion of the changed group.
                paramtersforConvertor.ResetIDs = parameters.DoUpdateLinesLogic;
                AWindowGroup WG = oConvertor.ConvertLIMToWG(LIM, paramtersforConvertor);

                parameters.PKUpdateMessages = paramtersforConvertor.PKUpdateMessages;
                // A cancelled worker is reported as no matching product and returns false. Every
                // cancellation check in this method does the same.
                if (parameters.Worker != null && parameters.Worker.CancellationPending) {
                    parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                    return false;
                }
                //
                //Step2: PK Matching and peform logic if nomenclature would succ.
                //
                WeltaRia.Data.IAppDataAccess oNomenclatureDataAccess = null; //nomenclature brand
                TormeVex.Brands.Brand nomenclatureBrand =
                    m_lBrands.Find(parameters.NomenclatureBrandID);

                //create a nomeclature windowgroup.
                WeltaRia.BusinessLogic.AddFormBusinessLogic addFormLogic =
                    new WeltaRia.BusinessLogic.AddFormBusinessLogic(m_dctDataAccess, m_ConfigAppObject, true);
                AWindowGroup nomenclatureWindowGroup;
                // A missing brand, a brand that does not define nomenclature, or a brand with no
                // data access is an error rather than a failed match, so it throws instead of
                // adding a result.
                if (nomenclatureBrand == null || !nomenclatureBrand.DefinesNomenclature ||
                    !m_dctDataAccess.All.TryGetValue(
                        nomenclatureBrand.BrandID,
                        out oNomenclatureDataAccess)) {
                    throw new ApplicationException("The specified nomenclature brand is not available.");
                }

                Nullable<GlobalChangeResult> resultCode;
                nomenclatureWindowGroup =
                    WeltaRia.BusinessLogic.BusinessLogicNomenclature.CreateNomenclatureWindowGroup(
                        oNomenclatureDataAccess,
                        WG, addFormLogic,
                        parameters.NomenclatureID, NomenclatureRoles.None, out resultCode);
                // No nomenclature window group means no change. A result code is added only when
                // the search step supplied one.
                if (nomenclatureWindowGroup == null) {
                    if (resultCode.HasValue) {
                        parameters.AddResult(resultCode.Value);
                    }
                    return false;
                }
                //now try to apply any answer overrides to this window group and see which ones stick. 
                if (parameters.GlobalChanges != null && parameters.GlobalChanges.Count != 0) {
                    // Overrides are applied to the first window of the first windowset only.
                    ApplyNomenclatureAnswerOverrides(parameters,
                        nomenclatureWindowGroup.WindowSets[0].Windows[0]);
                    //just return if the answer overrides did not take.
                    if (parameters.Results.Count != 0) {
                        return false;
                    }
                }

                // The nomenclature group is brought up to date after the overrides, so the search
                // sees the new answers.
                RunUpdateTheWorld(nomenclatureWindowGroup, true, true, false, false);

                int nNomenSearchBrandParameter = parameters.BrandIDSearchOption;
                // A brand search option of -2 means the current brand of the converted unit. Any
                // other value is passed to the search unchanged.
                if (nNomenSearchBrandParameter == -2) {
                    nNomenSearchBrandParameter = WG.DataAccess.CurrentBrandID;
                }
                WeltaRia.Data.NomenclatureSearchResultList oNomenclatureSearchResults =
                    WeltaRia.BusinessLogic.BusinessLogicNomenclature.GetNomenclatureSearchResults(
                        m_dctDataAccess,
                        nomenclatureWindowGroup,
                        nNomenSearchBrandParameter,
                        false,
                        NomenclatureRoles.None);

                // An empty or null search result list is reported as no matching product.
                if (oNomenclatureSearchResults == null || oNomenclatureSearchResults.Count == 0) {
                    parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                    return false;
                }
                //Now Validate the match results, ie choose the variance from all passing variance.
                //First clone data objects.
                Dictionary<int, IAppDataAccess> clonedDictionary = new Dictionary<int, IAppDataAccess>(
                    m_dctDataAccess.All.Count);
                // Each candidate is validated against cloned data access, indexed by its brand ID,
                // so validation does not alter the shared data access objects.
                WeltaRia.BusinessLogic.BusinessLogicNomenclature.CloneDataAccessForNomenclatureSearch(
                    oNomenclatureSearchResults, m_dctDataAccess.All, clonedDictionary);

                WeltaRia.Data.NomenclatureSearchResultList
                    validVariants = new NomenclatureSearchResultList();

                // Every candidate is validated, and only those whose validation returns non-null
                // are kept.
                foreach (WeltaRia.Data.NomenclatureSearchResult result in
                    oNomenclatureSearchResults) {
                    if (parameters.Worker != null && parameters.Worker.CancellationPending) {
                        parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                        return false;

                    }
                    //Validate each variance we got back from the search.
                    try {
                        WeltaRia.Data.QAPairList attributes = null;
                        DimensionList newDims = null;
                        LimitationList rulePassed = null;
                        Boolean foundDims;
                        GetNomenclatureSearchSettingsParams parametersForNomenclatureSearch
                            = new GetNomenclatureSearchSettingsParams(nomenclatureWindowGroup.WindowSets[0]);
                        nomenclatureWindowGroup.LibraryObject.GetNomenclatureSearchSettings(
                            parametersForNomenclatureSearch);
                        TormeVex.UnitQAPairList questionsOnDifferentAssembliesInSearchResult;
                        if (WeltaRia.BusinessLogic.BusinessLogicNomenclature.ValidateNomenclatureSearchResult(
                            result,
                                nomenclatureWindowGroup,
                                clonedDictionary[result.BrandID],
                                m_ConfigAppObject,
                                parameters.Worker,
                                null,
                                parametersForNomenclatureSearch,
                                out attributes,
                                out newDims, out rulePassed, out foundDims, out questionsOnDifferentAssembliesInSearchResult) != null) {
                            validVariants.Add(result);
                        }
                    }
                    catch { }

                }

                if (parameters.Worker != null && parameters.Worker.CancellationPending) {
                    parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                    return false;
                }

                // This is reached when every candidate failed or threw. It is reported the same
                // way as an empty search.
                if (validVariants.Count == 0) {
                    parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                    return false;
                }

                //
                //
                //Combined Product Selection.
                //

                DecDialogResults selectionResult;
                AWindowGroup changedWindowGroup = null;

                TormeVex.Quotation.clsLineItemMaster newLIM = null;

                // With more than one valid variant the user must pick one, so the combined dialog
                // is shown with the whole list.
                if (validVariants.Count > 1) {
                    selectionResult = RunCombinedProductSelectionAndDECForChangeProduct(WG, nomenclatureWindowGroup,
                        ref changedWindowGroup, LIM, out newLIM, validVariants, null, null,
                        nNomenSearchBrandParameter, parameters);
                }
                else {
                    WeltaRia.Data.NomenclatureSearchResult result =
                        validVariants[0];
                    changedWindowGroup = nomenclatureWindowGroup;
                    bool blnNeedToUpdateTheWorld = false;
                    // The window group may be replaced to fit the result's brand, so the current
                    // brand is switched to its data access afterwards.
                    addFormLogic.VerifyWindowGroup(result.BrandID, ref changedWindowGroup,
                        ref blnNeedToUpdateTheWorld, WG);
                    SwitchCurrentBrand(changedWindowGroup.DataAccess);
                    AWindowset matchWindowset = addFormLogic.RetrieveChosenWindowsetObject(result.WindowSetID,
                        result.BrandID, null, false, false);
                    if (matchWindowset == null) {
                        parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                        return false;
                    }

                    WeltaRia.BusinessLogic.BusinessLogicLayoutQuestions logic = new
                        WeltaRia.BusinessLogic.BusinessLogicLayoutQuestions(ConfigAppObject, false);
                    Question unansweredQuestion;
                    Dictionary<Guid, HashSet<Guid>> questionsToKeep = null;
                    // Answers the search result requires are applied first. questionsToKeep then
                    // limits which layout questions count as still needing input.
                    logic.ApplyRequiredAnswersForSearchResult(nomenclatureWindowGroup, matchWindowset,
                        ref questionsToKeep, NomenclatureRoles.None);
                    // Layout questions still unanswered need the user, so the dialog is shown for
                    // this one windowset.
                    if (WeltaRia.BusinessLogic.BusinessLogicLayoutQuestions.
                        LayoutQuestionsNeedInput(matchWindowset, out unansweredQuestion, questionsToKeep)) {
                        selectionResult = RunCombinedProductSelectionAndDECForChangeProduct(WG,
                            nomenclatureWindowGroup,
                            ref changedWindowGroup, LIM, out newLIM, null, matchWindowset, null,
                            nNomenSearchBrandParameter, parameters);
                    }
                    else {
                        bool isBetterGood = false;
                        // This applies the matched windowset to the changed group as a new unit
                        // and then validates its mulls before the DEC step.
                        addFormLogic.RunLogicForWindowSetAdd(out _, ref changedWindowGroup,
                            matchWindowset, WeltaRia.BusinessLogic.EUnitType.eUT_HRU, null,
                            Guid.Empty, null);
                        addFormLogic.PerformMullValidation(changedWindowGroup, matchWindowset);
                        if (parameters.Worker != null && parameters.Worker.CancellationPending) {
                            parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                            return false;

                        }
                        int nTotalLinesAdded = 0;
                        int nTotalLinesRemoved = 0;

                        //this next call also calls calculates all the limitions with it again, so we need to update the world first
                        //so all the events are flushed and such.
                        WeltaRia.BusinessLogic.BusinessLogicDEC.BetweenInitialProductSelectionAndDEC(
                            changedWindowGroup, WG, out oLimitations, false, ref nTotalLinesAdded,
                            ref nTotalLinesRemoved, NomenclatureRoles.None, null, null, false);
                        bool windowGroupIsComplete = false;

                        //Disregard DEC rules and examine just the PK and user prompt rules now.
                        if (oLimitations == null || oLimitations.Count == 0) {
                            // The world is updated first so pending events are flushed before the
                            // limitations are recalculated.
                            RunUpdateTheWorld(changedWindowGroup, true, true, false, false);
                            //mscTT6678 redo this to not even show the form if it's valid.
                            ArrayList localOLimits =
                                changedWindowGroup.CalcAllLimitations(true, false, true, true);

                            windowGroupIsComplete =
                                WeltaRia.BusinessLogic.BusinessLogicDEC.DetermineIfUnitComplete(
                                    changedWindowGroup,
                                    localOLimits);
                        }

                        //If user or preference can be installed  we'll consider the WG done, treat it as a no DEC needed scenario, 
                        //do it after the fix for, widgrplmstr_add was locked, but DEC wasn't programmed.
                        if (windowGroupIsComplete) {
                            // A complete unit skips the dialog. Soft stops are cleared, and the
                            // line is converted directly as a changed product.
                            WeltaRia.BusinessLogic.BusinessLogicDEC.ClearSoftStops(
                                changedWindowGroup);
                            selectionResult = DecDialogResults.OK;
                            m_iReturnCode = ConfiguratorReturnCode.DoLineItemMaster;
                            // The current brand must match the changed group before converting it
                            // to a line.
                            SwitchCurrentBrand(changedWindowGroup.DataAccess);
                            newLIM = ConvertWGToLIMForExistingLine(LIM, changedWindowGroup, false, true, false,
                                true, parameters.DoUpdateLinesLogic, parameters.DoUpdateLinesLogic, true,
                                TormeVex.InitialConfigurationMethods.ChangedProduct, false);
                            // A special order approval requirement on the changed group is carried
                            // up to the configurator. An approval value of None leaves the
                            // existing setting alone.
                            if (changedWindowGroup.ForceQuoteSpecialOrderApproval !=
                                QuoteSpecialOrderApprovalChanges.None) {
                                ForceQuoteSpecialOrderApproval =
                                    changedWindowGroup.ForceQuoteSpecialOrderApproval;
                            }
                        }
                        else {
                            selectionResult = RunCombinedProductSelectionAndDECForChangeProduct(WG,
                                nomenclatureWindowGroup, ref changedWindowGroup, LIM, out newLIM, null, null,
                                oLimitations, nNomenSearchBrandParameter, parameters);
                        }
                    }
                }

                // Only an OK dialog or a direct conversion counts as success. On success the
                // caller's LIM is replaced with the new one.
                blnSuccessfullyChangeProduct = (selectionResult == DecDialogResults.OK);
                if (blnSuccessfullyChangeProduct) {
                    parameters.LIM = newLIM;
                    // The success message names the first windowset of the changed group.
                    string newProductName = changedWindowGroup.WindowSets[0].Name;
                    string productName = string.Format(
                        Strings.SuccessfullyChangedToProductName,
                        newProductName);
                    parameters.AddResult(GlobalChangeResult.Success, productName);
                }
                else {
                    parameters.AddResult(GlobalChangeResult.NoProductMatchesFoundMatchingChanges);
                }
            }
            finally {
                // The PK error XML mode is reset on every exit, including the early returns above.
                ModfifyPkErrorXML(false);
            }
            return blnSuccessfullyChangeProduct;
        }

        /// <summary>
        /// This function set all the overrides on the questions for the passed in arraylist to their new values.
        /// It also goes through and looks for the global change that doesn't have a question to override, this means the
        /// question is not visible, so, it looks to see if the blank answer was selected.If blank answer was selected
        /// it records the globalchange as reflecting a answer selection.
        /// </summary>
        /// <param name="parameters"></param>
        /// <param name="nomenclatureWindow"></param>
        private void ApplyNomenclatureAnswerOverrides(GlobalChangesParameters parameters, AWindow nomenclatureWindow) {
            bool needToFillWrap = false;
            bool anyChangeNotReflected = false;


            // Each change is matched by question display name and replacement answer display name,
            // not by ID.
            foreach (GlobalChange globalChange in parameters.GlobalChanges) {
                string questionDisplayName = globalChange.Name; //is the question display name for these items.
                string answerDisplayName = globalChange.ReplacementValue; //the answer override for the overriden question.

                // A replacement made only of whitespace asks for the blank answer.
                bool wantToUseTheBlankAnswer = (answerDisplayName.Trim().Length == 0);
                bool imGood = false;
                foreach (QuestionGroup qg in nomenclatureWindow.QuestionGroups) {
                    foreach (Question question in qg.Questions) {
                        //Find the question we want to override.
                        //NOTE: next break is here to get us to the next override answer when we're sucessfully done with 
                        //this override.
                        if (question.DisplayName != questionDisplayName) { continue; }
                        // Only multiple-choice questions can be overridden.
                        if (!question.IsMultiChoice()) { continue; }
                        //change the answer only if the question is visible
                        if (!question.Visible) {
                            if (wantToUseTheBlankAnswer) {
                                //enter in, question not visible, wants the blank answer, that's and imGood case.
                                imGood = true;
                            }
                            //in either case don't try to override the answers.

                            continue;
                        }

                        Answer ansToSelect = null;
                        foreach (Answer answer in question.Answers) {
                            // Hidden answers are never selected. An exact display name match wins
                            // over the blank answer only when it appears earlier in the list.
                            if (!answer.Visible) { continue; }
                            //find the answer that matches the one we want, precedence goes first to an exact name match
                            //and then to the blank answer if we want the blank answer
                            //NOTE: The last 2 ifs are here to get us to the next override answer when we're sucessfully done with 
                            //this override.
                            if (answer.DisplayName == answerDisplayName) {
                                ansToSelect = answer;
                                break;
                            }
                            if (wantToUseTheBlankAnswer && answer.Visible && answer.IsBlankAnswer()) {
                                ansToSelect = answer;
                                break;
                            }
                        }

                        //if we did not find the answer we want, end this answer processing,we're not good for this one.
                        if (ansToSelect == null) { break; }

                        //if we're already selected the right answer, there is nothing to do, that is a good thing, but, don't set needToFillWrap
                        if (ansToSelect == question.CurrentAnswer) {
                            // An answer that is already selected counts as reflected but needs no
                            // refill.
                            imGood = true;
                            break;
                        }

                        //if the question is locked.You cannot override a locked question.  End this override right now.   We can still check all the questions with same
                        //name, since we might get another question of the same name which is not locked, and then the override would take.
                        if (question.Locked) { break; }

                        //ok, we want to set this question, and its' enabled, so were not in violation of any other rule, just DIM or whatever that
                        //will get us cycled, so just do i answer.
                        nomenclatureWindow.TrackQuestionChange(question, ansToSelect, AnsweredBy.GlobalChanges);
                        //override this answer because we JUST confirmed that we need to do that.
                        imGood = true;
                        // A refill is needed because an answer actually changed.
                        needToFillWrap = true;
                        // This leaves only the inner loop. Same-named questions in later groups
                        // are still examined and may be set too.
                        break; //get out of this question group loop.
                    }
                }

                // One unreflected change is enough to add a single
                // QuestionAnswerNotReflectedOnAllProducts result after the loop, which makes the
                // caller stop.
                if (!imGood) {
                    //MSC#2505-Begin
                    //record this fact since it mean this global change did not actually reflect the answer effect.
                    anyChangeNotReflected = true;
                    //MSC#2505-End
                }

            } //end of the for each overrides.

            if (anyChangeNotReflected) {
                parameters.AddResult(GlobalChangeResult.QuestionAnswerNotReflectedOnAllProducts);
            }

            //if we did any answe selecting, then we need to refill the windows, so
            //that the windows shows what we selected.
            if (needToFillWrap) {
                // The windowset is refilled once after all changes, so the windows show the new
                // selections.
                nomenclatureWindow.ParentWindowset.FillWindowsWrap();

            }
        }

        /// <summary>
        /// Shows the combined product selection and DEC dialog so the user can finish changing the product.
        /// </summary>
        /// <returns>OK when a new line item master was produced, Cancel otherwise.</returns>
        private DecDialogResults RunCombinedProductSelectionAndDECForChangeProduct(AWindowGroup originalWindowGroup,
            AWindowGroup nomenclatureWindowGroup, ref AWindowGroup changedWindowGroup,
            TormeVex.Quotation.clsLineItemMaster originalLIM,
            out TormeVex.Quotation.clsLineItemMaster newLIM,
            WeltaRia.Data.NomenclatureSearchResultList resultsToDisplay, AWindowset matchWindowset,
            LimitationList nomenclatureFailureMessages, int targetBrandID, GlobalChangesParameters parameters) {
            // Each dialog run gets a fresh session ID, shared with the performance data.
            m_ConfigAppObject.ConfiguratorSessionID = Guid.NewGuid();
            ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

            // The changed group is preferred as the dialog's starting group, and the original is
            // used when no change has been made yet.
            WeltaRia.DECGraphic.CombinedProductSelectionAndDECConfiguration oConfiguration =
                new WeltaRia.DECGraphic.CombinedProductSelectionAndDECConfiguration(
                    null, originalLIM, m_ConfigAppObject, m_oQuote, false, bScreensRequired, oDA,
                    m_dctDataAccess, m_sToken, iconAppIcon,
                    WeltaRia.BusinessLogic.BusinessLogicDEC.GetDECFormTitle(oDA.SeldaVexAppConfig,
                        oClientInfo),
                    NumericDisplayParameters.DisplayMeasurementType, NumericDisplayParameters.FractionTolerance,
                    KeepOverRidePricing, KeepOverriddenCustomerPricing, GetConfiguratorVersion(),
                    m_bIsDealerQuoteLine, m_iNextMinorLineNumber, m_NoClientStockUnits, false, false, bReadOnly,
                    this.ApplicationObject, this.ProgrammingPoints, PreferenceGroupsConfiguration,
                    PreferenceGroupsConfigurationXML, m_oAppConfigCP, changedWindowGroup ?? originalWindowGroup,
                    ConfigurationSessionPerformanceData, bRemote, ParentWindowHandle, oClientInfo,
                    bSpecialOrderUnit, null, m_oUserConfigurationChanges, null) {
                    ChangeProductNomenclatureWindowGroup = nomenclatureWindowGroup,
                    ChangeProductOriginalWindowGroup = originalWindowGroup,
                    ChangeProductSearchResults = resultsToDisplay,
                    ChangeProductWindowset = matchWindowset,
                    ChangeProductFailureMessages = nomenclatureFailureMessages,
                    ChangeProductTargetBrandID = targetBrandID,
                    DisplayWarrantyInfo =
                        new Action<TormeVex.Quotation.clsLineItemMaster>(DisplayWarrantyInfo)
                };

            // Building and disposing the dialog inside the action keeps its whole lifetime on
            // whichever thread runs the action.
            Action showDialog = () => {
                using (WeltaRia.DECGraphic.CombinedProductSelectionAndDEC dialog =
                    new WeltaRia.DECGraphic.CombinedProductSelectionAndDEC(oConfiguration,
                        WeltaRia.BusinessLogic.ConfigurationSessionContexts.ChangeProduct, null, null)) {
                    // Cancellation is checked again right before showing, since the worker may
                    // have been cancelled while waiting for the UI thread.
                    if (parameters.Worker == null || !parameters.Worker.CancellationPending) {
                        dialog.ShowDialog();
                        UpdateState(dialog, oConfiguration, true);
                    }
                }
            };

            //the dialog must be shown on the UI thread when we are running on a worker.
            System.Windows.Threading.Dispatcher uiDispatcher = parameters.UIDispatcher;
            // Without a dispatcher from the caller, the application's dispatcher is used when a
            // WPF application exists.
            if (uiDispatcher == null && System.Windows.Application.Current != null) {
                uiDispatcher = System.Windows.Application.Current.Dispatcher;
            }
            // On the UI thread itself the action runs directly instead of through Invoke.
            if (uiDispatcher == System.Windows.Threading.Dispatcher.CurrentDispatcher) {
                uiDispatcher = null;
            }

            if (uiDispatcher != null) {
                uiDispatcher.Invoke(showDialog);
            }
            else {
                showDialog();
            }

            // Success is read from the configurator's return code, not from the dialog's own
            // result. The windowgroup and first output line are then taken as the change.
            if (m_iReturnCode == ConfiguratorReturnCode.DoLineItemMaster) {
                changedWindowGroup = windowgroup;
                newLIM = oConfiguration.OutputLineItemMasters[0];
                return DecDialogResults.OK;
            }

            // Any other return code yields no line and Cancel.
            newLIM = null;
            return DecDialogResults.Cancel;
        }

        /// <summary>
        /// Main entry point for compilation.  will create a new WG from the given wsid number
        /// </summary>
        /// <param name="windowsetID"></param>
        /// <param name="attributes">
        /// QAPair list of common question names and their selected answers
        ///     alone.  This config object will apply the standard shift and answer
        ///     values as it sees the attributes the system-level will pass values
        ///     through and warn on any failures.  <b> Attributes should not be null.</b>
        /// </param>
        /// <param name="lim">the lim we make for this wg</param>
        /// <param name="widthDisplayName">the maximum width display name for the smallest window size for this product
        /// that will open up for manufactuirng(for new windows)</param>
        /// <param name="heightDisplayName">(for new windows) the maximum height display name for the smallest window size for this product
        /// that will open up for manufactuirng</param>
        /// <param name="nextWidthDisplayName">(existing windows) the maximum width display name for current widow size
        /// that is still can be CONFIGURED be manufacturing.   This number can be lower than the size we just calculated.</param>
        /// <param name="nextHeightDisplayName">(existing window) the maximum height display name for current widow size
        /// that is still can be CONFIGURED be manufacturing.  This number can be lower than the size we just calculated.</param>
        /// <returns>if everything works</returns>
        ///  MakeModel,PanelModel,ColorModel,PanelSize,SashType,Operator,SashMutins,RouteB_For_Mutins,PanelMutins,SpecialGlassType
        ///  TSTPW20SG,24,GRAPHITE,32,VENTFM,PATIO_LH,NONE,LONGER,NONE,1.125
        /// <remarks>Voila.Old skooler</remarks>
        public bool NewLineItemMasterFromStandardSize(int windowsetID, string attributes,

            //comp-to-nonmanaged compatibility
            ref string lim, ref string widthDisplayName, ref string heightDisplayName, ref string nextWidthDisplayName,
            ref string nextHeightDisplayName,
            //results return
            out string Results) {
            // An empty or null lim string starts from a fresh line item master. Otherwise the
            // serialized line is loaded and updated in place.
            TormeVex.Quotation.clsLineItemMaster oLim = new TormeVex.Quotation.clsLineItemMaster();
            if (!string.IsNullOrEmpty(lim)) {
                oLim.LoadSerialization(lim);
            }
            TormeVex.GlobalChangeList oAttributes = new TormeVex.GlobalChangeList();
            // Empty attributes give an empty change list rather than null, matching the overload's
            // rule that attributes are never null.
            if (!string.IsNullOrEmpty(attributes)) {
                oAttributes.LoadSerialization(attributes);
            }

            GlobalChangesResultInfoList oResults;
            bool retvalue = NewLineItemMasterFromStandardSize(windowsetID, oAttributes,
                ref oLim,
                ref widthDisplayName, ref heightDisplayName, ref nextWidthDisplayName, ref nextHeightDisplayName,
                out oResults);

            // The lim string is rewritten only on success; on failure the caller keeps its
            // original value. Results is serialized in every case, since the overload always
            // creates it before any early return.
            if (retvalue) {
                lim = oLim.GetSerialization();
            }

            Results = oResults.GetSerialization();
            return retvalue;
        }

        /// <summary>
        /// This always returns true; the windowsets come back serialized through the ref string.
        /// </summary>
        public bool GetWindowsetsForPKTesting(ref string windowsets) {
            windowsets = oDA.GetAllWindowsetsInTree().GetSerialization();
            return true;
        }

        /// <summary>
        /// This always returns true; the PK-testing attributes come back serialized through the ref
        /// string.
        /// </summary>
        public bool GetAttributeListForPKTesting(ref string attributes) {
            attributes = oDA.GetAttributesForPKTesting().GetSerialization();
            return true;
        }

        public bool CalculateNumberOfStandardFrameSizeAvailable(int windowsetID,
            //comp-to-nonmanaged compatibility
            //results return
            ref int numberOfFrameSizeAvailable) {
            //get values
            string widthDisplayName = string.Empty;
            string heightDisplayName = string.Empty;
            string nextWidthDisplayName = string.Empty;
            string nextHeightDisplayName = string.Empty;

            //macke the WG
            if (!NewWindowGroupFromWSID(windowsetID)) {
                return false;
            }

            AWindowGroup oWG = windowgroup;

            //there's only one windowset on this WG and one window in this windowset
            if (oWG.WindowSets.Count != 1 || oWG.WindowSets[0].Windows.Count != 1) {
                return false;
            }

            //set this booger and get its named window
            AWindowset oWS = oWG.WindowSets[0];
            AWindow oWindow = oWS.Windows[0];


            //call this thing in until we're maxed out
            bool callagain = true;
            // The | binds tighter than &&, so this reads callagain && (next width not empty |
            // firstPass). The first pass always runs, even with empty names. Later passes run only
            // while the previous call returned true and handed back a non-empty next width.
            for (bool firstPass = true; callagain && !string.IsNullOrEmpty(nextWidthDisplayName) | firstPass; firstPass = false) {
                // Each pass feeds the next size returned by the previous pass back in as the size
                // to apply. On the first pass both names are still empty.
                widthDisplayName = nextWidthDisplayName;
                heightDisplayName = nextHeightDisplayName;
                callagain = ApplyCallSizeAndFindNext(
                    oWG,
                    oWS,
                    oWindow,
                    ref widthDisplayName,
                    ref heightDisplayName,
                    out nextWidthDisplayName,
                   out nextHeightDisplayName,
                    ref numberOfFrameSizeAvailable);
            }

            // This is false when ApplyCallSizeAndFindNext returned false. It is true when the loop
            // stopped because no further width was handed back. numberOfFrameSizeAvailable holds
            // whatever count the calls accumulated.
            return callagain; //gets set when we max out by the ApplyCalSizeAndFindNext method when it gets to far.
        }

        public bool GetWindowsetsForPKTesting(ref NameIDList windowsets) {
            windowsets = oDA.GetAllWindowsetsInTree();
            return true;
        }

        public bool GetAttributeListForPKTesting(ref PreferenceGroup attributes) {
            attributes = oDA.GetAttributesForPKTesting();
            return true;
        }

        /// <summary>
        /// Main entry point for compilation.  will create a new WG from the given
        /// wsid number
        /// </summary>
        /// <param name="attributes">
        /// QAPair list of common Question names and their selected answers
        /// alone.  This config object will apply the standard shift and answer
        /// values as it sees the attributes the system-level will pass values
        /// through and warn on any failures.  <b> Attributes should not be null.</b>
        /// </param>
        /// <param name="lim">the lim we make for this wg</param>
        /// <param name="widthDisplayName">the maximum width display name for the smallest window size for this product
        /// that will open up for manufactuirng(for new windows)</param>
        /// <param name="heightDisplayName">(for new windows) the maximum height display name for the smallest window size for this product
        /// that will open up for manufactuirng</param>
        /// <param name="nextWidthDisplayName">(existing windows) the maximum width display name for current widow size
        /// that is still can be CONFIGURED be manufacturing.   This number can be lower than the size we just calculated.</param>
        /// <param name="nextHeightDisplayName">(existing window) the maximum height display name for current widow size
        /// that is still can be CONFIGURED be manufacturing.  This number can be lower than the size we just calculated.</param>
        public bool NewLineItemMasterFromStandardSize(int windowsetID, TormeVex.GlobalChangeList attributes,
            ref
    CommonLibrary.Quotation.clsLineItemMaster lim, ref string widthDisplayName, ref string heightDisplayName,
            ref string nextWidthDisplayName,
            ref string nextHeightDisplayName, out GlobalChangesResultInfoList Results) {
            // This is paired with the reset in finally, so the PK error XML mode is restored on
            // every exit path, including exceptions.
            ModfifyPkErrorXML(true);
            try {
                // Results is assigned before any early return, so callers can always read it, even
                // when false is returned.
                Results = new GlobalChangesResultInfoList();
                //apply the standard questions
                //create the wg from the wsid
                bool isBetterGood = true;
                bool fillAppController = false; //global changes do not need answers filled into an app controller

                //macke the WG
                if (!NewWindowGroupFromWSID(windowsetID)) {
                    return false;
                }

                AWindowGroup oWG = windowgroup;

                //there's only one windowset on this WG and one window in this windowset
                if (oWG.WindowSets.Count != 1 || oWG.WindowSets[0].Windows.Count != 1) {
                    return false;
                }

                //set this booger and get its named window
                AWindowset oWS = oWG.WindowSets[0];
                AWindow oWindow = oWS.Windows[0];

                //get flag tthat tells us to ignore the visibility of the questions too
                bool ignoreVisible = oWG.SeldaVexAppConfig.ApplyGlobalChangesToInvisibleQandA;

                //limits in the way, cause you only either apply Q's, Grille Q's or DIM Q's, so set the min and the max
                //then set the correct values.   We choose the smallest diff.
                int dimGroupMinOrderDiff = oWindow.DimensionGroup.GroupOrder == 0
                    ? int.MinValue
                    : ((oWindow.DimensionGroup.GroupOrder));
                // A group order of 0 marks the group as unordered. The dimension order then
                // becomes int.MinValue and the grille order int.MaxValue, so an unordered
                // dimension group sorts first and an unordered grille group sorts last. Example:
                // dimension order 5 and grille order 3 give 5 and 3. Dimension 0 and grille 3 give
                // int.MinValue and 3.
                int grilleGroupOrderDiff = oWindow.GrilleQuestionGroup.GroupOrder == 0
                    ? int.MaxValue
                    : oWindow.GrilleQuestionGroup.GroupOrder;
                // This is the lower of the two orders and bounds the first pass of window
                // questions. With dimension 5 and grille 3 it is 3, so questions ordered up to 3
                // are applied before anything else.
                int mininalGroupOrder = dimGroupMinOrderDiff <= grilleGroupOrderDiff
                    ? dimGroupMinOrderDiff
                    : grilleGroupOrderDiff;

                AWindowGroup wgToApplyChangesTo = null;

                // When the dimension group is unordered, the minimum is int.MinValue and this
                // pre-size pass is skipped entirely.
                if (mininalGroupOrder != int.MinValue)
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        Results,
                        true,
                        int.MinValue,
                        mininalGroupOrder,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                // The grille group comes before the dimension group here. Grille answers and the
                // window questions between the grille and dimension orders (3 to 5 in the example)
                // are applied before sizing, because they can affect which sizes are available.
                if (grilleGroupOrderDiff < dimGroupMinOrderDiff) {
                    //Apply the grille Questions stuff here
                    //apply grille qs - these calls updates for any change in grilles ap's and stacks counts for mulls
                    //if this is effected by DIM later the answer calls below update all.
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG,
                        attributes, null, //wrappingDefinitionIDList,
                        true, //aap global qs                                                    
                        true, //aap grille qs
                        ref isBetterGood,
                        ref fillAppController,
                        Results,
                        true, null, ignoreVisible);

                    //if the grille question group is defined before the dimension question group, then we want to set grille questions
                    //higher up on the ordering, because they should effect dimension selection somehow.
                    //apply wg/window level questions defined in the grille group, and only the ones lower in order than the dimension question group
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        Results,
                        true,
                        grilleGroupOrderDiff,
                        dimGroupMinOrderDiff,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                }

                //call this thing in until we're maxed out
                int numberOfDimSize = 0;
                //call the size method once to get the client to give us next values
                if (!ApplyCallSizeAndFindNext(oWG, oWS, oWindow, ref widthDisplayName, ref heightDisplayName,
                    out nextWidthDisplayName,
                    out nextHeightDisplayName, ref numberOfDimSize)) {
                    // The finally block still resets the PK error XML on this early return.
                    // Results stays as it was filled so far.
                    return false;
                }

                //The windows can still have unanswered dim and Grille questions exposed by Size dependency.
                //MSC#9552-begin
                //GlobalChanges,PK-Test and PK-update have their routines to answer unanswered dimenion Questions , the routine is there to answer from the fresh library.
                //The following function issues Global changes, that call WG logic, and replaces some of the answer with different QA, we choose not to refresh the library with clone because global-change should overwrite non global-change defines 
                //we don't want to use from-library defines.

                AnswerUnansweredDimensions(oWG, oWS);
                AnswerUnansweredDimensions(oWG, oWindow);
                //MSC#9552-end
                //MSC#8543-begin
                //When called size between the height/width code we apply the unanswered dimension group questions;
                if (grilleGroupOrderDiff < dimGroupMinOrderDiff) {
                    // if the grille group is ordered before the dimension group then apply the unanswered grille group questions now
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        Results,
                        true,
                        dimGroupMinOrderDiff,
                        int.MaxValue,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                }
                else {
                    // otherwise apply the Q's after the grille group
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true, ref
                            isBetterGood,
                        ref fillAppController,
                        Results,
                        true,
                        dimGroupMinOrderDiff,
                        grilleGroupOrderDiff,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                    //apply grille qs - these calls updates for any change in grilles ap's and stacks counts for mulls
                    //if this is effected by DIM later the answer calls below update all.
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG,
                        attributes, null, //wrappingDefinitionIDList,
                        true, //aap global qs                                                    
                        true, //aap grille qs
                        ref isBetterGood,
                        ref fillAppController,
                        Results,
                        true, null, ignoreVisible);

                    // When the grille group is unordered its order is int.MaxValue. The preceding
                    // call already covered everything from the dimension order up, so this last
                    // range would be empty.
                    if (grilleGroupOrderDiff != int.MaxValue) {
                        WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(
                            oWG,
                            attributes, null,
                            true, //apply to WG defined Qs
                            true, //apply to assembly level QS defines Qs
                            true,
                            ref isBetterGood,
                            ref fillAppController,
                            Results,
                            true,
                            grilleGroupOrderDiff,
                            int.MaxValue,
                            null,
                            ignoreVisible,
                            ref wgToApplyChangesTo);
                    }
                }

                //apply any unanswered Questions which are ordered after the Grille group ( based on Non Prog. answer)                    
                AnswerUnansweredQuestions(oWG, oWindow);

                //apply any unaswered Grille QS which are ordered after the Dim Group (based on Non Prog Answer)
                AnswerUnansweredGrilles(oWG, oWindow);

                //now apply any wrapping based Q stuff
                WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWrappingQuestions(oWG,
                    attributes, null, //wrappingDefinitionIDList,
                    true, //apply to WG defined Qs
                    true, //apply to assembly level wrap based QS defines Qs
                    true, //isBetterGood
                    ref isBetterGood, //isBetterGood
                    ref fillAppController,
                    Results,
                    true,
                    null, ignoreVisible, ref wgToApplyChangesTo);

                AnswerUnansweredWrappingQuestions(oWG);//Does not work in grille barren WC Windows. MSC#8543 and MSC#2829.      
                //MSC#8543-end
                //this call will draw and recalc and then lim it out
                //we need to recalc to show the right cost.
                if (!oWG.DrawMeUpdatesStartYs) {
                    // CalculateStartYs runs here only when DrawMe does not already update the
                    // start Ys, so they are computed exactly once before drawing.
                    oWG.CalculateStartYs();
                }

                // Drawing, the grille engine setup and application, and the limitation calculation
                // must all finish before conversion. Otherwise the line would be built from stale
                // geometry and cost.
                oWG.DrawMe();
                oWG.GrilleEngine.SetupSteps();
                oWG.GrilleEngine.ApplyGrilles();
                oWG.CalcAllLimitations(true, false);

                // The window group is converted into the passed-in line, and the ref parameter
                // receives the result.
                lim = ConvertWGToLIMForNewLine(lim, oWG);

                //MSC#8667-Begin
                if (RunNomenclaturePKTest) {
                    //To keep Callingsize appliable at the end of the routine.
                    m_oNomenclaturePKTestData =
                        WeltaRia.BusinessLogic.BusinessLogicNomenclature.CreateNomenclaturePKTestData(
                            m_dctDataAccess, m_ConfigAppObject, Windowgroup);
                }
                //MSC#8667-End
            }
            finally {
                ModfifyPkErrorXML(false);
            }

            return true;
        }

        /// <summary>
        /// Create a new lim using the wsid, set any other questions and answers
        /// it finds in the attributes to their new values provided the user can
        /// still install a standardize size unit.  You will want to call
        /// NewWGFromStandardSize, call your form for modifications and then call
        /// CommitNewLineItemMaster to get the lim from the problem.
        /// </summary>
        /// <param name="attributes">
        /// QAPair list of common Question names and their selected answers
        /// alone. Unknown answers are ignored as are unknown questions.
        /// This config object will apply the standard Question like MAKE and shift and answer values as it sees the attributes
        /// and will return warnings to tell the system level person trying the preview whats up.
        /// This list cannot be null
        /// </param>
        /// <param name="lim">the lim we make for this wg</param>
        public bool NewLineItemMasterFromFrameSize(int windowsetID, TormeVex.GlobalChangeList attributes,
            ref
    CommonLibrary.Quotation.clsLineItemMaster lim,
            //comp-to-nonmanaged compatibility
            ref float frameWidth,
            ref float frameHeight,
            //results return
            out GlobalChangesResultInfoList results) {
            // This pairs with the reset in finally, so the PK error XML mode is undone on every
            // exit.
            ModfifyPkErrorXML(true);
            try {
                //GlobalChangesParameters
                results = new GlobalChangesResultInfoList();
                //apply the standard questions
                bool isBetterGood = true;
                bool fillAppController = false; //global changes do not need answers filled into an app controller

                //macke the WG
                if (!NewWindowGroupFromWSID(windowsetID)) {
                    return false;
                }

                AWindowGroup oWG = windowgroup;

                //there's only one windowset on this WG and one window in this windowset
                if (oWG.WindowSets.Count != 1 || oWG.WindowSets[0].Windows.Count != 1) {
                    return false;
                }

                //set this booger and get its named window
                AWindowset oWS = oWG.WindowSets[0];
                AWindow oWindow = oWS.Windows[0];

                //set grow size here so all the code for the rest of the WG happens with grow size set.
                oWS.GrowSize = true;
                // This brings the new window group up to date before any global change is applied.
                RunUpdateTheWorld(oWG, false, false, false, true);

                //get flag tthat tells us to ignore the visibility of the questions too
                bool ignoreVisible = oWG.SeldaVexAppConfig.ApplyGlobalChangesToInvisibleQandA;

                //limits in the way, cause you only either apply Q's, Grille Q's or DIM Q's, so set the min and the max
                //then set the correct values.   We choose the smallest diff.
                int dimGroupMinOrderDiff = oWindow.DimensionGroup.GroupOrder == 0
                    ? int.MinValue
                    : ((oWindow.DimensionGroup.GroupOrder));
                int grilleGroupOrderDiff = oWindow.GrilleQuestionGroup.GroupOrder == 0
                    ? int.MaxValue
                    : oWindow.GrilleQuestionGroup.GroupOrder;
                int mininalGroupOrder = dimGroupMinOrderDiff <= grilleGroupOrderDiff
                    ? dimGroupMinOrderDiff
                    : grilleGroupOrderDiff;

                AWindowGroup wgToApplyChangesTo = null;

                if (mininalGroupOrder != int.MinValue)
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes,
                        null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        int.MinValue,
                        mininalGroupOrder,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                // Same ordering rule as the standard-size path: when the grille group precedes the
                // dimension group, grille and grille-range window questions go in before the frame
                // size is applied.
                if (grilleGroupOrderDiff < dimGroupMinOrderDiff) {
                    //Apply the grille Questions stuff here
                    //apply grille qs - these calls updates for any change in grilles ap's and stacks counts for mulls
                    //apply grille group qs - if this is effected by DIM later the answer calls below update all.
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG,
                        attributes, null, //wrappingDefinitionIDList,
                        true, //aap global qs                                                    
                        true, //aap grille qs
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        null,
                        ignoreVisible);

                    //if the grille question group is defined before the dimension question group, then we want to set grille questions
                    //higher up on the ordering, because they should effect dimension selection somehow.
                    //apply wg/window level questions defined in the grille group, and only the ones lower in order than the dimension question group
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        grilleGroupOrderDiff,
                        dimGroupMinOrderDiff,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                }

                //apply the frame stuff for local serach 
                TormeVex.ApplyFrameSizeForPKTestingParams parameters =
                    new ApplyFrameSizeForPKTestingParams {
                        FrameWidthToApply = frameWidth,
                        FrameHeightToApply = frameHeight,
                        SourceWindowgroup = oWG,
                        TargetWindowset = oWS,
                        TargetWindow = oWindow
                    };

                // The frame width and height are applied only after the pre-size questions. The
                // update that follows lets size-dependent questions appear before the dimension
                // questions are answered.
                oWG.LibraryObject.ApplyFrameSizeForPKTesting(parameters);
                RunUpdateTheWorld(oWG, false, false, false, true);

                //MSC#9552-begin
                //GlobalChanges,PK-Test and PK-update have their routines to answer unanswered dimenion Questions , the routine is there to answer from the fresh library.
                //The following function issues Global changes, that open WG, and replaces some of the current answer with different QA, we choose not to refresh the library with clone because global-change should overwrite non global-change defines 
                //we don't want to use from-library defines.
                AnswerUnansweredDimensions(oWG, oWS);
                AnswerUnansweredDimensions(oWG, oWindow);
                //MSC#9552-end
                //The windows can still have unanswered dim and Grille questions exposed by Size dependency.

                //MSC#8543-begin
                //When frame sizes we apply the unanswered dimension group questions;
                if (grilleGroupOrderDiff < dimGroupMinOrderDiff) {
                    // if the grille group is ordered before the dimension group then apply the unanswered grille group questions now
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        dimGroupMinOrderDiff,
                        int.MaxValue,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);
                }
                else {
                    //MSC#8543-end
                    // otherwise apply the Q's after the grille group
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(oWG,
                        attributes, null,
                        true, //apply to WG defined Qs
                        true, //apply to assembly level QS defines Qs
                        true,
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        dimGroupMinOrderDiff,
                        grilleGroupOrderDiff,
                        null,
                        ignoreVisible,
                        ref wgToApplyChangesTo);

                    //BUGBUG temporary fix for the issue where the application of window questions based on ordering can cause the
                    //size to change. (Callsize was bottom of the loop) apply grille qs - these calls updates for any change in grilles ap's and stacks counts for mulls
                    //if this is effected by DIM later the answer calls below update all. Shold do that inside the loop.
                    WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToGrilles(oWG,
                        attributes, null, //wrappingDefinitionIDList,
                        true, //aap global qs                                                    
                        true, //aap grille qs
                        ref isBetterGood,
                        ref fillAppController,
                        results,
                        true,
                        null,
                        ignoreVisible);

                    // When the grille group is unordered, its order is int.MaxValue and the
                    // remaining range would be empty, so the call is skipped.
                    if (grilleGroupOrderDiff != int.MaxValue) {
                        WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowQuestions(
                            oWG,
                            attributes, null,
                            true, //apply to WG defined Qs
                            true, //apply to assembly level QS defines Qs
                            true,
                            ref isBetterGood,
                            ref fillAppController,
                            results,
                            true,
                            grilleGroupOrderDiff,
                            int.MaxValue,
                            null,
                            ignoreVisible,
                            ref wgToApplyChangesTo);
                    }
                } //MSC#8543
                //apply any unanswered Questions which are ordered after the Grille group ( based on Non Prog. answer)                    
                AnswerUnansweredQuestions(oWG, oWindow);

                //apply any unaswered Grille QS which are ordered after the Dim Group (based on Non Prog Answer)
                AnswerUnansweredGrilles(oWG, oWindow);

                //now apply any wrapping based Q stuff
                WeltaRia.BusinessLogic.BusinessLogicGlobalChanges.ApplyGlobalChangesToWrappingQuestions(oWG,
                    attributes, null, //wrappingDefinitionIDList,
                    true, //apply to WG defined Qs
                    true, //apply to assembly level wrap based QS defines Qs
                    true, //isBetterGood
                    ref isBetterGood, //isBetterGood
                    ref fillAppController,
                    results,
                    true,
                    null, ignoreVisible, ref wgToApplyChangesTo);


                AnswerUnansweredWrappingQuestions(oWG);//Does not work in grille barren WC Windows. MSC#8543 and MSC#2829.

                //this call will draw and recalc and then lim it out
                //we need to recalc to show the right cost.
                if (!oWG.DrawMeUpdatesStartYs) {
                    oWG.CalculateStartYs();
                }

                oWG.DrawMe();
                oWG.GrilleEngine.SetupSteps();
                oWG.GrilleEngine.ApplyGrilles();
                // Limitations are recalculated after drawing and grille application so the line
                // built next reflects the final geometry.
                oWG.CalcAllLimitations(true, false);

                lim = ConvertWGToLIMForNewLine(lim, oWG);
                //MSC#8667-Begin
                if (RunNomenclaturePKTest) {
                    //To keep Callingsize appliable at the end of the routine.
                    m_oNomenclaturePKTestData =
                        WeltaRia.BusinessLogic.BusinessLogicNomenclature.CreateNomenclaturePKTestData(
                            m_dctDataAccess, m_ConfigAppObject, Windowgroup);
                }
                //MSC#8667-End
            }
            finally {
                ModfifyPkErrorXML(false);
            }

            // Reaching here means the line was built. Individual global changes that did not take
            // are reported only through results.
            return true;
        }
    }
}
