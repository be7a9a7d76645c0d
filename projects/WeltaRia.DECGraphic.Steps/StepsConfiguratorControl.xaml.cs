/*
 * Runs a step-by-step configurator as a WPF user control. Mulling adds stacked units to the
 * current window group: a mulling-options dialog picks the action, and one action then opens a
 * nested copy of this control as a subconfigurator, whose close is handled by
 * OnCloseUnitConfigurator. The mulling flow shares three pieces of state:
 * WindowGroup.StackingInProgress, the pause and resume tracking state of
 * _configInfo.UserConfigurationChanges, and the saved pre-mulling selection. MullUnitLogic or
 * DisplayUnitConfigurator pause tracking, and the close handler or the finally block resume it.
 * The same class also handles step and question navigation, the three finish buttons, the removal
 * of question controls, and a background job that clones the last output line for Accept-and-Copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using WeltaRia.Data;
using WeltaRia.BusinessLogic;
using WeltaRia.UI;
using WeltaRia.BusinessLogic.Resources;
using ZALDETIA.Controls.RenderControl;
using TormeVex.Quotation;
using System.Windows.Threading;
using WeltaRia.DECGraphic.DecGraphicResources;
using WeltaRia.DECGraphic.Steps.Header;
using WeltaRia.DECGraphic.Steps.Questions;
using WeltaRia.DECGraphic.Steps.Summary;
using WeltaRia.DECGraphic.Steps.Views;
using TormeVex;
using WeltaRia.AppConfig;
using System.Windows.Threading;


namespace WeltaRia.DECGraphic.Steps
{
    /// <summary>
    /// Interaction logic for StepsConfiguratorControl.xaml
    /// </summary>
    public partial class StepsConfiguratorControl : UserControl, IDisposable
    {        
        #region Initialization
        #endregion        

        #region Mulling

        /// <summary>
        /// Runs the mull button. It first saves the selection and step, then asks business logic
        /// which mulling actions are allowed. If none is supported, it shows a message and disables
        /// the mull button. Otherwise, in the DecStepsMode workflow it shows the options dialog,
        /// and most chosen actions finish inside the switch and then return. Only MullItAll goes on
        /// to build a product tree from the chosen sites and open the subconfigurator. If the
        /// resulting tree is missing or empty, the user gets a message instead.
        /// </summary>
        private void MullUnitLogic(bool mullAndCopy)
        {
            // Snapshot of the selectable units before mulling. Every path that does not open the
            // subconfigurator sets this back to null, so only a live mulling session keeps it.
            SelectableUnitsPriorToMulling = BusinessLogicQandA.GetUnitAndMullIDs(WindowGroup);

            // The step ID and name are saved together with the units, so the pre-mulling position
            // is known once the subconfigurator closes.
            StepIDPriorToMulling = _currentStepID;
            StepNamePriorToMulling = _selectedStepName;

            AWindow selectedWindowToCopy = null;
            AWindowset selectedWindowsetToCopy = null;
            // The windowset or window to copy is only resolved when copying was requested; both
            // out values stay null otherwise.
            if(mullAndCopy)
            {   //We expect one of these to return, but sometimes we want to return the windowset when it's a single, but might
                //be missing windows. We return something that errors if they don't try to do multi selectables.
                BusinessLogicDEC.GetUnitToCopyFromCurrentSelection(_selectedWindowset, SelectedWindowIDs, WindowGroup, out selectedWindowsetToCopy, out selectedWindowToCopy);
            }

            // The allowed actions depend on the booked state, the two adding-standard flags, the
            // token and a workflow list that holds only DecStepsMode.
            List<MullingActions> mullingActionsToUse = BusinessLogicDEC.DetermineAllowedMullingActions(WindowGroup, 
                WasBooked, 
                _configInfo.AddingStandard, 
                _configInfo.AddingWindowSetStandard, 
                false, 
                true, 
                new List<MullingWorkflows> { MullingWorkflows.DecStepsMode }, 
                _configInfo.TokenID);

            // With no supported action, the else branch at the end shows a message and disables
            // the mull button, and no dialog is shown.
            if (MullingActionsContainsSupportedAction(mullingActionsToUse))
            {
                // Takes the TokenID of the first windowset whose token is positive and stops
                // searching there. If no windowset has one, it stays 0. The value is only used for
                // the product tree query after MullItAll.
                int tokenID = 0;

                foreach (AWindowset ws in WindowGroup.WindowSets)
                {
                    if (ws.TokenID > 0)
                    {
                        tokenID = ws.TokenID;
                        break;
                    }
                }

                SubconfiguratorContextInformation unitConfiguratorContextInfo = new SubconfiguratorContextInformation();

                // Only this workflow shows the options dialog. In any other workflow, the context
                // info goes straight to the product tree check below without this block setting a
                // tree.
                if (BusinessLogicDEC.GetMullingWorkflow(WindowGroup, _configInfo.User, _configInfo.Debug) == MullingWorkflows.DecStepsMode)
                {
                    // The flag is set before the try so the finally block can always decide
                    // whether to clear it. It stays set only if the local stackingInProgress
                    // becomes true, which happens for MullItAll alone.
                    WindowGroup.StackingInProgress = true;
                    bool stackingInProgress = false;
                    bool didSideBySideStacking = false;
                    MullingSiteList selectedSites = null;
                    try
                    {

                        // Change tracking is paused while the dialog and the stacking calls change
                        // the data. It is resumed in the finally block on every exit, including
                        // exceptions.
                        if (_configInfo.UserConfigurationChanges != null)
                        {
                            _configInfo.UserConfigurationChanges.PauseTracking();
                        }

                        bool copySelectionsFromParent = true;

                        List<Guid> selectedWindowIDsInGrid = null;
                        // The null-conditional makes a null SelectedWindowIDs compare as false.
                        // For example, with two IDs checked and mullAndCopy true, the dialog gets
                        // those two IDs and does not copy from the parent. With no IDs checked, it
                        // falls back to the base selection.
                        if ((SelectedWindowIDs?.Count > 0) && mullAndCopy)
                        {
                            //If nothing is checked then it defaults to the base selection.
                            copySelectionsFromParent = false;
                            selectedWindowIDsInGrid = SelectedWindowIDs;
                        }

                        FormChooseMullingOptions frmChooseMullingOptions;
                        frmChooseMullingOptions = new FormChooseMullingOptions(WindowGroup, 
                            _configInfo.ConfiguratorAppConfig,
                            true, 
                            _configInfo.FormIcon, 
                            ParentWindow.Title,
                            copySelectionsFromParent,
                            selectedWindowIDsInGrid, 
                            false, 
                            false, 
                            _configInfo.Quote, 
                            _configInfo.BraberenApplicationObject, 
                            true, 
                            mullingActionsToUse, 
                            null);
                        frmChooseMullingOptions.SetStyles(Resources.MergedDictionaries);
                        // The dialog raises this event to ask whether a unit may be mulled, and
                        // CanMullThisUnit answers it. The handler is detached again after the
                        // switch, because C# delegate equality matches the same method on the same
                        // target.
                        frmChooseMullingOptions.CanMullUnitCheckEvent += new FormChooseMullingOptions.CanMullUnitHandler(CanMullThisUnit);
                        frmChooseMullingOptions.Owner = Window.GetWindow(this);
                        // ShowDialog blocks until the dialog closes. Its bool? result counts as
                        // accepted only when it holds true; false and null both skip the switch.
                        bool? frmChooseMullingOptionsResults = frmChooseMullingOptions.ShowDialog();


                        // The sites are read whether or not the dialog was accepted. They are only
                        // used after the finally block when MullItAll kept stacking in progress.
                        selectedSites = frmChooseMullingOptions.SelectedSites;
                        if (frmChooseMullingOptionsResults.HasValue && frmChooseMullingOptionsResults.Value)
                        {
                            switch (frmChooseMullingOptions.ChosenMullingAction)
                            {
                                // This is the one action that keeps StackingInProgress set past
                                // the finally block and leads to the subconfigurator.
                                case MullingActions.MullItAll:
                                    stackingInProgress = true;
                                    mullAndCopy = false;
                                    break;

                                case MullingActions.SyncAndMullWindowSetToThis:
                                    {
                                        // Loads the windowset the user picked in the dialog by its
                                        // WSID for the current brand. Side-by-side stacking then
                                        // runs on it in windowset mode.
                                        AWindowset windowSetToCopy = AddFormBusinessLogic.RetrieveChosenWindowsetObject(frmChooseMullingOptions.SelectedWindowSet.WSID,
                                            WindowGroup.DataAccess.CurrentBrandID, 
                                            WindowGroup, 
                                            false, 
                                            true);
                                        didSideBySideStacking = ConfigurationHelper.PerformSideBySideStackingLogic(windowSetToCopy,
                                            false,
                                            -1,
                                            frmChooseMullingOptions.SelectedSites,
                                            true,
                                            frmChooseMullingOptions.SelectedWindowSet,
                                            BeforeStackingRulesDisplayedParameters.StackingRulesMode.WindowsetMode,
                                            AddFormBusinessLogic,
                                            WindowGroup,
                                            _configInfo,
                                            NumericDisplayParameters);


                                        // The sync, the mull-copy setup and the return to
                                        // configuration run only if the side-by-side stacking
                                        // logic reports that it stacked.
                                        if (didSideBySideStacking)
                                        {
                                            // windowSetToCopy is passed by ref, so the windowset
                                            // used in the copy parameters below is whatever the
                                            // sync leaves in that variable.
                                            SyncWindowSetObjects.SyncWindowSetData(WindowGroup, frmChooseMullingOptions.SelectedWindowSet, 
                                                ref windowSetToCopy, false,
                                                WindowGroup.ParadigmPlusAppConfig.CustomDimensionNameWidth,
                                                WindowGroup.ParadigmPlusAppConfig.CustomDimensionNameWidth,
                                                true, 
                                                true, 
                                                SynchronizationContext.Service,
                                                true);

                                            MullCopyWindowsetParameters mullCopyWindowsetParameters = 
                                                new MullCopyWindowsetParameters(WindowGroup, 
                                                frmChooseMullingOptions.SelectedSites, 
                                                frmChooseMullingOptions.SelectedWindowSet, 
                                                windowSetToCopy);
                                            WindowGroup.LibraryObject.MullCopyWindowsetSetup(mullCopyWindowsetParameters);
                                            // Stacking ends here. The local stackingInProgress
                                            // stays false, so the finally block clears the flag as
                                            // well.
                                            WindowGroup.StackingInProgress = false;
                                            EnterConfigurationModeAfterMulling();
                                            AdvanceToFirstHardStopQuestion();
                                        }
                                        break;
                                    }

                                // Copies one window. The library resolves which windowset ID to
                                // use from the window chosen in the dialog.
                                case MullingActions.MullAndCopySingleUnit:
                                    GetWindowsetIDForCopyAndMullSingleUnitParams args = new GetWindowsetIDForCopyAndMullSingleUnitParams()
                                    {
                                        SelectedWindow = frmChooseMullingOptions.SelectedWindow
                                    };
                                    WindowGroup.LibraryObject.GetWindowsetIDForCopyAndMullSingleUnit(args);
                                    // A windowset ID of 0 means there is nothing to copy. The
                                    // switch is left straight away, and the dialog clean-up and
                                    // the finally block still run and reset stacking and tracking.
                                    if (args.WindowsetIDToUse == 0)
                                    {
                                        break;
                                    }
                                    // The windowset is loaded for the current brand, and
                                    // side-by-side stacking then runs in window mode without a
                                    // target windowset.
                                    AWindowset copySingleWindowSet = AddFormBusinessLogic.RetrieveChosenWindowsetObject(args.WindowsetIDToUse,
                                        WindowGroup.DataAccess.CurrentBrandID, WindowGroup, false, true);                                    

                                    didSideBySideStacking = ConfigurationHelper.PerformSideBySideStackingLogic(copySingleWindowSet,
                                        false,
                                        -1,
                                        frmChooseMullingOptions.SelectedSites,
                                        false,
                                        null,
                                        BeforeStackingRulesDisplayedParameters.StackingRulesMode.WindowMode,
                                        AddFormBusinessLogic,
                                        WindowGroup,
                                        _configInfo,
                                        NumericDisplayParameters);
                                    if (didSideBySideStacking)
                                    {                                        
                                        // Only the first window of the loaded windowset is used as
                                        // the copy source for the single unit.
                                        MullCopyWindowParameters params1 = new MullCopyWindowParameters(WindowGroup, frmChooseMullingOptions.SelectedSites, frmChooseMullingOptions.SelectedWindow, copySingleWindowSet.Windows[0]);
                                        WindowGroup.LibraryObject.MullCopyWindowSetup(params1);

                                        WindowGroup.StackingInProgress = false;
                                        EnterConfigurationModeAfterMulling();
                                    }
                                    break;

                                // A whole-windowset copy only refreshes the view through
                                // UpdateTheWorld; stacking stays off, so the flag is cleared in
                                // the finally block.
                                case MullingActions.MullAndCopyWindowSetWhole:
                                    UpdateTheWorld(true, false, false, true, null, null, null);
                                    stackingInProgress = false;
                                    break;

                                default:
                                    break;
                            }
                        }

                        // The handler is detached before CleanUp, so the dialog no longer calls
                        // back into this control.
                        frmChooseMullingOptions.CanMullUnitCheckEvent -= new FormChooseMullingOptions.CanMullUnitHandler(CanMullThisUnit);
                        frmChooseMullingOptions.CleanUp();
                    }
                    finally
                    {
                        // This runs after every action and after exceptions. The stacking flag is
                        // cleared unless MullItAll is about to open the subconfigurator.
                        if (!stackingInProgress)
                        {
                            WindowGroup.StackingInProgress = false;
                        }

                        if (_configInfo.UserConfigurationChanges != null)
                        {
                            //We resume both our own tracking and DataGridConfigNew tracking here if we haven't stacked or canceled stacking, 
                            //otherwise things will be goofy.
                            //If we cancel prior to getting $, then DataGridConfigNew tracking will get left off which is bad.
                            //This also means that if we cancel after choosing our stackingy options that we'll end up with tracking enabled but
                            //only back to the center point. That's our closest option I think, but the behavior is strange.
                            //We also want to resume our own tracking here for Advanced Mull. Normal mulling will have changed some inclusion filters
                            //which will invalidate them and reset our tracking.
                            _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.DecStepsMode);

                            //sides by side stacking stuff
                            if (didSideBySideStacking)
                            {
                                //Eventually we'll want to simplify this and just have SBS stacking thread within a thread. For now we'll keep it so all
                                //three work the same.
                                _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.DecMode);
                            }
                            else
                            {
                                // DecMode tracking is resumed only when no side-by-side stacking
                                // happened. After stacking, the branch above cancels it instead,
                                // while DecStepsMode tracking is resumed in both cases.
                                _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.DecMode);
                            }
                        }

                    }

                    // Only MullItAll reaches this branch. Every other action or a cancelled dialog
                    // clears the saved selection and returns.
                    if (stackingInProgress)
                    {
                        // The product tree offered to the subconfigurator is built from the
                        // inclusion filters of the chosen sites and the token found earlier. It is
                        // then wrapped as side-by-side adding info.
                        Data.TreeNodeList treeNodeList = ItemBusinessLogic.GetProductTreeFromInclusionFilters(WindowGroup.DataAccess,
                            selectedSites.GetInclusionFilters(), false, tokenID, null);
                        unitConfiguratorContextInfo.ProductTreeForStackingOrMulling = ProductTreeInfo.CreateForAddingSideBySide(treeNodeList,
                            null,
                            selectedSites);
                    }
                    else
                    {
                        SelectableUnitsPriorToMulling = null;
                        return;
                    }
                }

                // A null wrapper, a null tree or an empty tree all mean there is nothing to mull
                // at this location.
                if (unitConfiguratorContextInfo.ProductTreeForStackingOrMulling?.ProductTree is null ||
                    unitConfiguratorContextInfo.ProductTreeForStackingOrMulling.ProductTree.Count == 0)
                {
                    SelectableUnitsPriorToMulling = null;
                    System.Windows.MessageBox.Show(DecGraphicResources.Strings.NoAdditionalUnitsCanBeMulledAtThisLocation,
                    ParentWindow.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
                else
                {
                    // If opening the subconfigurator throws, the stacking flag is cleared before
                    // rethrowing, so a failed open does not leave stacking marked as in progress.
                    try
                    {
                        DisplayUnitConfigurator(ConfigurationSessionContexts.SubconfiguratorMulling, unitConfiguratorContextInfo);
                    }
                    catch
                    {
                        WindowGroup.StackingInProgress = false;
                        throw;
                    }
                }
            }
            else
            {
                SelectableUnitsPriorToMulling = null;
                System.Windows.MessageBox.Show(DecGraphicResources.Strings.NoAdditionalUnitsCanBeMulled,
                    ParentWindow.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation);

                // The button is disabled with an explaining tooltip, so the user cannot keep
                // retrying when nothing can be mulled.
                butMullUnit.IsEnabled = false;
                butMullUnit.ToolTip = DecGraphicResources.Strings.DisabledMullButtonMessage;
            }
        }

        /// <summary>
        /// Opens a nested StepsConfiguratorControl on top of this one. It first fills the context
        /// info with this control's NextLIM, context and full product tree, and gives the nested
        /// control a dec-mode copy of the tree. For mulling it pauses change tracking, which
        /// OnCloseUnitConfigurator resumes. It marks both this control and the parent window as
        /// behind the subconfigurator and hides the drawing. The nested control is added to the
        /// parent window before Initialize runs on it.
        /// </summary>
        private void DisplayUnitConfigurator(ConfigurationSessionContexts unitConfiguratorContext, 
            SubconfiguratorContextInformation unitConfiguratorContextInfo)
        {
            unitConfiguratorContextInfo.NextLIM = NextLIM;
            unitConfiguratorContextInfo.MainConfiguratorContext = Context;
            unitConfiguratorContextInfo.OriginalContext = unitConfiguratorContext;
            unitConfiguratorContextInfo.MainConfiguratorFullProductTree = FullProductTree;

            UnitConfiguratorControl = new StepsConfiguratorControl();
            UnitConfiguratorControl.IsSubconfigurator = true;
            if (FullProductTree != null)
            {
                // The nested control gets a copy made for the current brand, not this control's
                // tree object.
                UnitConfiguratorControl.FullProductTree = ProductTreeInfo.CopyDecModeForUnitConfigurator(FullProductTree, WindowGroup.DataAccess.CurrentBrandID);
            }
            if (unitConfiguratorContext == ConfigurationSessionContexts.SubconfiguratorMulling)
            {
                if (_configInfo.UserConfigurationChanges != null)
                {
                    _configInfo.UserConfigurationChanges.PauseTracking(); //resume inside OnCloseUnitConfigurator
                }
            }
            // Z-index 3 places the nested control above the sibling content in the parent's panel.
            Panel.SetZIndex(UnitConfiguratorControl, 3);

            BehindSubconfigurator = true;
            ParentWindow.BehindSubconfigurator = true;
            UnitConfiguratorContext = unitConfiguratorContext;
            // DrawingHidden records whether this call hid the drawing. It is true only if the
            // drawing was visible, so the close handler restores only what was hidden here.
            DrawingHidden = ctrlDrawingContainer.Visibility == Visibility.Visible;
            if (DrawingHidden)
            {
                ctrlDrawingContainer.Visibility = Visibility.Hidden;
            }
            ParentWindow.AddUnitConfigurator(UnitConfiguratorControl);
            UnitConfiguratorControl.Initialize(_configInfo, unitConfiguratorContextInfo, unitConfiguratorContext, ParentWindow, Resources.MergedDictionaries);
        }

        /// <summary>
        /// Called when the nested configurator closes. It first runs the nested control's closing
        /// handlers, then settles change tracking and restores this control's drawing, title and
        /// stacking flag. It restores the selection, drops old Q&amp;A snapshots and refreshes the
        /// view. Last, it jumps to the first hard-stop question.
        /// </summary>
        public void OnCloseUnitConfigurator(StepsConfiguratorControl stepsConfiguratorControl)
        {
            stepsConfiguratorControl.HandleWindowClosing();
            stepsConfiguratorControl.HandleWindowClosed();

            SubconfiguratorContextInformation scci = stepsConfiguratorControl.SubconfiguratorContextInformation;

            if (_configInfo.UserConfigurationChanges != null)
            {
                
                // Tracking is touched only if it is still paused for subconfigurator mulling and
                // the nested session was opened for mulling. For any other subconfigurator,
                // tracking is left as it is.
                if (_configInfo.UserConfigurationChanges.TrackingIsPaused(UserConfigurationChangeWorkflows.SubconfiguratorMulling) && scci.OriginalContext == ConfigurationSessionContexts.SubconfiguratorMulling)
                {
                    _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.DecStepsMode);

                    //Configuration completed
                    if (stepsConfiguratorControl.Context == ConfigurationSessionContexts.SubconfiguratorMulling)
                    {
                        _configInfo.UserConfigurationChanges.ResumeTracking(UserConfigurationChangeWorkflows.DecMode);
                    }
                    else //Configuration Canceled
                    {
                        //Even though we canceled stacking it might have had an impact on the data.
                        _configInfo.UserConfigurationChanges.CancelTracking(UserConfigurationChangeWorkflows.DecMode);
                    }
                }
            }
            // The drawing is made visible only if DisplayUnitConfigurator hid it; the flag is
            // reset so a second close does nothing.
            if (DrawingHidden)
            {
                DrawingHidden = false;
                ctrlDrawingContainer.Visibility = Visibility.Visible;
            }

            ParentWindow.Title = MainConfiguratorTitle;
            // This uses this control's own UnitConfiguratorContext, which DisplayUnitConfigurator
            // set. The stacking flag set by MullUnitLogic is cleared only for a mulling session.
            if (UnitConfiguratorContext == ConfigurationSessionContexts.SubconfiguratorMulling)
            {
                WindowGroup.StackingInProgress = false;
            }
            BehindSubconfigurator = false;
            ParentWindow.BehindSubconfigurator = false;
            
            SetSelectedUnitsAfterMulling();

            // The null-conditional skips the clear when there are no snapshots.
            OldQASnapshots?.Clear();

            UpdateTheWorld(false, false, false, true, null, null, null);

            AdvanceToFirstHardStopQuestion();
        }

        /// <summary>
        /// Finds the first question with a hard stop across the displayed steps, together with its
        /// step. If there is none, nothing changes. If the current step ID is -2, that step is
        /// reselected under the RequiredMullingQuestions name. Otherwise the hard-stop question's
        /// own step is selected without auto-selecting its first question. In both cases the
        /// hard-stop question is selected last, so it wins over any first-question selection.
        /// </summary>
        private void AdvanceToFirstHardStopQuestion()
        {
            //Advanced selection
            StepInformation firstHardStopStep;
            QuestionInformation firstQuestionWithHardStop = StepHelper.FindFirstQuestionWithHardStop(_stepsForEndUserDisplay, out firstHardStopStep);
            if (firstQuestionWithHardStop != null)
            {
                if (_currentStepID.HasValue && _currentStepID.Value == -2)
                {
                    SelectStep(-2, 
                        WeltaRia.BusinessLogic.Resources.Strings.RequiredMullingQuestions,
                        true);
                }
                else
                {
                    SelectStep(firstHardStopStep.ID, firstHardStopStep.DisplayName, false);
                }                
                SelectQuestion(firstQuestionWithHardStop);
            }
        }

        /// <summary>
        /// Layout preferences are saved only when SubconfiguratorContextInformation is null. A
        /// nested control that has this set skips the save when OnCloseUnitConfigurator calls it.
        /// </summary>
        public void HandleWindowClosing()
        {
            //Don't do this for the unit configurator. It's got its own
            //logic for handling
            if (SubconfiguratorContextInformation == null)
            {
                SaveLayoutPreferencesToConfiguratorPreferencesObject();
            }            
        }

        /// <summary>
        /// Tears down the question controls without updating click metrics.
        /// </summary>
        public void HandleWindowClosed()
        {
            RemoveAllQuestionsInStep(false);            
        }

        /// <summary>
        /// Answers the dialog's event by passing its arguments through, with this control's
        /// WindowGroup and token added.
        /// </summary>
        private bool CanMullThisUnit(bool longCheck, bool mullAndCopy, AWindowset windowSetToCopy, AWindow windowToCopy, MullingSiteList selectedMullingSites)
        {
            return BusinessLogicDEC.CanMullThisUnit(longCheck, mullAndCopy, windowSetToCopy, windowToCopy, selectedMullingSites, WindowGroup, _configInfo.TokenID);
        }

        private void ViewImageLarge()
        {
            // allowOptionsWithSideEffects is false here, so the grille copy/mirror option is not
            // turned on for the large view.
            RenderControlConstructionParameters cParams = GetRenderControlConstructionParams(
                _configInfo, 
                false, 
                Context, 
                SubconfiguratorContextInformation);
            DisplayDrawingLarge dispDrawing = new DisplayDrawingLarge(_configInfo,                
                cParams,
                ctrlDrawingContainer.PrimeContainers,
                Resources.MergedDictionaries);
            dispDrawing.ShowDialog();
        }

        /// <summary>
        /// Builds the drawing settings for a context. Advanced add-option mode gets a compact,
        /// fixed view: no leading space, dimensions and text primes shown, no hot select and no
        /// rotation. Every other context allows multi-select and takes its highlight colour and
        /// rotation from the app config. The grille copy/mirror option is shown only when
        /// side-effect options are allowed, a subconfigurator context exists and the config enables
        /// it.
        /// </summary>
        private static RenderControlConstructionParameters GetRenderControlConstructionParams(
            CombinedProductSelectionAndDECConfiguration configuration, 
            bool allowOptionsWithSideEffects, 
            ConfigurationSessionContexts context, 
            SubconfiguratorContextInformation subconfiguratorContextInformation)
        {
            RenderControlConstructionParameters renderControlConstructionParameters = new RenderControlConstructionParameters();
            renderControlConstructionParameters.SkipDuplicateCustomBackgroundSettings = true;

            if (context == ConfigurationSessionContexts.SubconfiguratorAdvancedAddOption)
            {
                renderControlConstructionParameters.RemoveLeadingSpace = true;
                renderControlConstructionParameters.HideDimensions = false;
                renderControlConstructionParameters.HideTextPrimes = false;
                renderControlConstructionParameters.DisableHotSelect = true;
                renderControlConstructionParameters.AllowRotation = false;
            }
            else
            {
                renderControlConstructionParameters.MultiSelect = true;
                renderControlConstructionParameters.HotColor = configuration.ConfiguratorAppConfig.DrawingHighlightColor;
                renderControlConstructionParameters.AllowRotation = configuration.ConfiguratorAppConfig.AllowRotationInRenderControl;                
                renderControlConstructionParameters.GrilleCopyMirrorOptionVisible = allowOptionsWithSideEffects &&
                    subconfiguratorContextInformation != null && configuration.ConfiguratorAppConfig.EnableGrilleCopyMirror;
            }

            return renderControlConstructionParameters;
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// Clicking the step that is already current does nothing. Because _currentStepID is
        /// nullable, a null current step never equals the event's ID, so the step is selected.
        /// </summary>
        private void headerBreadCrumb_SelectStep(object sender, SelectStepEventArgs e)
        {
            if (_currentStepID != e.SelectedStepID)
            {
                SelectStep(e.SelectedStepID, e.SelectedStepName, true);
            }
        }

        private void buttonNextStep_Click(object sender, RoutedEventArgs e)
        {
            // The Tag holds the next StepInformation; a null Tag means there is no next step, and
            // the click does nothing.
            if (buttonNextStep.Tag != null)
            {
                StepInformation step = (StepInformation)buttonNextStep.Tag;
                SelectStep(step.ID, step.DisplayName, true);
            }            
        }

        /// <summary>
        /// Sets the current step, then lets the breadcrumb refresh. RefreshSteps takes the ID and
        /// name by ref and may change them, and everything afterwards uses the values it leaves:
        /// the question list, the first-question choice and the summary section.
        /// </summary>
        private void SelectStep(int stepID, string stepName, bool selectFirstQuestion)
        {
            // refresh the list of steps                
            _currentStepID = stepID;
            _selectedStepName = stepName;
            headerBreadCrumb.RefreshSteps(_stepsForEndUserDisplay, ref _currentStepID, ref _selectedStepName, this.Resources.MergedDictionaries);
            RefreshQuestionsForStep();
            
            if (selectFirstQuestion)
            {
                SelectFirstQuestionInStep();
            }

            // A null step ID leaves the summary sections as they are.
            if (_currentStepID.HasValue)
            {
                stepsSummaryControl.ExpandSectionForStep(_currentStepID.Value);
            }            
        }

        /// <summary>
        /// Selects the first StepsQuestionWrapper in the question panel and skips children of other
        /// types. _scrollingFromAutoAdvance is true only while that selection runs, so code
        /// reacting to it can tell this selection came from auto-advance.
        /// </summary>
        private void SelectFirstQuestionInStep()
        {             
            _scrollingFromAutoAdvance = true;
            foreach (UIElement child in stackPanelQuestions.Children)
            {
                if (child is StepsQuestionWrapper)
                {   
                    StepsQuestionWrapper wrapper = child as StepsQuestionWrapper;
                

                    SelectQuestionWrapper(wrapper, null);
                    
                    break;
                }
            }            
            _scrollingFromAutoAdvance = false;
        }

        /// <summary>
        /// Handles the Finish button. A form that is already finished ignores the click. While
        /// Q&amp;A is shown for the selected units, the button clears that selection and goes no
        /// further. A subconfigurator runs the side-by-side custom check and its finish. The main
        /// configurator validates, finishes the unit and removes the questions. After either path
        /// the form is marked finished and accepted, closed, and the finish time and brand are
        /// recorded. Any exception resets the finish time to DateTime.MinValue and shows the error
        /// form.
        /// </summary>
        private void butFinish_Click(object sender, RoutedEventArgs e)
        {
            if (FormIsFinished)
            {
                return;
            }

            try
            {
                if (DisplayingQandAForSelectedUnits())
                {
                    btnClearSelectedUnits_Click(null, null);                    
                    return;
                }

                if (SubconfiguratorContextInformation != null)
                {
                    _sideBySideParams.DidCustomAlignment = false;
                    bool custom = false;
                    if (AddFormBusinessLogic.PerformSideBySideStackCheckCustom(_sideBySideParams))
                    {   //This has been reformulated as "don't allow sides to be shown", which should only be displayed once.
                        // custom is the negation of DoCustom. For example, if DoCustom returns
                        // true, custom stays false and finishing goes on with DidCustomAlignment
                        // set. If it returns false, the user must fix the layout and the method
                        // returns.
                        custom = !ConfigurationHelper.DoCustom(_configInfo, AddFormBusinessLogic, _sideBySideParams.BeforeStackingRulesDisplayed,
                            NumericDisplayParameters,
                            _sideBySideParams.ChooseNumberWideBeforeStackingType);
                        _sideBySideParams.DidCustomAlignment = true;
                    }
                    if (custom)
                    {
                        //if the user has to do some custom fix, don't allow them to finish.
                        return;
                    }

                    AddFormBusinessLogic.PerformBeforeSideBySideStackFinish(_sideBySideParams, true);

                    // The subconfigurator clears the stacking flag itself once the side-by-side
                    // finish has run.
                    WindowGroup.StackingInProgress = false;
                }
                else
                {
                    if (!PassesFinishValidationChecks(FinishTypes.Accept))
                    {
                        return;
                    }
                    PerformUnitFinish(FinishTypes.Accept);
                    RemoveAllQuestionsInStep(false);         
                }                
                FormIsFinished = true;
                FormWasAccepted = true;                
                CloseConfigurator();
                _configInfo.ConfigurationSessionPerformanceInfo.ConfigurationFinishedTime = DateTime.Now;
                _configInfo.ConfigurationSessionPerformanceInfo.BrandID = WindowGroup.DataAccess.CurrentBrandID;
            }
            catch (Exception error)
            {                
                _configInfo.ConfigurationSessionPerformanceInfo.ConfigurationFinishedTime = DateTime.MinValue;                
                ParentWindow.DisplayErrorHandlerForm(error);
            }
        }

        /// <summary>
        /// Handles Accept-and-Copy. It validates and finishes the unit, then clones the last output
        /// line on a background worker while a modal wait dialog shows. If the worker failed, the
        /// error is shown and the cancel handler starts over. Otherwise the form is reset, and the
        /// cloned line and its window group become the next line to configure, in DEC mode.
        /// </summary>
        private void butFinishAndCopy_Click(object sender, RoutedEventArgs e)
        {
            if (!PassesFinishValidationChecks(FinishTypes.AcceptAndCopy))
            {
                return;
            }
            PerformUnitFinish(FinishTypes.AcceptAndCopy);

            // let's move some of the work to the background since it's mostly network processes

            // the form looks like it locks up sometimes during this process so we are introducing an animation
            // the animation doesn't work well when we do our normal multi-threaded calls because it's defined at the XAML
            // on the main thread. (I think) so that's why we are overriding our normal business rules here and putting it 
            // all in a background thread and waiting for it to complete (which makes the animation visible)

            ThreadCultureParameters tcp = new ThreadCultureParameters()
            {
                ThreadCulture = System.Threading.Thread.CurrentThread.CurrentCulture,
                ThreadUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            };
            // The current culture and UI culture are captured on this thread and given to the
            // worker, which applies them before it does any work. ShowDialog blocks until the
            // worker has finished.
            UXConfiguratorThreadedDialog waitWindow = new UXConfiguratorThreadedDialog(
                DoAcceptAndCopyInBackground,
                tcp,
                Resources.MergedDictionaries,
                DecGraphicResources.Strings.ThreadedDialogCopyingUnitCaption,
                DecGraphicResources.Strings.ThreadedDialogCopyingUnitText);
            waitWindow.Owner = (Window)ParentWindow;
            waitWindow.ShowDialog();

            if (waitWindow.Error != null)
            {
                ParentWindow.DisplayErrorHandlerForm(waitWindow.Error);
                //start over with a fresh form                
                //Even in error state this will be called. We could instead check FormIsFinished.
                //FormWasAccepted isn't set when we do these hacky accept and cancel logic which is messy.
                butCancel_Click(null, null);
                return;
            }

            ResetForNextLine(FinishTypes.AcceptAndCopy);            

            // The result is the AcceptAndCopyBackgroundResults object the worker put in e.Result.
            AcceptAndCopyBackgroundResults results = (AcceptAndCopyBackgroundResults)waitWindow.Result;
            bool wasBookedTemp = false;
            SpecialOrderStatus specialOrderStatus = SpecialOrderStatus.None;
            // A non-blank returned string is shown in the top info text. The booked and
            // special-order states come back through the out values and are applied below.
            string error = ConfigurationSessionHelper.SetNextLIM(results.NextLIM, true, out wasBookedTemp, out specialOrderStatus, SubconfiguratorContextInformation != null, m_strTopInfo);
            if (!string.IsNullOrWhiteSpace(error))
            {
                tbTopInfo.Text = error;
            }
            WasBooked = wasBookedTemp;
            SpecialOrderStatus = specialOrderStatus;
            NextLIM = results.NextLIM;
            // The new line's window group is set last, and DEC mode is then entered for it.
            SetWindowGroup(results.NextWindowGroup, false);

            SetInDECMode(false, true, true);
        }

        /// <summary>
        /// A wait cursor is shown while finishing. The earlier override cursor, which may be null,
        /// is put back in the finally block even if finishing throws.
        /// </summary>
        private void butFinishAndNext_Click(object sender, RoutedEventArgs e)
        {
            Cursor previousCursor = Mouse.OverrideCursor;
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                DoFinishAndNewOrNext(FinishTypes.AcceptAndNext);
            }
            finally
            {
                Mouse.OverrideCursor = previousCursor;
            }
        }

        /// <summary>
        /// Finishes the current line and starts a fresh one. The order is: validate, save layout
        /// preferences, finish the unit, reset for the next line and remove the question controls.
        /// The finished window group is then dropped from _configInfo, and the configuration is
        /// initialized again before the post-initialization workflow runs. A failed validation
        /// stops before any state is changed.
        /// </summary>
        private void DoFinishAndNewOrNext(FinishTypes finishType)
        {
            if (!PassesFinishValidationChecks(finishType))
            {
                return;
            }
            SaveLayoutPreferencesToConfiguratorPreferencesObject();

            PerformUnitFinish(finishType);

            ResetForNextLine(finishType);

            RemoveAllQuestionsInStep(false);
            
            {
                _configInfo.WindowGroup = null;
                InitializeConfiguration();
                RunPostInitializationWorkflow();
            }
        }

        #endregion

        #region Methods used by the UI - mainly for updating the summary panel



        #endregion

        /// <summary>
        /// Detaches every handler this control attaches to question wrappers and their child
        /// controls, so the removed controls no longer call back here, and then clears the panel.
        /// Multichoice children also have their answers removed. Children of other types are
        /// skipped. Metrics are updated first only when requested.
        /// </summary>
        private void RemoveAllQuestionsInStep(bool updateMetrics)
        {
            if (updateMetrics)
            {
                UpdateClickMetrics();
            }

            // clear out the list of questions
            if (stackPanelQuestions.Children != null && stackPanelQuestions.Children.Count > 0)
            {                
                foreach (UIElement child in stackPanelQuestions.Children)
                {
                    if (child is StepsQuestionWrapper)
                    {
                        StepsQuestionWrapper wrapper = (StepsQuestionWrapper)child;
                        wrapper.DiffersClicked -= new DiffersClickedEventHandler(QuestionWrapper_DiffersClicked);
                        wrapper.UpdateDrawing -= new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                        foreach (UIElement wrapperChild in wrapper.GetChildControls())
                        {
                            if (wrapperChild is StepsQuestionFreeText)
                            {
                                StepsQuestionFreeText freeText = (StepsQuestionFreeText)wrapperChild;
                                freeText.SelectAnswer -= new SelectAnswerEventHandler(FreeTextControl_SelectAnswer);
                                freeText.UpdateDrawingClicked -= new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                            }
                            else if (wrapperChild is StepsQuestionMultichoiceControl)
                            {
                                StepsQuestionMultichoiceControl multichoice = (StepsQuestionMultichoiceControl)wrapperChild;
                                multichoice.SelectAnswer -= new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                                multichoice.AnswerListLostFocus -= new AnswerListLostFocusEventHandler(AnswerList_AnswerListLostFocus);
                                multichoice.RemoveAnswers();
                            }
                            else if (wrapperChild is StepsQuestionDropDown)
                            {
                                StepsQuestionDropDown dropdown = (StepsQuestionDropDown)wrapperChild;                    
                                dropdown.SelectAnswer -= new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                                dropdown.UpdateDrawingClicked -= new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                            }
                            else if (wrapperChild is StepsQuestionRadioButtons)
                            {
                                StepsQuestionRadioButtons buttons = (StepsQuestionRadioButtons)wrapperChild;   
                                buttons.SelectAnswer -= new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                                buttons.UpdateDrawingClicked -= new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                            }
                            else if (wrapperChild is StepsDiffersMultiChoiceUnitWithAnswer)
                            {
                                StepsDiffersMultiChoiceUnitWithAnswer multiDiffers = (StepsDiffersMultiChoiceUnitWithAnswer)wrapperChild;
                                multiDiffers.AnswerListLostFocus -= new AnswerListLostFocusEventHandler(AnswerList_AnswerListLostFocus);
                                multiDiffers.SelectAnswer -= new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                            }
                        }
                    }
                }
                // The panel is cleared only after the loop, so the collection does not change
                // while it is being enumerated.
                stackPanelQuestions.Children.Clear();
            }
        }
                        
        #region Background Worker



        /// <summary>
        /// Runs on the background worker. It applies the caller's culture and clones the last
        /// output line item with a new base line number. It resets the clone's fields for copying,
        /// strips overridden dealer and customer pricing, and converts the clone to a window group.
        /// At least one output line item is expected; with none, the index is -1 and the access
        /// throws.
        /// </summary>
        private void DoAcceptAndCopyInBackground(object sender, DoWorkEventArgs e)
        {
            if (e.Argument != null)
            {
                ConfigurationSessionHelper.SetWorkerThreadCultureInfo(e.Argument as ThreadCultureParameters);
            }

            // The last output line item is the one just finished by PerformUnitFinish in the click
            // handler, so it is the copy source.
            clsLineItemMaster lim = _configInfo.OutputLineItemMasters[_configInfo.OutputLineItemMasters.Count - 1];
            AcceptAndCopyBackgroundResults returnVal = new AcceptAndCopyBackgroundResults();
            returnVal.NextLIM = lim.SmartClone(ConfigurationSessionHelper.GetBaseNumberForNewLine(_configInfo));
            returnVal.NextLIM.ResetFieldsForCopy(true, false, false, true, true);

            //Remove all overridden pricing, since we are copying this line to a new location of the quote.
            returnVal.NextLIM.RemoveOverriddenDealerPricing();
            returnVal.NextLIM.RemoveOverriddenCustomerPricing();

            string toDisplayIfInvalidWinIDs = null;
            returnVal.NextWindowGroup = ConfigurationSessionHelper.ConvertExistingLIMToWG(_configInfo, returnVal.NextLIM, true, out toDisplayIfInvalidWinIDs);
            // A non-blank message about invalid window IDs is thrown as an exception. This ends
            // the work, and the click handler checks waitWindow.Error after the dialog closes.
            if (!string.IsNullOrWhiteSpace(toDisplayIfInvalidWinIDs))
            {
                throw new Exception(toDisplayIfInvalidWinIDs);
            }

            // The click handler casts this object back to AcceptAndCopyBackgroundResults once the
            // wait dialog closes.
            e.Result = returnVal;
        }
                
        #endregion
    }
}
