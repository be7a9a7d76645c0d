/*
 * Loads window-set rows from the database into tree nodes, runs the quick "build more" flow for a
 * new line item master, passes product-list queries through to BusinessLogicProductLists, and
 * applies global changes to an existing line item master. The global-change path converts the line
 * item master into a window group using parameters built by
 * GetConversionParametersForGlobalChange. It then applies the changes through
 * BusinessLogicGlobalChanges and, when side effects are requested, converts the result back into
 * parameters.LIM. The string overloads deserialize their parameters, call the typed overload, and
 * write the serialized parameters back into the same ref string so the caller sees the outputs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using TormeVex.PerformanceData;
using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.DECGraphic;
using WeltaRia.DECGraphic.BuildMore;
using System.Data.SqlClient;

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, CommonLibrary.ABTesting.IABTestConsumer, CommonLibrary.ABTesting.IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {
        /// <summary>
        /// Builds one WINDOWSET tree node per WindowSets row whose ObjectTypeID is NULL or 0, using
        /// the caller's connection, which must already be open and is left open. The ORDER BY
        /// returns nodes grouped by parent TreeID and then by fldOrder, so the list is already in
        /// display order when it is returned.
        /// </summary>
        private InTreeList GetWindowsetsForTree(SqlConnection oConn)
        {
            InTreeList treelist = new InTreeList();

            using (SqlCommand oCmd = new SqlCommand("SELECT WindowSetID, TreeID, DispName, fldOrder FROM WindowSets WHERE ObjectTypeID IS NULL OR ObjectTypeID = 0 ORDER BY TreeID, fldOrder", oConn))
            {
                using (SqlDataReader reader = oCmd.ExecuteReader())
                {
                    // GetInt32 and GetString throw on a database NULL, so every returned row needs
                    // non-null WindowSetID, TreeID, DispName and fldOrder; no rows gives an empty
                    // list.
                    while (reader.Read())
                    {
                        ImageOverlayTreeNode node = new ImageOverlayTreeNode();

                        node.ID = reader.GetInt32(0);
                        node.ParentTreeID = reader.GetInt32(1);
                        node.Name = reader.GetString(2);
                        node.TreeOrder = reader.GetInt32(3);
                        node.SetTreeType(InTreeTypes.WINDOWSET);

                        treelist.Add(node);
                    }
                }
            }

            return treelist;
        }


        /// <summary>
        /// Creates a NEW LIM and shows it in the Configurator.
        /// </summary>
        public bool NewQuickProject(String multiParamsSerialized)
        {
            return false;
        }

        /// <summary>
        /// Creates a NEW LIM and shows it in the Configurator.
        /// </summary>
        public bool NewQuickProject(ConfiguratorLineItemMasterParams multiParams)
        {
            // Captured before the session starts, so the timed performance record below covers
            // session start, validation and the whole build-more dialog.
            DateTime startTime = DateTime.Now;

            ConfigurationSession session = null;
            string sMessage;

            try
            {
                // Any of the three windowset or series exceptions becomes a user-facing message
                // below with session still null. Any other exception shows the error handler
                // dialog and returns false.
                session = StartEditSession(multiParams.LineItemMaster, null, multiParams.BaseLIMObjectForNewLine, false, false, null);

                sMessage = session.PassesFinishValidationChecks(FinishTypes.LINE_ITEM);
            }
            catch (FilteredWindowsetException ex)
            {
                sMessage = ex.Message;
            }
            catch (MissingWindowsetException ex)
            {
                sMessage = ex.Message;
            }
            catch (MissingSeriesException ex)
            {
                sMessage = ex.Message;
            }
            catch (Exception ex)
            {
                using (var e = new ZALDETIA.Errorhandler.ErrorHandler(ex))
                {
                    e.ShowDialog();
                }

                return false;
            }


            // A null message means the finish validation checks passed; any non-null text,
            // including a caught exception's message, stops the flow before session is used.
            if (sMessage != null)
            {
                System.Windows.Forms.MessageBox.Show(sMessage, Strings.BuildMore);
                return false;
            }

            BuildMoreParameters bmp = session.GetBuildMoreInfo();

            string aggregateMessage = String.Empty;

            // Question validation combines its failures into one message, which is shown in a
            // single box before returning false.
            if (bmp.ValidateQuestions(out aggregateMessage) == false)
            {
                System.Windows.Forms.MessageBox.Show(aggregateMessage, Strings.BuildMore);
                return false;
            }

            if (bmp.AllowBuildMore)
            {
                BuildMoreWindow buildMoreWindow = new WeltaRia.DECGraphic.BuildMore.BuildMoreWindow(bmp, ApplicationObject, multiParams, session);

                // Only a dialog result of true copies the session's output line item masters into
                // multiParams. A cancelled or closed dialog leaves LineItemMasterList unchanged,
                // yet the method still returns true.
                if (buildMoreWindow.ShowDialog() == true)
                {
                    multiParams.LineItemMasterList = session.Parameters.OutputLineItemMasters;

                    // The performance record is written only when the app object exists, recording
                    // is turned on and a static recorder object has been set.
                    if (m_ConfigAppObject != null && m_ConfigAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null)
                    {
                        AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(startTime, DateTime.Now, TimedInfoOperation.Build_More, true, ConfiguratorTypes.None, Windowset.GetIdentifierForWindowSetList(session.WindowGroup.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), session.WindowGroup.DataAccess.CurrentBrandID);
                    }
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show(Strings.BuildMoreNotAllowed, Strings.BuildMore);
                return false;
            }


            return true;
        }

        /// <summary>
        /// Passes straight through to BusinessLogicProductLists with this configurator's
        /// data-access collection.
        /// </summary>
        public List<ProductListInfo> GetProductLists()
        {
            return BusinessLogicProductLists.GetProductLists(m_dctDataAccess);
        }

        /// <summary>
        /// Every out value comes from BusinessLogicProductLists, which gets the backend name, the
        /// selected answers and the search string unchanged.
        /// </summary>
        public void LoadAndFilterProductList(string productListBackendName, out MultiBrandProductListQuestionList questions, out IReadOnlyList<MultiBrandProductListTile> tiles, IReadOnlyList<ProductListSelectedAnswer> selectedAnswers, string searchString, out List<ProductListSelectedAnswer> invalidAnswers)
        {
            BusinessLogicProductLists.LoadAndFilterProductList(m_dctDataAccess, productListBackendName, out questions, out tiles, selectedAnswers, searchString, out invalidAnswers);
        }

        #region ApplyGlobalChanges

        /// <summary>
        /// The parameters are serialized back into Params even when the typed overload returns
        /// false, so failure results and messages reach the caller.
        /// </summary>
        public bool ApplyGlobalChanges(ref String Params)
        {
            GlobalChangesParameters parameters = new GlobalChangesParameters(Params);

            bool bTemp = ApplyGlobalChanges(parameters);

            Params = parameters.GetSerialization();

            return bTemp;
        }

        public virtual bool ApplyGlobalChanges(GlobalChangesParameters parameters)
        {
            // A product change takes a separate path that never reaches the try block, so the
            // ModfifyPkErrorXML calls below do not run for it.
            if (parameters.IsProductChange)
            {
                return DoGlobalChangeToSimilarProduct(parameters);
            }

            bool bSuccess, MadeAnyChanges;

            var lim = parameters.LIM;
            var lineIDs = parameters.LineIDs;

            var success = false;

            try
            {
                // ModfifyPkErrorXML is called with true before any conversion and with false in
                // the finally block, so the false call runs on every exit from the try, including
                // the catch's early return.
                ModfifyPkErrorXML(true);

                var convertor = GetConvertor();
                var convertLimToWGParams = GetConversionParametersForGlobalChange(parameters);
                var windowGroup = convertor.ConvertLIMToWG(lim, convertLimToWGParams);

                parameters.PKUpdateMessages = convertLimToWGParams.PKUpdateMessages;

                // The conversion parameters carry this list only when
                // GetConversionParametersForGlobalChange enabled mull tracking. When it is
                // present, its IDs replace the caller's line IDs for the global change and are
                // written back to parameters.LineIDs after conversion.
                if (convertLimToWGParams.NewTopLevelMullWindowGroupIDs != null)
                {
                    lineIDs = convertLimToWGParams.NewTopLevelMullWindowGroupIDs;
                }

                AWindowGroup selectedWindowGroup = null;

                // selectedWindowGroup is only set ahead of time for these assessment cases;
                // otherwise it stays null. It is passed by ref so the global-change call can
                // supply or replace it.
                if (parameters.ForAssessment && !lim.HasAssessmentWithoutConfiguration())
                {
                    selectedWindowGroup = ConvertExistingLIMToWG(lim, false, TQWinAssessmentTypes.NONE, true);
                }
                else if (lim.HasAssessmentWithoutConfiguration())
                {
                    // We need to account for the assessment side of the global change.
                    // When the answer to the global change question from the assessment side matches
                    // the existing answer, nothing changes, yet the front end still needs a new window group.
                    // We create a new window group with just line item info on it and send it over to the
                    // global change to decide whether it's needed.  If it isn't needed, it won't be used.
                    // If it is needed, the code will return it and we'll use it when building the lim for this line.

                    //if the global change will result in a product change then we don't really need to track the new wg
                    //because we will run standard autobuild for the new product list under the hood and take care of things anyway
                    var isProductChange = parameters.GlobalChanges.Any(x => x.IsProductSelection);

                    if (isProductChange)
                    {
                        selectedWindowGroup = GetNewWindowGroup(lim);
                        selectedWindowGroup.Context = WindowGroupContexts.WrkEstAsmFrame;
                        selectedWindowGroup.CopyLineItemInfoOnBrandChange(windowGroup);
                    }
                }

                // The null-conditional gives a null product ID when the line item master has no
                // TouchQuote.
                var jobUnitPtProductItemID = lim.TouchQuote?.ProductId;

                var globalChangesWindowGroupResult = BusinessLogicGlobalChanges.ApplyGlobalChangesToWindowGroup(
                    windowGroup,
                    parameters.UnansweredStopType,
                    parameters.GlobalChanges,
                    parameters.DoSideEffects,
                    lineIDs,
                    false,
                    out bSuccess,
                    out MadeAnyChanges,
                    parameters.Results,
                    null, //overridingBrand
                    false,
                    windowGroup.ParadigmPlusAppConfig.ApplyGlobalChangesToInvisibleQandA,
                    ref selectedWindowGroup,
                    AnsweredBy.ASSESSMENT_DUMMY,
                    m_dctDataAccess,
                    ApplicationObject,
                    m_ConfigAppObject,
                    jobUnitPtProductItemID);

                // The method's return value comes from this result's Success. The separate
                // bSuccess out value is stored only in parameters.WasSuccessful.
                success = globalChangesWindowGroupResult.Success;

                parameters.MadeAnyChanges = MadeAnyChanges;
                parameters.WasSuccessful = bSuccess;

                //record global changes that were used to trigger nomenclature build in the global changes result
                if (parameters.DoSideEffects)
                {
                    foreach (var globalChange in parameters.GlobalChanges)
                    {
                        // Each global change that was never tried is recorded as passed but
                        // unused, and only when a Results collection exists.
                        if (globalChange.TriedToApplyGlobalChange == false && parameters.Results != null)
                        {
                            parameters.Results.AddGlobalChangeResult(globalChange.Name, globalChange.ReplacementValue,
                                GlobalChangeResult.TRIED_AND_PASSED_BUT_WAS_NOT_USED, "", "", false);
                        }
                    }
                }

                if (globalChangesWindowGroupResult.Success && parameters.DoSideEffects)
                {
                    var wgUsedForConvetingWGToLIM = windowGroup;
                    AWindowGroup owgUsedForConvetingWGToLIM = null;
                    //these values will hold the results of running a second autobuild pass to get a valid window group out of the global changes
                    var autobuildFailed = false;

                    // For an assessment line the window group converted back may differ from
                    // windowGroup. If neither the global change nor the autobuild below gives a
                    // selected group, autobuildFailed is passed to the conversion, with
                    // windowGroup used and no second group.
                    if (parameters.ForAssessment || lim.HasAssessmentWithoutConfiguration())
                    {
                        if (selectedWindowGroup == null)
                        {
                            selectedWindowGroup = BusinessLogicNomenclature.PerformAutoBuild(parameters.LIM, windowGroup, m_dctDataAccess, bScreensRequired, NumericDisplayParameters, bSpecialOrderUnit, m_ConfigAppObject);
                        }

                        if (selectedWindowGroup == null)
                        {
                            autobuildFailed = true;
                        }
                        else
                        {
                            // With a product ID, the selected group is used only if the product
                            // changed; otherwise the edited windowGroup is kept. In both cases the
                            // second group passed to the conversion is a clone built from a cloned
                            // data access plus a snapshot, with the BaseNumber copied across. With
                            // no product ID, the selected group is converted and the edited
                            // windowGroup is passed as the second group.
                            if (lim.TouchQuote.ProductId > 0)
                            {
                                if (globalChangesWindowGroupResult.ProductChanged)
                                {
                                    wgUsedForConvetingWGToLIM = selectedWindowGroup;
                                }
                                else
                                {
                                    wgUsedForConvetingWGToLIM = windowGroup;
                                }

                                var snapshot = wgUsedForConvetingWGToLIM.GetSnapshotForClone();
                                var clonedWindowGroup = (AWindowGroup)((IAppDataAccess)((ICloneable)wgUsedForConvetingWGToLIM.DataAccess).Clone()).GetWindowGroupStandardObject();
                                clonedWindowGroup.ApplySnapshotForClone(snapshot);

                                owgUsedForConvetingWGToLIM = clonedWindowGroup;
                                owgUsedForConvetingWGToLIM.BaseNumber = wgUsedForConvetingWGToLIM.BaseNumber;
                            }
                            else
                            {
                                wgUsedForConvetingWGToLIM = selectedWindowGroup;
                                owgUsedForConvetingWGToLIM = windowGroup;
                            }
                        }
                    }

                    // Conversion back to a line item master happens only on success with side
                    // effects, so a dry run leaves parameters.LIM and parameters.LineIDs as they
                    // were.
                    parameters.LIM = ConvertWGToLIMForExistingLine(lim, wgUsedForConvetingWGToLIM, false, true, false, true, parameters.DoUpdateLinesLogic, parameters.DoUpdateLinesLogic, true, InitialConfigurationMethods.DO_NOT_REBUILD_SCREENS, false, owgUsedForConvetingWGToLIM, autobuildFailed);

                    parameters.LineIDs = lineIDs;

                    //We need to set the quote's special order approval flags so we can update the QuickQuote if they have changed since mull's can change this.
                    if (wgUsedForConvetingWGToLIM.ForceQuoteSpecialOrderApproval != QuoteSpecialOrderApprovalChanges.None)
                        ForceQuoteSpecialOrderApproval = wgUsedForConvetingWGToLIM.ForceQuoteSpecialOrderApproval;
                }
            }

            // Catch exception and return to user.  Used during GC or when copying entire quote.
            catch (Exception ex)
            {
                // Exceptions are reported as an ERROR entry in Results when Results exists and are
                // not rethrown, so callers copying many lines can keep going.
                if (parameters.Results != null)
                {
                    parameters.Results.AddGlobalChangeResult(
                        "",
                        "",
                        GlobalChangeResult.ERROR,
                        "There was a catastrophic error while applying global changes.\r\n\r\n" + ex.Message,
                        null,
                        false);
                }

                parameters.WasSuccessful = false;
                return false;
            }
            finally
            {
                ModfifyPkErrorXML(false);
            }

            return success;
        }

        protected ConvertLIMToWGParams GetConversionParametersForGlobalChange(GlobalChangesParameters parameters)
        {
            var lim = parameters.LIM;
            var lineIDs = parameters.LineIDs;

            IAppDataAccess daoTemp;

            // Assessment lines load the quote's assessment brand and all other lines load the
            // line's own brand. The brand configuration file is loaded before any of its settings
            // are read below.
            if (parameters.ForAssessment || lim.HasAssessmentWithoutConfiguration())
                daoTemp = m_dctDataAccess.All[lim.TouchQuote.AssessmentBrandID];
            else
                daoTemp = m_dctDataAccess.All[lim.BrandID];

            daoTemp.LoadBrandConfigurationFile();

            var resetIDs = parameters.DoUpdateLinesLogic;
            // New top-level mull IDs are tracked only when IDs are reset and the brand does not
            // run a second pass for mulling groups. In that case parameters.LineIDs must be
            // non-null, because its Count sizes the new list.
            var checkPKUpdate = resetIDs && !daoTemp.ParadigmPlusAppConfig.RunSecondPassForMullingGroups;

            var loadAssessment = TQWinAssessmentTypes.NONE;

            // For example, an assessment line with TouchQuote.ProductId 0 loads
            // WINDOW_ON_SALESORDER, while ProductId 5 or a non-assessment line keeps NONE.
            if (parameters.ForAssessment || lim.HasAssessmentWithoutConfiguration())
            {
                if (lim.TouchQuote.ProductId > 0)
                {
                    loadAssessment = TQWinAssessmentTypes.NONE;
                }
                else
                {
                    loadAssessment = TQWinAssessmentTypes.WINDOW_ON_SALESORDER;
                }
            }

            // Preferences are passed only when the brand applies them to answers lost on update;
            // otherwise the field is null.
            var convParams = new ConvertLIMToWGParams
            {
                DataAccess = daoTemp,
                ScreensRequired = bScreensRequired,
                ParentConfiguratorType = this.ParentConfiguratorType,
                CheckPKUpdate = parameters.DoUpdateLinesLogic,
                Preferences = daoTemp.ParadigmPlusAppConfig.ApplyPrefsToLostAnswersOnUpdate ? m_lPreferences : null,
                ForCopy = false,
                LoadAssessmentConfiguration = loadAssessment,
                UpdateTheWorld = true,
                ResetIDs = resetIDs,
                TopLevelMullWindowGroupIDsToTrack = checkPKUpdate ? lineIDs : null,
                NewTopLevelMullWindowGroupIDs = checkPKUpdate ? new List<Guid>(lineIDs.Count) : null
};

            return convParams;
        }


        /// <summary>
        /// Round-trips the series parameters through their serialized form, the same way as the
        /// ApplyGlobalChanges string overload.
        /// </summary>
        public bool ApplyGlobalChangesSeries(ref String Params)
        {
            GlobalChangesSeriesParameters parameters = new GlobalChangesSeriesParameters(Params);

            bool bTemp = ApplyGlobalChangesSeries(parameters);

            Params = parameters.GetSerialization();

            return bTemp;
        }

        #endregion
    }
}
