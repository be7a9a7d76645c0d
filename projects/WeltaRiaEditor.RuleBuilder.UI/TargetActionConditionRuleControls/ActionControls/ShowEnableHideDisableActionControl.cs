/*
 * Hosts the action part of a rule editor: the user picks one of three action modes (standard
 * show/hide and enable/disable, a custom function, or setting a default answer), optionally with a
 * lookup table, and the control turns that choice into a rule definition and back. LoadRuleDetails
 * sets the radio buttons and check boxes from a RuleDefinition, AreRuleDetailsValid checks the
 * current choices, and SaveDetailsToRule writes them back into the definition's ActionInformation.
 * The check box and radio handlers keep the choices consistent, and UpdateFilteringOptions decides
 * which option groups and the lookup panel are visible from the chosen mode, the lookup box and
 * whether a target question or answer is set. Initialize must supply the data access object before
 * custom functions or lookup tables are loaded, because both read from it.
 */
using WeltaRiaEditor.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class ShowEnableHideDisableActionControl : BaseControl
    {
        /// <summary>
        /// Binds both combo boxes to key/value pairs so the key is shown and the value is returned
        /// by SelectedValue.
        /// </summary>
        public ShowEnableHideDisableActionControl()
        {
            InitializeComponent();

            // The custom function combo is bound to the same BindingList that
            // ReloadCustomFunctions refills, so changes to that list show up in the combo without
            // rebinding.
            cbxCustomFunction.DisplayMember = "Key";
            cbxCustomFunction.ValueMember = "Value";
            cbxCustomFunction.DataSource = AvailableCustomFunctions;

            // The lookup combo starts on an empty list; OnFilterTypeChanged and LoadTableLookups
            // later swap its DataSource for the list that matches the current mode.
            cbxLookup.DisplayMember = "Key";
            cbxLookup.ValueMember = "Value";
            cbxLookup.DataSource = new BindingList<KeyValuePair<string, string>>();
        }

        public event EventHandler FilterTypeChanged;
        public event EventHandler StandardFilterModified;
        public event EventHandler VisibilityOptionChanged;
        public event EventHandler StateOptionChanged;
        public event EventHandler SelectedCustomFunctionChanged;
        public event EventHandler ShowVisibilityOptionsStateChanged;
        public event EventHandler ShowEnabledOptionsStateChanged;

        /// <summary>
        /// Backing list for the custom function combo; each pair holds a display name and an
        /// integer function ID.
        /// </summary>
        private BindingList<KeyValuePair<string, int>> oAvailableCustomFunctions = new BindingList<KeyValuePair<string, int>>();
        /// <summary>
        /// Working list that LoadTableLookups fills from one of the two caches below and binds to
        /// the lookup combo; the values are table IDs held as strings.
        /// </summary>
        private BindingList<KeyValuePair<string, string>> oAvailableLookups = new BindingList<KeyValuePair<string, string>>();
        /// <summary>
        /// Cached lookup tables for the standard filter mode; fetched once and fetched again only
        /// while the cached list is empty.
        /// </summary>
        private List<KeyValuePair<string, string>> oFilteringLookups = new List<KeyValuePair<string, string>>();
        /// <summary>
        /// Cached lookup tables for the default answer mode, kept apart from the filtering tables
        /// because a different use type is requested.
        /// </summary>
        private List<KeyValuePair<string, string>> oSetDefaultLookups = new List<KeyValuePair<string, string>>();

        /// <summary>
        /// Set only through UpdateFilteringOptionsForTarget; read by UpdateFilteringOptions and by
        /// the default answer checks in AreRuleDetailsValid.
        /// </summary>
        private bool m_bHasTargetQuestion;
        private bool m_bHasTargetAnswer;

        private IEditorDataAccess _dataAccess;

        /// <summary>
        /// Must be called before ReloadCustomFunctions or any lookup load, since both call into the
        /// stored data access object.
        /// </summary>
        public void Initialize(IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        public BindingList<KeyValuePair<string, int>> AvailableCustomFunctions
        {
            get
            {
                return oAvailableCustomFunctions;
            }
        }

        public BindingList<KeyValuePair<string, string>> AvailableLookups
        {
            get
            {
                return oAvailableLookups;
            }
        }

        private bool bShowVisbilityOptions = true;
        /// <summary>
        /// Raises OnShowVisibilityOptionsStateChanged only when the value actually changes, so
        /// setting the same value again neither clears the Show/Hide boxes nor fires the event.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowVisibilityOptions
        {
            get { return bShowVisbilityOptions; }
            set
            {
                // only change the setting if it's a different value
                if (bShowVisbilityOptions != value)
                {
                    bShowVisbilityOptions = value;
                    OnShowVisibilityOptionsStateChanged();
                }
            }
        }

        private bool bShowEnabledOptions = true;
        /// <summary>
        /// Same change-only pattern as ShowVisibilityOptions, driving the Enable/Disable group
        /// through OnShowEnabledOptionsStateChanged.
        /// </summary>
        [DefaultValue(true)]
        public bool ShowEnabledOptions
        {
            get { return bShowEnabledOptions; }
            set
            {
                // only change the setting if it's a different value
                if (bShowEnabledOptions != value)
                {
                    bShowEnabledOptions = value;
                    OnShowEnabledOptionsStateChanged();
                }
            }
        }

        /// <summary>
        /// Tells OnValueLookupOptionChanged whether the lookup combo already holds the tables for
        /// the current mode; the mode radio handlers reset it so the next load picks the other
        /// mode's list.
        /// </summary>
        private bool bLookupTablesLoaded = false;
        public bool LookupTablesLoaded
        {
            get
            {
                return (bLookupTablesLoaded);
            }
            set
            {
                if (bLookupTablesLoaded != value)
                {
                    bLookupTablesLoaded = value;
                }
            }
        }

        /// <summary>
        /// Used for target condition rules, where the default answer action is not offered.
        /// </summary>
        public void HideDefaultAnswerRadioButton()
        {
            radSetDefaultAnswer.Visible = false;
        }

        /// <summary>
        /// Stores the target state before recomputing the layout, because UpdateFilteringOptions
        /// reads both flags.
        /// </summary>
        public void UpdateFilteringOptionsForTarget(bool hasTargetQuestion, bool hasTargetAnswer)
        {
            m_bHasTargetAnswer = hasTargetAnswer;
            m_bHasTargetQuestion = hasTargetQuestion;

            UpdateFilteringOptions();
        }

        /// <summary>
        /// Decides visibility in two steps: first the Show/Hide and Enable/Disable groups, then the
        /// lookup panel. With a target question but no target answer, both groups are hidden only
        /// for a standard filter with a lookup; in every other target state the Enable/Disable
        /// group is always hidden and the Show/Hide group is hidden only for standard plus lookup.
        /// For example, question set, answer set, standard filter, no lookup: Show/Hide visible,
        /// Enable/Disable hidden. Hiding a group through its property also clears its check boxes.
        /// </summary>
        private void UpdateFilteringOptions()
        {
            // Target question but not target answer
            if (m_bHasTargetQuestion == true && m_bHasTargetAnswer == false)
            {
                if (StandardFilter == true)
                {
                    if (Lookup == true)
                    {
                        ShowVisibilityOptions = false;
                        ShowEnabledOptions = false;
                    }
                    else
                    {
                        ShowVisibilityOptions = true;
                        ShowEnabledOptions = true;
                    }
                }
                else
                {
                    ShowVisibilityOptions = true;
                    ShowEnabledOptions = true;
                }
            }
            else
            {
                if (StandardFilter == true)
                {
                    if (Lookup == true)
                    {
                        ShowVisibilityOptions = false;
                    }
                    else
                    {
                        ShowVisibilityOptions = true;
                    }
                }
                else
                {
                    ShowVisibilityOptions = true;
                }
                ShowEnabledOptions = false;
            }

            // Lookups are not available in Target Conditions
            if (RuleType == SimpleRuleTypes.QCTargetCondition)
            {
                pnlLookups.Visible = false;
            }
            else if (CustomFilter == true)
            {
                pnlLookups.Visible = false;
            }
            else if (StandardFilter == true)
            {
                pnlLookups.Visible = true;
            }
            else
            {
                if (m_bHasTargetQuestion == true && m_bHasTargetAnswer == false)
                {
                    pnlLookups.Visible = true;
                }
                else
                {
                    pnlLookups.Visible = false;
                }
            }
        }

        /// <summary>
        /// Re-entry guards: while one of the option handlers is changing check boxes, the
        /// CheckedChanged events it causes reach the handlers again, and these flags make those
        /// nested calls return at once.
        /// </summary>
        private bool bVisibilityOptionChanging = false;
        private bool bStateOptionChanging = false;
        private bool StandardFilterChanging
        {
            get
            {
                return (VisibilityOptionChanging || StateOptionChanging);
            }
        }

        private bool VisibilityOptionChanging
        {
            get
            {
                return (bVisibilityOptionChanging);
            }
            set
            {
                // The condition assigns the value to the field, so after the setter runs the field
                // equals the given value whether it is true or false.
                if ((bVisibilityOptionChanging = value))
                {
                    bVisibilityOptionChanging = value;
                }
            }
        }

        private bool StateOptionChanging
        {
            get
            {
                return (bStateOptionChanging);
            }
            set
            {
                if ((bStateOptionChanging = value))
                {
                    bStateOptionChanging = value;
                }
            }
        }

        public bool StandardFilter
        {
            get
            {
                return radStandardFilterFunctions.Checked;
            }
        }

        public bool CustomFilter
        {
            get
            {
                return radCustomFilterFunctions.Checked;
            }
        }

        public bool Lookup
        {
            get
            {
                return chkLookup.Checked;
            }
        }

        /// <summary>
        /// A checked lookup box counts only when its panel is shown, so a lookup hidden by
        /// UpdateFilteringOptions is neither validated nor saved.
        /// </summary>
        private bool LookupChosenAndVisible
        {
            get
            {
                return (chkLookup.Checked == true && pnlLookups.Visible == true);
            }
        }

        /// <summary>
        /// Taken from the loaded rule in LoadRuleDetails and used by UpdateFilteringOptions to keep
        /// lookups off for target condition rules.
        /// </summary>
        private SimpleRuleTypes RuleType { get; set; }

        /// <summary>
        /// False for a custom function, or for a standard filter that uses a lookup; true for every
        /// other state, including default answer mode and no mode chosen. SaveDetailsToRule clears
        /// the target question when this is false.
        /// </summary>
        public bool ShowTargetOptions
        {
            get
            {
                // If we don't have a Standard Filter we need to Show the Target ComboBox.
                if (CustomFilter == true)
                {
                    return false;
                }
                else if (StandardFilter == true)
                {
                    if (Lookup == true)
                    {
                        return false;
                    }
                }
                return true;
            }
        }

        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        /// <summary>
        /// Rebuilds the custom function list while keeping the user's choice: the selected ID is
        /// read before Clear, because clearing the bound list drops the combo's selection. Only IDs
        /// above zero are restored, so the starting value of -1 never matches; for example, with ID
        /// 7 selected and the reload returning a pair with value 7, that pair is selected again.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            int SelectedCustomFunctionID = -1;

            // Store current selection
            if (cbxCustomFunction.SelectedValue != null)
            {
                // SelectedValue holds the int value of the bound pair, so the cast matches the
                // list's element type.
                SelectedCustomFunctionID = (int)cbxCustomFunction.SelectedValue;
            }
            AvailableCustomFunctions.Clear();

            // Get All Custom Functions of Indicated Type
            foreach (KeyValuePair<string, int> pCustomFunctionPair in _dataAccess.GetCustomFunctions(CustomFunctionTypes.RuleBuilderTargetOptional, 0))
            {
                AvailableCustomFunctions.Add(pCustomFunctionPair);

                // If the stored selection matches, select it again
                if (SelectedCustomFunctionID > 0 && pCustomFunctionPair.Value == SelectedCustomFunctionID)
                {
                    cbxCustomFunction.SelectedItem = pCustomFunctionPair;
                }
            }
        }

        /// <summary>
        /// Collects every failed check into ValidationErrors instead of stopping at the first, and
        /// returns false if any check failed.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bRuleDetailsValid = true;

            // Verify the action has been chosen
            if (!radStandardFilterFunctions.Checked && !radCustomFilterFunctions.Checked && !radSetDefaultAnswer.Checked)
            {
                ValidationErrors.AddMessage(Strings.SelectAFilterFunction);
                bRuleDetailsValid = false;
            }

            // Verify the standard filter function
            if (radStandardFilterFunctions.Checked == true)
            {
                // The state check is reached only when the Show/Hide group is hidden and the
                // Enable/Disable group is shown, and then applies only while Show is still
                // checked.
                if (ShowVisibilityOptions == true)
                {
                    // if we are showing the visibility options then a visibility option must be chosen
                    if (chkShow.Checked == false && chkHide.Checked == false)
                    {
                        ValidationErrors.AddMessage(Strings.SelectAVisibilityOption);
                        bRuleDetailsValid = false;
                    }
                }
                else if (ShowEnabledOptions == true)
                {
                    // This should really only happen when show is true but there are no options. (i.e. what happens when you chose show and selected a target answer)
                    if (chkShow.Checked == true && (chkEnable.Checked == false && chkDisable.Checked == false))
                    {
                        ValidationErrors.AddMessage(Strings.SelectAStateOption);
                        bRuleDetailsValid = false;
                    }
                }
            }
            else if (radCustomFilterFunctions.Checked == true)
            {
                // verify that a custom function was chosen
                if (cbxCustomFunction.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.CustomFunctionNotSelected);
                    bRuleDetailsValid = false;
                }
            }
            else if (radSetDefaultAnswer.Checked == true)
            {
                // verify that a target question was chosen
                if (m_bHasTargetQuestion == false)
                {
                    ValidationErrors.AddMessage(Strings.SelectATargetQuestion);
                    bRuleDetailsValid = false;
                }
                else if (m_bHasTargetAnswer == true && LookupChosenAndVisible == true)
                {
                    ValidationErrors.AddMessage(Strings.CannotSelectBothTargetAnswerAndLookup);
                    bRuleDetailsValid = false;
                }
                else if (m_bHasTargetAnswer == false && LookupChosenAndVisible == false)
                {
                    ValidationErrors.AddMessage(Strings.SelectATargetAnswerOrLookup);
                    bRuleDetailsValid = false;
                }
            }

            // Verify Lookup selection
            if (LookupChosenAndVisible == true)
            {
                if (cbxLookup.SelectedItem == null)
                {
                    ValidationErrors.AddMessage(Strings.LookupTableNotSelected);
                    bRuleDetailsValid = false;
                }
            }

            return bRuleDetailsValid;
        }

        /// <summary>
        /// RuleType is set before any radio button is checked, because checking one fires its
        /// handler, which runs OnFilterTypeChanged and UpdateFilteringOptions, and those read
        /// RuleType to decide on the lookup panel.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bLoadSuccessful = true;

            RuleType = SourceRuleDef.RuleType;

            // Load Action Details
            switch (SourceRuleDef.ActionInformation.Action)
            {
                case SRActions.ShowAnswerChoice:
                case SRActions.HideAnswerChoice:
                case SRActions.EnableAnswerChoice:
                case SRActions.DisableAnswerChoice:
                case SRActions.ShowEnableAnswerChoice:
                case SRActions.ShowDisableAnswerChoice:
                    {
                        // Checking this radio runs its handler, which shows the standard panel and
                        // binds the lookup combo before the check boxes and lookup are set below.
                        radStandardFilterFunctions.Checked = true;

                        // Show/Hide
                        switch (SourceRuleDef.ActionInformation.Action)
                        {
                            case SRActions.ShowAnswerChoice:
                            case SRActions.ShowEnableAnswerChoice:
                            case SRActions.ShowDisableAnswerChoice:
                                chkShow.Checked = true;
                                break;
                            case SRActions.HideAnswerChoice:
                                chkHide.Checked = true;
                                break;
                            default:
                                break;
                        }
                        switch (SourceRuleDef.ActionInformation.Action)
                        {
                            case SRActions.EnableAnswerChoice:
                            case SRActions.ShowEnableAnswerChoice:
                                chkEnable.Checked = true;
                                break;
                            case SRActions.DisableAnswerChoice:
                            case SRActions.ShowDisableAnswerChoice:
                                chkDisable.Checked = true;
                                break;
                            default:
                                break;
                        }

                        LoadLookupDetails(SourceRuleDef);
                    }
                    break;
                case SRActions.CallCustomFunction:
                    {
                        radCustomFilterFunctions.Checked = true;
                        // Selection is made by the function ID, so the combo should already hold
                        // the functions from ReloadCustomFunctions or nothing is selected.
                        cbxCustomFunction.SelectedValue = SourceRuleDef.ActionInformation.CustomActionFunctionID;
                    }
                    break;
                case SRActions.QCSetQuestionAnswer:
                    {
                        radSetDefaultAnswer.Checked = true;
                        LoadLookupDetails(SourceRuleDef);
                    }
                    break;
                // Any other action leaves the controls as they were and reports the load as
                // failed.
                default:
                    {
                        bLoadSuccessful = false;
                        LoadErrors.AddMessage(Strings.RulesActionUnknown);
                    }
                    break;
            }

            // Disallow the Default Answer Action in Target Conditions
            if (SourceRuleDef.RuleType == SimpleRuleTypes.QCTargetCondition)
            {
                HideDefaultAnswerRadioButton();
            }

            return bLoadSuccessful;
        }

        /// <summary>
        /// Clears lookup and custom function data first, so a rule that switches from one mode to
        /// another does not keep IDs from the old mode; each branch then fills only what its action
        /// needs.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool SaveSuccessful = true;

            SourceRuleDef.ActionInformation.RuleLookupTableID = 0;
            SourceRuleDef.ActionInformation.RuleLookup = null;
            SourceRuleDef.ActionInformation.CustomActionFunctionID = 0;
            SourceRuleDef.ActionInformation.CustomAction = null;

            if (radStandardFilterFunctions.Checked == true)
            {
                // With the Show/Hide group visible the action comes from the boxes: Show plus a
                // visible Enable/Disable group gives ShowEnable, ShowDisable or plain Show, Hide
                // gives HideAnswerChoice, and neither is a save error. With the group hidden the
                // action is always ShowAnswerChoice.
                if (ShowVisibilityOptions == true)
                {
                    SourceRuleDef.ActionInformation.CustomActionFunctionID = 0;
                    SourceRuleDef.ActionInformation.CustomAction = null;

                    if (chkShow.Checked == true)
                    {
                        if (ShowEnabledOptions == true)
                        {
                            // Enable/Disable
                            if (chkEnable.Checked == true)
                            {
                                SourceRuleDef.ActionInformation.Action = SRActions.ShowEnableAnswerChoice;
                            }
                            else if (chkDisable.Checked == true)
                            {
                                SourceRuleDef.ActionInformation.Action = SRActions.ShowDisableAnswerChoice;
                            }
                            else
                            {
                                SourceRuleDef.ActionInformation.Action = SRActions.ShowAnswerChoice;
                            }
                        }
                        else
                        {
                            SourceRuleDef.ActionInformation.Action = SRActions.ShowAnswerChoice;
                        }
                        SaveSuccessful = SaveLookupInformation(SourceRuleDef, ref SaveErrors);
                    }
                    else if (chkHide.Checked == true)
                    {
                        SourceRuleDef.ActionInformation.Action = SRActions.HideAnswerChoice;
                        SaveSuccessful = SaveLookupInformation(SourceRuleDef, ref SaveErrors);
                    }
                    else
                    {
                        SaveSuccessful = false;
                        SaveErrors.AddMessage(Strings.SelectAVisibilityOption);
                    }
                }
                else
                {
                    SourceRuleDef.ActionInformation.Action = SRActions.ShowAnswerChoice;
                    SaveSuccessful = SaveLookupInformation(SourceRuleDef, ref SaveErrors);
                }
            }
            else if (radCustomFilterFunctions.Checked == true)
            {
                // The custom action stores both the ID and a CustomFunction built from the
                // selected pair's name, and drops the target question.
                if (cbxCustomFunction.SelectedValue != null)
                {
                    SourceRuleDef.ActionInformation.Action = SRActions.CallCustomFunction;

                    // Save Custom Action Information
                    SourceRuleDef.ActionInformation.CustomActionFunctionID = (int)cbxCustomFunction.SelectedValue;
                    KeyValuePair<string, int> pFunctionPair = (KeyValuePair<string, int>)cbxCustomFunction.SelectedItem;
                    SourceRuleDef.ActionInformation.CustomAction = new CustomFunction(SourceRuleDef.ActionInformation.CustomActionFunctionID, pFunctionPair.Key, CustomFunctionTypes.RuleBuilderTargetOptional);
                    SourceRuleDef.ActionInformation.TargetQuestion = null;
                }
            }
            else if (radSetDefaultAnswer.Checked == true)
            {
                SourceRuleDef.ActionInformation.Action = SRActions.QCSetQuestionAnswer;
                SourceRuleDef.ActionInformation.CustomActionFunctionID = 0;
                SourceRuleDef.ActionInformation.CustomAction = null;
                SaveSuccessful = SaveLookupInformation(SourceRuleDef, ref SaveErrors);
            }
            else
            {
                SaveSuccessful = false;
                SaveErrors.AddMessage(Strings.SelectAFilterFunction);
            }

            // If the condition which triggers this action doesn't require the target, clear it out
            if (SaveSuccessful == true && ShowTargetOptions == false)
            {
                SourceRuleDef.ActionInformation.TargetQuestion = null;
            }

            return SaveSuccessful;
        }

        /// <summary>
        /// Hides both mode panels and then shows the one for the checked mode; default answer mode
        /// shows neither panel, only the lookups. The lookup combo is rebound to the cached list
        /// for the mode before the layout is recomputed.
        /// </summary>
        protected virtual void OnFilterTypeChanged()
        {
            pnlStandardFilterFunctions.Visible = false;
            pnlCustomFilterFunctions.Visible = false;

            if (radStandardFilterFunctions.Checked == true)
            {
                pnlStandardFilterFunctions.Visible = true;
                cbxLookup.DataSource = oFilteringLookups;
            }
            else if (radCustomFilterFunctions.Checked == true)
            {
                pnlCustomFilterFunctions.Visible = true;
            }
            else if (radSetDefaultAnswer.Checked == true)
            {
                cbxLookup.DataSource = oSetDefaultLookups;
            }

            UpdateFilteringOptions();

            if (FilterTypeChanged != null)
            {
                FilterTypeChanged(this, new EventArgs());
            }
        }

        protected virtual void OnStandardFilterModified()
        {
            if (StandardFilterModified != null)
            {
                StandardFilterModified(this, new EventArgs());
            }
        }

        /// <summary>
        /// Keeps the visibility boxes consistent: Show and Hide exclude each other, Hide also
        /// clears and disables Enable and Disable, and Show re-enables them. The guard flag stays
        /// set until the events are raised, so the CheckedChanged events caused here reach
        /// OnStateOptionChanged and this method again and return at once.
        /// </summary>
        protected virtual void OnVisibilityOptionChanged(string ChangedOption)
        {
            if (StandardFilterChanging == false)
            {
                VisibilityOptionChanging = true;
                // When both visibility boxes are clear, Enable is checked as a default if no state
                // was chosen, and both state boxes are made usable again.
                if (chkShow.Checked == false && chkHide.Checked == false)
                {
                    if (chkEnable.Checked == false && chkDisable.Checked == false)
                    {
                        chkEnable.Checked = true;
                    }
                    chkEnable.Enabled = true;
                    chkDisable.Enabled = true;
                }

                switch (ChangedOption)
                {
                    case "Show":
                        if (chkShow.Checked == true)
                        {
                            chkHide.Checked = false;
                            chkEnable.Enabled = true;
                            chkDisable.Enabled = true;
                        }
                        break;
                    case "Hide":
                        if (chkHide.Checked == true)
                        {
                            chkShow.Checked = false;
                            chkEnable.Checked = false;
                            chkEnable.Enabled = false;
                            chkDisable.Checked = false;
                            chkDisable.Enabled = false;
                        }
                        break;
                }

                if (VisibilityOptionChanged != null)
                {
                    VisibilityOptionChanged(this, new EventArgs());
                }
                OnStandardFilterModified();
                VisibilityOptionChanging = false;
            }
        }

        /// <summary>
        /// Keeps the state boxes consistent: Enable and Disable exclude each other, and clearing
        /// both checks Show. The guard flag makes the nested events from these changes return at
        /// once instead of running the visibility rules.
        /// </summary>
        protected virtual void OnStateOptionChanged(string ChangedOption)
        {
            if (StandardFilterChanging == false)
            {
                StateOptionChanging = true;
                if (chkEnable.Checked == false && chkDisable.Checked == false)
                {
                    chkShow.Checked = true;
                }

                switch (ChangedOption)
                {
                    case "Enable":
                        if (chkEnable.Checked == true)
                        {
                            chkDisable.Checked = false;
                        }
                        break;
                    case "Disable":
                        if (chkDisable.Checked == true)
                        {
                            chkEnable.Checked = false;
                        }
                        break;
                }

                if (StateOptionChanged != null)
                {
                    StateOptionChanged(this, new EventArgs());
                }
                OnStandardFilterModified();
                StateOptionChanging = false;
            }
        }

        protected virtual void OnSelectedCustomFunctionChanged()
        {
            if (SelectedCustomFunctionChanged != null)
            {
                SelectedCustomFunctionChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Hiding the group also clears Show and Hide, so a hidden choice is not validated or saved
        /// later.
        /// </summary>
        protected virtual void OnShowVisibilityOptionsStateChanged()
        {
            gbVisibilityOptions.Visible = ShowVisibilityOptions;
            if (ShowVisibilityOptions == false)
            {
                chkShow.Checked = false;
                chkHide.Checked = false;
            }

            if (ShowVisibilityOptionsStateChanged != null)
            {
                ShowVisibilityOptionsStateChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Hiding the group also clears Enable and Disable for the same reason.
        /// </summary>
        protected virtual void OnShowEnabledOptionsStateChanged()
        {
            gbStateOptions.Visible = ShowEnabledOptions;
            if (ShowEnabledOptions == false)
            {
                chkEnable.Checked = false;
                chkDisable.Checked = false;
            }

            if (ShowEnabledOptionsStateChanged != null)
            {
                ShowEnabledOptionsStateChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Loads the lookup tables at most once per mode, until a mode radio resets
        /// LookupTablesLoaded; the wait cursor covers the data access call.
        /// </summary>
        protected virtual void OnValueLookupOptionChanged()
        {
            if (LookupTablesLoaded == false)
            {
                this.Cursor = Cursors.WaitCursor;
                LoadTableLookups();
                this.Cursor = Cursors.Default;
            }

        }

        /// <summary>
        /// CheckedChanged fires both when this radio is checked and when it is cleared; the lookup
        /// reload runs in both cases while a lookup is chosen, but the mode change runs only on
        /// checking.
        /// </summary>
        private void radStandardFilterFunctions_CheckedChanged(object sender, EventArgs e)
        {
            if (Lookup)
            {
                LookupTablesLoaded = false;
                OnValueLookupOptionChanged();
            }
            if (radStandardFilterFunctions.Checked == true)
            {
                OnFilterTypeChanged();
            }
        }

        /// <summary>
        /// Acts only when checked, so clearing this radio while another one is checked does not run
        /// the mode change a second time.
        /// </summary>
        private void radCustomFilterFunctions_CheckedChanged(object sender, EventArgs e)
        {
            if (radCustomFilterFunctions.Checked == true)
            {
                OnFilterTypeChanged();
            }
        }

        private void chkShow_CheckedChanged(object sender, EventArgs e)
        {
            OnVisibilityOptionChanged("Show");
        }

        private void chkHide_CheckedChanged(object sender, EventArgs e)
        {
            OnVisibilityOptionChanged("Hide");
        }

        private void chkEnable_CheckedChanged(object sender, EventArgs e)
        {
            OnStateOptionChanged("Enable");
        }

        private void chkDisable_CheckedChanged(object sender, EventArgs e)
        {
            OnStateOptionChanged("Disable");
        }

        private void cbxCustomFunction_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedCustomFunctionChanged();
        }

        /// <summary>
        /// Same pattern as the standard filter handler: reload lookups for the new mode if a lookup
        /// is chosen, then apply the mode change only on checking.
        /// </summary>
        private void radSetDefaultAnswer_CheckedChanged(object sender, EventArgs e)
        {
            if (Lookup)
            {
                LookupTablesLoaded = false;
                OnValueLookupOptionChanged();
            }
            if (radSetDefaultAnswer.Checked == true)
            {
                OnFilterTypeChanged();
            }
        }

        /// <summary>
        /// Enables the combo and loads tables only when the lookup is checked; the layout is
        /// recomputed in both cases because the lookup affects which option groups are shown.
        /// </summary>
        private void chkLookup_CheckedChanged(object sender, EventArgs e)
        {
            if (Lookup)
            {
                cbxLookup.Enabled = true;
                OnValueLookupOptionChanged();
            }
            else
            {
                cbxLookup.Enabled = false;
            }
            OnFilterTypeChanged();
        }

        /// <summary>
        /// Fills the lookup combo for the current mode: the selected value is read first, the
        /// mode's cache is fetched if empty, the working list is cleared and refilled, and the old
        /// value is selected again if a table with the same value is present. With neither lookup
        /// mode checked, or an empty cache, the list ends up empty.
        /// </summary>
        private void LoadTableLookups()
        {
            string selectedValue = null;
            List<KeyValuePair<string, string>> types = new List<KeyValuePair<string, string>>();

            // Store current selection
            if (cbxLookup.SelectedValue != null)
            {
                selectedValue = (string)cbxLookup.SelectedValue;
            }

            // Each cache is filled only for its own mode, so switching modes fetches the other
            // list on first use.
            if (radStandardFilterFunctions.Checked == true && oFilteringLookups.Count == 0)
            {
                oFilteringLookups = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.QuestionFiltering);
            }
            if (radSetDefaultAnswer.Checked == true && oSetDefaultLookups.Count == 0)
            {
                oSetDefaultLookups = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.QuestionDefaultAnswerSetting);
            }

            if (radStandardFilterFunctions.Checked == true && oFilteringLookups.Count > 0)
            {
                types = oFilteringLookups;
            }
            else if (radSetDefaultAnswer.Checked == true && oSetDefaultLookups.Count > 0)
            {
                types = oSetDefaultLookups;
            }

            // Set back to noting
            cbxLookup.SelectedItem = null;
            AvailableLookups.Clear();
            // Apply new information
            foreach (KeyValuePair<string, string> typePair in types)
            {
                AvailableLookups.Add(typePair);

                // Attempt to restore old value
                if (selectedValue != null && typePair.Value == selectedValue)
                {
                    cbxLookup.SelectedItem = typePair;
                }
            }
            // The flag is set before rebinding so a later call to OnValueLookupOptionChanged does
            // not load again.
            LookupTablesLoaded = true;
            cbxLookup.DataSource = AvailableLookups;
        }

        /// <summary>
        /// Writes the lookup table ID and name only when a lookup is checked and visible; otherwise
        /// the lookup fields are cleared. The ID is parsed from the combo's string value and the
        /// name comes from the selected pair's key. The method always returns true.
        /// </summary>
        private bool SaveLookupInformation(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool SaveSuccessful = true;

            if (LookupChosenAndVisible == true)
            {
                if (cbxLookup.SelectedValue.ToString() != string.Empty)
                {
                    SourceRuleDef.ActionInformation.RuleLookupTableID = int.Parse(cbxLookup.SelectedValue.ToString());
                    SourceRuleDef.ActionInformation.RuleLookup = new RuleLookup();
                    SourceRuleDef.ActionInformation.RuleLookup.ID = SourceRuleDef.ActionInformation.RuleLookupTableID;
                    SourceRuleDef.ActionInformation.RuleLookup.Name = ((KeyValuePair<string, string>)cbxLookup.SelectedItem).Key;
                }

            }
            else
            {
                SourceRuleDef.ActionInformation.RuleLookupTableID = 0;
                SourceRuleDef.ActionInformation.RuleLookup = null;
            }

            return SaveSuccessful;
        }

        /// <summary>
        /// Checking the lookup box runs its handler, which loads the tables into the combo, so the
        /// combo holds the items before the table is selected by its ID as a string. A table ID of
        /// zero or a missing RuleLookup leaves the lookup box as it was.
        /// </summary>
        private void LoadLookupDetails(RuleDefinition SourceRuleDef)
        {
            if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0 && SourceRuleDef.ActionInformation.RuleLookup != null)
            {
                chkLookup.Checked = true;
                cbxLookup.SelectedValue = SourceRuleDef.ActionInformation.RuleLookupTableID.ToString();
            }
        }
    }
}
