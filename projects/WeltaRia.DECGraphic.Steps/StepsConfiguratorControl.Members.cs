/*
 * Keeps one configuration session and the controls that show it in step with each other.
 * Initialize stores its inputs, builds the drawing, creates the session and refreshes the view.
 * UpdateTheWorld is the central refresh: it reads the selected units, steps, drawing primes and
 * top information from _session and rebuilds the breadcrumb, the current step's question wrappers
 * and the summary. The answer handlers apply input through _session and then call UpdateTheWorld
 * again. Because nearly every member reads _session, Initialize must run before any click or
 * answer event. Cancel and finish set FormIsFinished and raise ConfiguratorClosed so the host can
 * close the control.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.DECGraphic.Steps.Questions;

namespace WeltaRia.DECGraphic.Steps
{
    /// <summary>
    /// The steps configurator control's other half: its state and its start, refresh, answer and
    /// finish work, over a configuration session (WeltaRia.BusinessLogic) that holds the line's questions and unit.
    /// Its host window (IStepsConfiguratorParentWindow) shows it, and a subconfigurator over it,
    /// and handles ConfiguratorClosed.
    /// </summary>
    public partial class StepsConfiguratorControl
    {
        /// <summary>
        /// The configuration the session is built from; SetWindowGroup writes a changed group into
        /// it before creating a new session over it.
        /// </summary>
        private CombinedProductSelectionAndDECConfiguration _configInfo;
        /// <summary>
        /// Created by InitializeConfiguration and replaced by SetWindowGroup when the group
        /// changes. Handlers dereference it, so it is null only before Initialize.
        /// </summary>
        private ConfigurationSession _session;
        /// <summary>
        /// Passed by ref to the breadcrumb on each refresh, which may change it. ResetForNextLine
        /// sets it to null, and then RefreshQuestionsForStep finds no step and shows no questions.
        /// </summary>
        private int? _currentStepID;
        private string _selectedStepName;
        private AWindowset _selectedWindowset;
        /// <summary>
        /// Copied from the session on each refresh; RefreshQuestionsForStep treats null as a set
        /// with no steps.
        /// </summary>
        private StepSetInformation _stepsForEndUserDisplay;
        /// <summary>
        /// Cleared by SetInDECMode. When it is set in a subconfigurator, cancelling hands it to
        /// AddFormBusinessLogic.
        /// </summary>
        private SideBySideStackingParams _sideBySideParams;
        /// <summary>
        /// When true, SelectQuestionWrapper also scrolls the selected wrapper into view.
        /// </summary>
        private bool _scrollingFromAutoAdvance;
        /// <summary>
        /// Taken from the session at start. Later refreshes write the session's TopInfo straight to
        /// the text box, not to this field.
        /// </summary>
        private string m_strTopInfo;

        public StepsConfiguratorControl()
        {
            InitializeComponent();
        }

        /// <summary>Raised when the configurator is finished or cancelled, for its host to close it.</summary>
        public event EventHandler ConfiguratorClosed;

        public IStepsConfiguratorParentWindow ParentWindow { get; private set; }
        public ConfigurationSessionContexts Context { get; private set; }
        public SubconfiguratorContextInformation SubconfiguratorContextInformation { get; private set; }
        public bool IsSubconfigurator { get; set; }
        public ProductTreeInfo FullProductTree { get; set; }
        public AWindowGroup WindowGroup { get; private set; }
        public bool WasBooked { get; set; }
        public SpecialOrderStatus SpecialOrderStatus { get; set; }
        public bool FormIsFinished { get; private set; }
        public bool FormWasAccepted { get; private set; }
        public NumericDisplayParameters NumericDisplayParameters { get; private set; }
        private AddFormBusinessLogic AddFormBusinessLogic { get; set; }
        private clsLineItemMaster NextLIM { get; set; }
        /// <summary>
        /// A snapshot of the session's selected units, taken on each refresh and after mulling, and
        /// passed to the answer controls. It is null after ResetForNextLine until the next refresh.
        /// </summary>
        private List<Guid> SelectedWindowIDs { get; set; }
        private List<QASnapshot> OldQASnapshots { get; set; }
        /// <summary>
        /// Unit and mull IDs recorded before a mull. SetSelectedUnitsAfterMulling compares against
        /// it and then sets it back to null, so a second call changes nothing.
        /// </summary>
        private List<Guid> SelectableUnitsPriorToMulling { get; set; }
        /// <summary>
        /// The step to return to after a mull; with no value, EnterConfigurationModeAfterMulling
        /// stays on the step chosen by the refresh.
        /// </summary>
        private int? StepIDPriorToMulling { get; set; }
        private string StepNamePriorToMulling { get; set; }
        private StepsConfiguratorControl UnitConfiguratorControl { get; set; }
        private ConfigurationSessionContexts UnitConfiguratorContext { get; set; }
        private bool BehindSubconfigurator { get; set; }
        private bool DrawingHidden { get; set; }
        private string MainConfiguratorTitle { get; set; }

        /// <summary>Starts the configurator on the configuration, in the context, in its host window.</summary>
        public void Initialize(CombinedProductSelectionAndDECConfiguration configInfo, SubconfiguratorContextInformation subconfiguratorContextInformation,
            ConfigurationSessionContexts context, IStepsConfiguratorParentWindow parentWindow, Collection<ResourceDictionary> dictionaries)
        {
            // A null collection is treated as empty, so nothing is merged and nothing throws.
            foreach (var dictionary in dictionaries ?? new Collection<ResourceDictionary>())
            {
                Resources.MergedDictionaries.Add(dictionary);
            }

            _configInfo = configInfo;
            SubconfiguratorContextInformation = subconfiguratorContextInformation;
            Context = context;
            ParentWindow = parentWindow;
            // parentWindow is dereferenced here, so a null host throws before any state is built.
            MainConfiguratorTitle = parentWindow.Title;
            // The drawing control is rebuilt with its settings before InitializeConfiguration
            // creates the session.
            ctrlDrawingContainer.Construct(GetRenderControlConstructionParams(configInfo, true, context, subconfiguratorContextInformation));
            InitializeConfiguration();
            // This runs after InitializeConfiguration because the refresh it starts reads _session
            // and WindowGroup.
            RunPostInitializationWorkflow();
        }

        /// <summary>A new session for the line: its unit, the display units, the line's state and the top information.</summary>
        private void InitializeConfiguration()
        {
            _session = new ConfigurationSession(_configInfo, Context);
            AddFormBusinessLogic = new AddFormBusinessLogic(_configInfo.AllDataAccess, _configInfo.ConfiguratorAppObject, false);
            NumericDisplayParameters = _session.NumericDisplayParameters;
            WasBooked = _session.WasBooked;
            SpecialOrderStatus = _session.SpecialOrderStatus;
            m_strTopInfo = _session.TopInfo;
            tbTopInfo.Text = m_strTopInfo;
            NextLIM = _configInfo.EditedLIM;
            // The group passed is the session's own, so SetWindowGroup only sets WindowGroup and
            // creates no second session; false keeps the group's IDs.
            SetWindowGroup(_session.WindowGroup, false);
        }

        private void RunPostInitializationWorkflow()
        {
            SetInDECMode(true, true, false);
            AdvanceToFirstHardStopQuestion();
        }

        /// <summary>The unit the configurator shows; another group than the session's starts a session over it.</summary>
        private void SetWindowGroup(AWindowGroup windowGroup, bool resetIDs)
        {
            // When resetIDs is true, IDs are reset before the group is stored, so both WindowGroup
            // and any new session see the reset IDs.
            if (resetIDs)
            {
                windowGroup.ResetIDs(null, null);
            }

            WindowGroup = windowGroup;
            // This runs only when a session exists and its group differs from the one given; the
            // group is then written into _configInfo and a new session replaces the old one.
            // Before the first session exists, only the property is set.
            if (_session != null && _session.WindowGroup != windowGroup)
            {
                _configInfo.WindowGroup = windowGroup;
                _session = new ConfigurationSession(_configInfo, Context);
            }
        }

        private void SetInDECMode(bool forNewLine, bool firstTimeForConfiguration, bool isFinishAndCopy)
        {
            // Side-by-side stacking state is dropped. The refresh then uses
            // firstTimeForConfiguration both to auto-advance and as the first-time flag, and
            // always clears the answer pricing cache.
            _sideBySideParams = null;
            UpdateTheWorld(false, firstTimeForConfiguration, firstTimeForConfiguration, true, null, null, null);
        }

        /// <summary>
        /// Shows the session's state: the selected units and window set, the steps, the drawing, the
        /// current step's questions and the summary; with autoAdvance, the step's first question is selected.
        /// </summary>
        private void UpdateTheWorld(bool resetGrilleTruncation, bool autoAdvance, bool firstTimeForConfiguration, bool clearAnswerPricingCache,
            string targetDimension, LimitationList nomenclatureMessages, List<SelectableUnitInformation> beforeUnitInfo)
        {
            // The selection snapshot is taken first because DetermineSelectedWindowset reads it on
            // the next line.
            SelectedWindowIDs = _session.CurrentSelectedUnits;
            int selectedWindowsetIndex;
            // Fills _selectedWindowset; the index it returns is not used here.
            BusinessLogicDEC.DetermineSelectedWindowset(WindowGroup, DisplayingQandAForSelectedUnits(), SelectedWindowIDs, out _selectedWindowset, out selectedWindowsetIndex);
            _stepsForEndUserDisplay = _session.StepsForEndUserDisplay;
            ctrlDrawingContainer.PrimeContainers = _session.MainDrawingPrimes;
            // RefreshSteps may move _currentStepID and _selectedStepName through ref, so the
            // questions built next belong to the step the breadcrumb settled on.
            headerBreadCrumb.RefreshSteps(_stepsForEndUserDisplay, ref _currentStepID, ref _selectedStepName, Resources.MergedDictionaries);
            RefreshQuestionsForStep();
            stepsSummaryControl.RefreshSummary(_stepsForEndUserDisplay);
            tbTopInfo.Text = _session.TopInfo;
            // autoAdvance is true on the first refresh of a configuration and after clearing the
            // selected units; answering does not move the selection.
            if (autoAdvance)
            {
                SelectFirstQuestionInStep();
            }
        }

        /// <summary>One wrapper a question of the current step, with the control that answers it; the next step on the next step button.</summary>
        private void RefreshQuestionsForStep()
        {
            RemoveAllQuestionsInStep(false);
            var steps = _stepsForEndUserDisplay == null ? new List<StepInformation>() : _stepsForEndUserDisplay.Steps;
            var index = steps.FindIndex(s => s.ID == _currentStepID);
            // For example, with steps of IDs 1, 2 and 3 and current step 2, the index is 1, so the
            // tag is step 3 and the button is enabled. On step 3 the index is 2 and 2 + 1 is not
            // below 3, so the tag is null and the button is disabled. An ID that is not found
            // gives -1, a null tag and an early return.
            buttonNextStep.Tag = index >= 0 && index + 1 < steps.Count ? steps[index + 1] : null;
            buttonNextStep.IsEnabled = buttonNextStep.Tag != null;
            if (index < 0)
            {
                return;
            }

            // Only questions present in the session's question sections are shown. A step question
            // that has no match among them is skipped rather than shown without information.
            var shown = QuestionSectionInformation.EnumerateQuestions(_session.QuestionSections).ToList();
            foreach (var question in steps[index].Questions)
            {
                var info = shown.FirstOrDefault(q => q.Question == question);
                if (info == null)
                {
                    continue;
                }

                // The wrapper offers the differs option for window-common questions and for
                // questions already broken out by unit.
                var wrapper = new StepsQuestionWrapper(info, info.QuestionClass == QuestionClass.WindowCommonQuestion || info.HasDiffersBreakoutQuestions);
                wrapper.DiffersClicked += new DiffersClickedEventHandler(QuestionWrapper_DiffersClicked);
                wrapper.UpdateDrawing += new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                wrapper.AddChildControl(CreateAnswerControl(info));
                // The lambda captures this wrapper, so a click selects it and gives focus to the
                // wrapper itself.
                wrapper.MouseLeftButtonUp += (s, e) => SelectQuestionWrapper(wrapper, null);
                stackPanelQuestions.Children.Add(wrapper);
            }
        }

        /// <summary>
        /// The control a question is answered with: the units' tiles for a question broken out by
        /// unit, a text box for a typed value, radio buttons for yes or no, a drop down for a list,
        /// else answer tiles.
        /// </summary>
        private UIElement CreateAnswerControl(QuestionInformation question)
        {
            // Uses the panel's current laid-out size, which is zero if the panel has not been
            // measured yet.
            var size = new ComputedSizeInformation { Width = stackPanelQuestions.ActualWidth, Height = stackPanelQuestions.ActualHeight };
            // The breakout check comes before the type check, so a broken-out question gets
            // per-unit tiles whatever its question type.
            if (question.HasDiffersBreakoutQuestions)
            {
                var differs = new StepsDiffersMultiChoiceUnitWithAnswer(question, 0, _configInfo, FullProductTree, size, NumericDisplayParameters, false, false,
                    null, StepsQuestionDisplayType.MultiChoice, Resources.MergedDictionaries, null, null, null, null, null, false, SelectedWindowIDs,
                    _session.QuestionSections, Window.GetWindow(this));
                differs.SelectAnswer += new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                differs.AnswerListLostFocus += new AnswerListLostFocusEventHandler(AnswerList_AnswerListLostFocus);
                differs.Initialize();
                return differs;
            }

            // The five typed-value kinds return a free-text control before any answer tags are
            // fetched.
            switch (question.QuestionType)
            {
                case QuestionTypes.TextBox:
                case QuestionTypes.Numeric:
                case QuestionTypes.Alphanumeric:
                case QuestionTypes.Float:
                case QuestionTypes.TEXT:
                    var freeText = new StepsQuestionFreeText(question);
                    freeText.SelectAnswer += new SelectAnswerEventHandler(FreeTextControl_SelectAnswer);
                    freeText.UpdateDrawingClicked += new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                    return freeText;
            }

            AnswerTag selected;
            // Also returns, through selected, the answer currently chosen, which the radio buttons
            // and drop down start on.
            var answers = ConfigurationSessionHelper.GetAnswerTagsForQuestion(question, false, false, out selected, _configInfo, Context, false, null,
                NumericDisplayParameters, FullProductTree, null).ToList();
            if (question.QuestionType == QuestionTypes.YesNo)
            {
                var buttons = new StepsQuestionRadioButtons(question, answers, selected);
                buttons.SelectAnswer += new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                buttons.UpdateDrawingClicked += new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                return buttons;
            }

            if (question.QuestionType == QuestionTypes.SingleList || question.QuestionType == QuestionTypes.LIST)
            {
                var dropdown = new StepsQuestionDropDown(question, answers, selected);
                dropdown.SelectAnswer += new SelectAnswerEventHandler(AnswerList_SelectAnswer);
                dropdown.UpdateDrawingClicked += new UpdateDrawingClickedEventHandler(QuestionWrapper_UpdateDrawing);
                return dropdown;
            }

            // Every other question type gets answer tiles. RefreshQuestionAnswers returns the tile
            // of the current answer through current, and that tile is marked selected after the
            // control is filled.
            BaseAnswerControlWPF current;
            bool breakouts;
            Favorites favorites = null;
            var tiles = ConfigurationHelper.RefreshQuestionAnswers(question, out current, _configInfo, null, ref favorites, NumericDisplayParameters, false, false,
                FullProductTree, null, out breakouts, Resources.MergedDictionaries, null, null, _session.QuestionSections, null, true,
                _configInfo.ConfiguratorAppConfig.StepProductImageSize, _configInfo.ConfiguratorAppConfig.StepAnswerImageSmallSize);
            var multichoice = new StepsQuestionMultichoiceControl(null, _configInfo, question, NumericDisplayParameters, FullProductTree, size, true, false,
                Resources.MergedDictionaries, Window.GetWindow(this));
            multichoice.SelectAnswer += new SelectAnswerEventHandler(AnswerList_SelectAnswer);
            multichoice.AnswerListLostFocus += new AnswerListLostFocusEventHandler(AnswerList_AnswerListLostFocus);
            multichoice.RefreshQuestionAnswers(question, tiles, true, null, null, null, null, null, false, SelectedWindowIDs, _session.QuestionSections);
            // current is null when no answer is chosen yet, and then no tile is marked.
            if (current != null)
            {
                current.Selected = true;
            }

            return multichoice;
        }

        /// <summary>The wrapper of the question, selected.</summary>
        private void SelectQuestion(QuestionInformation question)
        {
            // Matched on the Question property. If no wrapper on the current step shows it,
            // nothing changes.
            var wrapper = stackPanelQuestions.Children.OfType<StepsQuestionWrapper>().FirstOrDefault(w => w.Question.Question == question.Question);
            if (wrapper != null)
            {
                SelectQuestionWrapper(wrapper, null);
            }
        }

        /// <summary>Marks the wrapper as the question worked on; one selected automatically is scrolled into view.</summary>
        private void SelectQuestionWrapper(StepsQuestionWrapper wrapper, UIElement focusedChild)
        {
            // Exactly one wrapper ends up selected: the given one is set to true and every other
            // is set to false.
            foreach (var other in stackPanelQuestions.Children.OfType<StepsQuestionWrapper>())
            {
                other.IsSelected = other == wrapper;
            }

            if (_scrollingFromAutoAdvance)
            {
                wrapper.BringIntoView();
            }

            (focusedChild ?? wrapper).Focus();
        }

        /// <summary>
        /// The session decides whether the questions shown apply to the selected units; the
        /// windowset lookup depends on that answer.
        /// </summary>
        private bool DisplayingQandAForSelectedUnits()
        {
            return _session.DisplayingQandAForSelectedUnits();
        }

        /// <summary>The supported actions of the steps' mulling options (the mulling options dialog's).</summary>
        private static bool MullingActionsContainsSupportedAction(List<MullingActions> mullingActions)
        {
            // Returns true if any of the four listed actions is present; an empty list gives
            // false.
            return mullingActions.Any(a => a == MullingActions.MullItAll || a == MullingActions.SyncAndMullWindowSetToThis ||
                a == MullingActions.MullAndCopySingleUnit || a == MullingActions.MullAndCopyWindowSetWhole);
        }

        /// <summary>Back to the step the user was on, with the units mulled in selected.</summary>
        private void EnterConfigurationModeAfterMulling()
        {
            // The mulled-in units are selected before the refresh, so the refresh's snapshot
            // includes them. The refresh does not auto-advance.
            SetSelectedUnitsAfterMulling();
            UpdateTheWorld(false, false, false, true, null, null, null);
            if (StepIDPriorToMulling.HasValue)
            {
                SelectStep(StepIDPriorToMulling.Value, StepNamePriorToMulling, true);
            }
        }

        /// <summary>The units the mull added (those not selectable before it) become the selection.</summary>
        private void SetSelectedUnitsAfterMulling()
        {
            // Null means no mull was recorded, so the selection is left as it is.
            if (SelectableUnitsPriorToMulling == null)
            {
                return;
            }

            // For example, if the units before the mull were {A, B} and the group now has {A, B,
            // M}, only M is added. Units already selected stay selected.
            foreach (var id in BusinessLogicQandA.GetUnitAndMullIDs(WindowGroup).Except(SelectableUnitsPriorToMulling))
            {
                _session.ChangeSpecifiedUnitSelectionState(id, SelectionChangeType.Add);
            }

            SelectableUnitsPriorToMulling = null;
            // The snapshot is taken again so it includes the added units before the refresh runs.
            SelectedWindowIDs = _session.CurrentSelectedUnits;
        }

        /// <summary>The session's message when the line may not be finished so, shown to the user.</summary>
        private bool PassesFinishValidationChecks(FinishTypes finishType)
        {
            // The session returns a message when the finish is not allowed; a null or empty
            // message means the checks pass.
            var message = _session.PassesFinishValidationChecks(finishType);
            if (string.IsNullOrEmpty(message))
            {
                return true;
            }

            // The box uses the host window's title and blocks until dismissed, and the method then
            // reports failure.
            MessageBox.Show(message, ParentWindow.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            return false;
        }

        /// <summary>The session finishes the line (its output line); a next line starts on a session of its own.</summary>
        private void PerformUnitFinish(FinishTypes finishType)
        {
            _session.FinishLine(FinishTypes.FinishAndExit);
        }

        /// <summary>The step state of the finished line is cleared.</summary>
        private void ResetForNextLine(FinishTypes finishType)
        {
            _currentStepID = null;
            _selectedStepName = null;
            OldQASnapshots?.Clear();
            SelectedWindowIDs = null;
            // FinishAndCopy keeps NextLIM, which was set from the edited line at start, for the
            // next line; every other finish type drops it.
            if (finishType != FinishTypes.FinishAndCopy)
            {
                NextLIM = null;
            }
        }

        private void CloseConfigurator()
        {
            // With no handler attached, the null-conditional call raises nothing.
            ConfiguratorClosed?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Nothing in the tree names the configurator's layout preferences: nothing is saved.</summary>
        private void SaveLayoutPreferencesToConfiguratorPreferencesObject()
        {
        }

        /// <summary>Leaving a step's questions counts as a navigation click.</summary>
        private void UpdateClickMetrics()
        {
            // A plain counter on the session, increased once per call.
            _session.NumNavClicks++;
        }

        private void butCancel_Click(object sender, RoutedEventArgs e)
        {
            // After a finish or an earlier cancel, a further click does nothing, so the line is
            // not cancelled twice and the event is not raised again.
            if (FormIsFinished)
            {
                return;
            }

            // A top-level configurator cancels its line. A subconfigurator undoes side-by-side
            // stacking only when stacking parameters are set; otherwise it only closes.
            if (SubconfiguratorContextInformation == null)
            {
                _session.CancelLine();
            }
            else if (_sideBySideParams != null)
            {
                AddFormBusinessLogic.PerformUserCanceledSideBySideStack(_sideBySideParams);
            }

            // The flags are set before the event fires, so the host's handler sees the form as
            // finished and not accepted.
            FormIsFinished = true;
            FormWasAccepted = false;
            CloseConfigurator();
        }

        private void btnClearSelectedUnits_Click(object sender, RoutedEventArgs e)
        {
            // The session is asked to remove all selected units; the empty GUID is passed in place
            // of a unit ID. The refresh that follows auto-advances but keeps the pricing cache.
            _session.ChangeSpecifiedUnitSelectionState(Guid.Empty, SelectionChangeType.RemoveAll);
            UpdateTheWorld(false, true, false, false, null, null, null);
        }

        private void butViewLarge_Click(object sender, RoutedEventArgs e)
        {
            ViewImageLarge();
        }

        private void butMullUnit_Click(object sender, RoutedEventArgs e)
        {
            // false here and true in the handler below are the only difference between plain
            // mulling and mull and copy.
            MullUnitLogic(false);
        }

        private void butMullAndCopyUnit_Click(object sender, RoutedEventArgs e)
        {
            MullUnitLogic(true);
        }

        private void QuestionWrapper_DiffersClicked(object sender, EventArgs e)
        {
            var question = ((StepsQuestionWrapper)sender).Question;
            // Toggles breakout mode: a question currently broken out by unit is merged again, and
            // a merged one is broken out. The refresh then rebuilds the wrappers so the new mode
            // is shown.
            _session.SetQuestionBreakoutMode(question, !question.HasDiffersBreakoutQuestions, false);
            UpdateTheWorld(false, false, false, false, null, null, null);
        }

        private void QuestionWrapper_UpdateDrawing(object sender, EventArgs e)
        {
            // Only the drawing is updated here; no questions or steps are rebuilt.
            ctrlDrawingContainer.PrimeContainers = _session.MainDrawingPrimes;
        }

        private bool FreeTextControl_SelectAnswer(object sender, SelectAnswerEventArgs e)
        {
            // Counted once per submitted value, not once per key pressed.
            _session.NumAnswerKeyStrokes++;
            // The view is refreshed whether or not the value was saved, and the session's result
            // goes back to the control.
            var saved = _session.ApplyTextAnswer(e.Question, e.AnswerText);
            UpdateTheWorld(false, false, false, true, null, null, null);
            return saved;
        }

        /// <summary>Applies the chosen answer through the session; its message, if any, is shown and the answer not taken.</summary>
        private bool AnswerList_SelectAnswer(object sender, SelectAnswerEventArgs e)
        {
            // The click is counted before the answer is applied, so rejected answers are counted
            // as well.
            _session.NumAnswerClicks++;
            var message = _session.ApplyMultichoiceAnswer(e.Question, e.Answer, false);
            if (!string.IsNullOrEmpty(message))
            {
                MessageBox.Show(message, ParentWindow.Title, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                return false;
            }

            // A full refresh runs only for an accepted answer, since an answer can change which
            // questions and steps are shown.
            UpdateTheWorld(false, false, false, true, null, null, null);
            return true;
        }

        /// <summary>Leaving an answer list puts the unit's own drawing back.</summary>
        private void AnswerList_AnswerListLostFocus(object sender, EventArgs e)
        {
            // Restores the session's drawing primes on the drawing; nothing else is refreshed.
            ctrlDrawingContainer.PrimeContainers = _session.MainDrawingPrimes;
        }
    }
}
