/*
 * Edits the action of a rule that sets a question's answer, by one of three radio choices: a
 * standard answer (a combo of answers or a free text box), a lookup table, or a custom function,
 * each with its own panel. LoadRuleDetails copies a RuleDefinition into the controls,
 * AreRuleDetailsValid checks the current choice, and SaveDetailsToRule writes it back after
 * clearing any earlier lookup and custom settings. Initialize must supply the data access, and
 * SourceRuleDef must be set before the lookup option is checked or ReloadCustomFunctions runs,
 * since both query data using the rule type. LoadRuleDetails sets SourceRuleDef first for this
 * reason. Lookup tables are fetched lazily, once.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using WeltaRiaEditor.Common;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class QnASettingActionControl : BaseControl
    {
        #region Constructor

        /// <summary>
        /// Set by LoadTableLookups so tables are queried only the first time the lookup option is
        /// chosen; this class never sets it back to false, so tables are not refetched later.
        /// </summary>
        private bool m_LookupTablesLoaded = false;
        /// <summary>
        /// Null until Initialize runs; LoadTableLookups and ReloadCustomFunctions use it directly.
        /// </summary>
        private IEditorDataAccess _dataAccess;
        /// <summary>
        /// Pairs of display text (Key) and backend answer name (Value) bound to cboAnswerList;
        /// callers fill it through AvailableAnswers, and the combo follows because it is a
        /// BindingList.
        /// </summary>
        private BindingList<KeyValuePair<string, string>> m_oAvailableAnswers = new BindingList<KeyValuePair<string, string>>();
        /// <summary>
        /// Custom function names (Key) and integer IDs (Value) bound to cboCustom and refilled by
        /// ReloadCustomFunctions.
        /// </summary>
        private BindingList<KeyValuePair<string, int>> m_oAvailableCustomFunctions = new BindingList<KeyValuePair<string, int>>();

        public QnASettingActionControl()
        {
            InitializeComponent();
            // Runs with the designer defaults, where only the standard answer radio is checked and
            // ShowFreeAnswer is false, so it only shows the answer list panel and loads nothing.
            OnValueLookupOptionChanged();

            this.cboCustom.DisplayMember = "Key";
            this.cboCustom.ValueMember = "Value";
            this.cboCustom.DataSource = m_oAvailableCustomFunctions;

            this.cboLookupTable.DisplayMember = "Key";
            this.cboLookupTable.ValueMember = "Value";
            // Placeholder that LoadTableLookups replaces; while it is empty SelectedValue is null,
            // which AreRuleDetailsValid reports as no table selected.
            this.cboLookupTable.DataSource = new BindingList<KeyValuePair<string, string>>(); //Load up an empty binding list before looking up tables

            this.cboAnswerList.DisplayMember = "Key";
            this.cboAnswerList.ValueMember = "Value";
            //binding an empby list 
            this.cboAnswerList.DataSource = m_oAvailableAnswers; //Load up an empty binding list
        }

        /// <summary>
        /// Must be called before the lookup option is chosen or custom functions are reloaded.
        /// </summary>
        public void Initialize(IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        /// <summary>
        /// Returns the bound list itself, so adding or removing items here changes cboAnswerList
        /// directly.
        /// </summary>
        public BindingList<KeyValuePair<string, string>> AvailableAnswers
        {
            get { return m_oAvailableAnswers; }
        }

        /// <summary>
        /// Selects the first answer whose Value equals the name; if none matches, the current
        /// selection is left unchanged.
        /// </summary>
        public void SetSelectedAnswerByBackendName(string AnswerBackendName)
        {
            foreach (KeyValuePair<string, string> _KVItem in m_oAvailableAnswers)
            {
                if (_KVItem.Value == AnswerBackendName)
                {
                    cboAnswerList.SelectedItem = _KVItem;
                    break;
                }
            }
        }


        private bool m_bShowFreeAnswers;
        /// <summary>
        /// Enables this control to display either the free answers of the combobox of valid ones
        /// </summary>
        [DefaultValue(false)]
        public bool ShowFreeAnswer
        {
            get { return m_bShowFreeAnswers; }
            set
            {
                // Panel visibility is recomputed only when the value actually changes.
                if (m_bShowFreeAnswers != value)
                {
                    m_bShowFreeAnswers = value;
                    OnShowFreeAnswersStateChanged();
                }
                else
                {
                    // Assigning the current value again only clears the text box, e.g. setting
                    // true twice empties whatever the user typed.
                    this.tbxAnswerValue.Text = string.Empty;
                }
            }
        }

        public event EventHandler ShowFreeAnswersStateChanged;

        protected virtual void OnShowFreeAnswersStateChanged()
        {
            // The free text panel shows only for free answers in standard mode and the list only
            // for non-free answers in standard mode; with another radio checked, neither shows.
            pnlAnswerValue.Visible = ShowFreeAnswer && radStandardAnswerSetting.Checked;
            pnlAnswerList.Visible = !ShowFreeAnswer && radStandardAnswerSetting.Checked;
            // Switching to the free text box starts it empty.
            if (pnlAnswerValue.Visible == true)
            {
                this.tbxAnswerValue.Text = string.Empty;
            }
            if (ShowFreeAnswersStateChanged != null)
            {
                ShowFreeAnswersStateChanged(this, new EventArgs());
            }
        }

        private void LoadTableLookups()
        {
            List<KeyValuePair<string, string>> _lTableLookups = null;

            // Display property override rules get their tables from the
            // AnswerDisplayPropertyOverrides use type, all other rules from QuestionAnswerSetting;
            // SourceRuleDef must already be set.
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
            {
                _lTableLookups = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.AnswerDisplayPropertyOverrides);
            }
            else
            {
                _lTableLookups = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.QuestionAnswerSetting);
            }

            cboLookupTable.DataSource = new BindingList<KeyValuePair<string, string>>(_lTableLookups);
            m_LookupTablesLoaded = true;
        }

        #endregion

        #region Base Control Members

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // Errors accumulate instead of returning at the first one, so several messages can be
            // reported together.
            bool _bResult = true;

            //Verify a setting type has been checked
            if (!this.radStandardAnswerSetting.Checked && !this.radTableLookup.Checked && !this.radCustom.Checked)
            {
                ValidationErrors.AddMessage(Strings.SettingOptionsNotSelected);
                _bResult = false;
            }

            //Verify lookup is defined if relevant
            if (this.radTableLookup.Checked)
            {
                // SelectedValue is null when no table is chosen, as with the empty placeholder
                // list.
                if (cboLookupTable.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.LookupTableNotSelected);
                    _bResult = false;
                }
            }

            if (this.radStandardAnswerSetting.Checked)
            {
                // With free answers shown the combo is not used, so no selection is required.
                if (!this.ShowFreeAnswer
                    && cboAnswerList.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.AnswerNotSelected);
                    _bResult = false;
                }

                float _fResult;
                // For sliding questions the text box must parse as a float in the current culture,
                // e.g. "2.5" passes and "abc" fails; this runs even when the answer list, not the
                // text box, is shown, and it needs TargetQuestion to be set.
                if (SourceRuleDef.ActionInformation.TargetQuestion.QuestionConditionType == QuestionConditionTypes.Sliding
                    && !float.TryParse(this.tbxAnswerValue.Text, out _fResult))
                {
                    ValidationErrors.AddMessage(Strings.ExpectsNumeric);
                    _bResult = false;
                }
            }

            //Verify custom function exists if relevant
            if (this.radCustom.Checked)
            {
                if (this.cboCustom.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.CustomFunctionNotSelected);
                    _bResult = false;
                }
            }

            return _bResult;
        }


        /// <summary>
        /// True only for the custom function option; ShowTargetOptions is its negation.
        /// </summary>
        public bool CustomFilter
        {
            get
            {
                return this.radCustom.Checked;
            }
        }

        public bool ShowTargetOptions
        {
            get
            {
                return !this.CustomFilter;
            }
        }

        public bool LookupFilter
        {
            get
            {
                return this.radTableLookup.Checked;
            }
        }

        /// <summary>
        /// Set by LoadRuleDetails; LoadTableLookups and ReloadCustomFunctions read its RuleType.
        /// </summary>
        public RuleDefinition SourceRuleDef { get; set; }

        public void UpdateLabel(string text)
        {
            // For example "Value" becomes "Value:".
            this.lblAnswerValue.Text = string.Format("{0}:", text);
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            // Stored first because ReloadCustomFunctions, and the table load triggered by checking
            // radTableLookup below, both read it.
            this.SourceRuleDef = SourceRuleDef;

            bool _bResult = true;
            // Only AnswerValues and CustomAction map to a radio; any other action adds a load
            // error and leaves the radios as they were, but loading goes on.
            switch (SourceRuleDef.ActionInformation.Action)
            {
                case SRActions.AnswerValues:
                    radStandardAnswerSetting.Checked = true;
                    break;
                case SRActions.CustomAction:
                    radCustom.Checked = true;
                    break;
                default:
                    _bResult = false;
                    LoadErrors.AddMessage(Strings.RulesActionUnknown);
                    break;
            }

            // Refilled before a saved custom function ID is selected, since SelectedValue can only
            // pick an item already in the list.
            ReloadCustomFunctions();

            // A saved lookup table overrides the action switch: checking the radio runs
            // OnValueLookupOptionChanged, which loads the tables on first use, so the ID can be
            // selected next. The ID is set as a string because the lookup combo's values are
            // strings.
            if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0 && SourceRuleDef.ActionInformation.RuleLookup != null)
            {
                radTableLookup.Checked = true;
                this.cboLookupTable.SelectedValue = SourceRuleDef.ActionInformation.RuleLookupTableID.ToString();
            }
            else if (SourceRuleDef.ActionInformation.CustomActionFunctionID > 0 && SourceRuleDef.ActionInformation.CustomAction != null)
            {
                // The custom radio is checked only by the action switch above; this picks the
                // function by its integer ID.
                this.cboCustom.SelectedValue = SourceRuleDef.ActionInformation.CustomActionFunctionID;
            }
            else if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                // Display property override rules keep their value in TargetPropertyValue rather
                // than on the question.
                if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
                {
                    this.tbxAnswerValue.Text = SourceRuleDef.ActionInformation.TargetPropertyValue;
                }
                else
                {
                    // SingleSelect picks by backend name, so AvailableAnswers must already be
                    // filled; sliding and free-form put the stored value in the text box; other
                    // types leave the controls unchanged.
                    switch (SourceRuleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                    {
                        case QuestionConditionTypes.SingleSelect:
                            this.SetSelectedAnswer(SourceRuleDef.ActionInformation.TargetQuestion.AnswerName);
                            break;
                        case QuestionConditionTypes.Sliding:
                        case QuestionConditionTypes.FreeForm:
                            this.tbxAnswerValue.Text = SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                            break;
                    }
                }
            }
            
            return _bResult;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool _bResult = true;

            //Now set up the action
            SourceRuleDef.ActionInformation.Action = SRActions.AnswerValues;
            // Everything is first reset to a plain answer action with no lookup or custom
            // function, so only the branch chosen below sets these fields.
            SourceRuleDef.ActionInformation.RuleLookupTableID = 0;
            SourceRuleDef.ActionInformation.RuleLookup = null;
            SourceRuleDef.ActionInformation.CustomActionFunctionID = 0;
            SourceRuleDef.ActionInformation.CustomAction = null;

            SourceRuleDef.ActionInformation.TargetPropertyValue = null;

            // Outside standard mode the question's answer fields are emptied so a leftover answer
            // is not saved alongside a lookup or custom action.
            if (SourceRuleDef.ActionInformation.TargetQuestion != null && !this.radStandardAnswerSetting.Checked)
            {
                SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = string.Empty;
                SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = string.Empty;
            }

            // Visible is false while the parent panel is hidden, so this follows the chosen radio;
            // the string ID is parsed to int, e.g. "12" becomes 12.
            if (this.cboLookupTable.Visible && this.cboLookupTable.SelectedValue.ToString() != string.Empty)
            {
                SourceRuleDef.ActionInformation.RuleLookupTableID = int.Parse(this.cboLookupTable.SelectedValue.ToString());
                SourceRuleDef.ActionInformation.RuleLookup = new RuleLookup();
                SourceRuleDef.ActionInformation.RuleLookup.ID = SourceRuleDef.ActionInformation.RuleLookupTableID;
                // The lookup name is the display key of the selected pair.
                SourceRuleDef.ActionInformation.RuleLookup.Name = ((KeyValuePair<string, string>)this.cboLookupTable.SelectedItem).Key;
                // Applies only to grille display property override rules and requires
                // TargetQuestion to be set.
                if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideGrilleRule(SourceRuleDef.RuleType))
                {
                    SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = "-1";
                }
            }
            else if (this.cboCustom.Visible && (int)this.cboCustom.SelectedValue > 0)
            {
                // A custom action carries no target question, so it is removed from the rule.
                SourceRuleDef.ActionInformation.TargetQuestion = null;
                    
                SourceRuleDef.ActionInformation.Action = SRActions.CustomAction;
                SourceRuleDef.ActionInformation.CustomActionFunctionID = (int)this.cboCustom.SelectedValue;
                KeyValuePair<string, int> _kvCustomAction = (KeyValuePair<string, int>)cboCustom.SelectedItem;

                // The function type matches the one ReloadCustomFunctions used to fill the list
                // for this rule type.
                if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
                {
                    SourceRuleDef.ActionInformation.CustomAction = new CustomFunction(SourceRuleDef.ActionInformation.CustomActionFunctionID, _kvCustomAction.Key, CustomFunctionTypes.DisplayProperty);
                }
                else
                {
                    SourceRuleDef.ActionInformation.CustomAction = new CustomFunction(SourceRuleDef.ActionInformation.CustomActionFunctionID, _kvCustomAction.Key, CustomFunctionTypes.AnswerGrilleIndicator);
                }
            }
            else
            {
                // Standard answer branch: override rules save the text box as the property value,
                // others save by question type.
                if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
                {
                    SourceRuleDef.ActionInformation.TargetPropertyValue = this.tbxAnswerValue.Text;
                }
                else
                {
                    switch (SourceRuleDef.ActionInformation.TargetQuestion.QuestionConditionType)
                    {
                        case QuestionConditionTypes.SingleSelect:
                            // With no selection the answer name becomes an empty string rather
                            // than null.
                            if (this.cboAnswerList.SelectedValue != null && this.cboAnswerList.SelectedValue.ToString().Length > 0)
                            {
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = this.cboAnswerList.SelectedValue.ToString();
                            }
                            else
                            {
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = string.Empty;
                            }
                            break;
                        case QuestionConditionTypes.FreeForm:
                        case QuestionConditionTypes.Sliding:
                            // An empty text box stores an empty string.
                            if (this.tbxAnswerValue.Text.Length > 0)
                            {
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = this.tbxAnswerValue.Text;
                            }
                            else
                            {
                                SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = string.Empty;
                            }
                            break;
                    }
                }
            }

            return _bResult;
        }

        /// <summary>
        /// Same search as SetSelectedAnswerByBackendName; LoadRuleDetails uses this one.
        /// </summary>
        public void SetSelectedAnswer(string AnswerBackendName)
        {
            foreach (KeyValuePair<string, string> _KVItem in m_oAvailableAnswers)
            {
                if (_KVItem.Value == AnswerBackendName)
                {
                    cboAnswerList.SelectedItem = _KVItem;
                    break;
                }
            }
        }

        /// <summary>
        /// Raised each time the option is re-evaluated, including once during construction when no
        /// handler can yet be attached.
        /// </summary>
        public event EventHandler SettingTypeChanged;

        /// <summary>
        /// Each radio's CheckedChanged calls this, and switching radios raises CheckedChanged on
        /// both the old and new button, so it runs, and raises SettingTypeChanged, twice per
        /// switch.
        /// </summary>
        protected virtual void OnValueLookupOptionChanged()
        {
            //First adjust the selection between combo and free field
            pnlAnswerValue.Visible = ShowFreeAnswer && radStandardAnswerSetting.Checked;
            pnlAnswerList.Visible = !ShowFreeAnswer && radStandardAnswerSetting.Checked;
            this.pnlLookupTable.Visible = radTableLookup.Checked;
            this.pnlCustom.Visible = radCustom.Checked;

            //If table lookup selected and list not loaded, do now
            if (radTableLookup.Checked && !m_LookupTablesLoaded)
            {
                // Wait cursor covers the data access call on first use.
                this.Cursor = Cursors.WaitCursor;
                //load up lookup tables if not done yet
                LoadTableLookups();
                this.Cursor = Cursors.Default;
            }

            if (SettingTypeChanged != null)
            {
                SettingTypeChanged(this, new EventArgs());
            }
        }

        #endregion

        #region Events

        private void radStandardAnswerSetting_CheckedChanged(object sender, EventArgs e)
        {
            this.OnValueLookupOptionChanged();
        }

        private void radTableLookup_CheckedChanged(object sender, EventArgs e)
        {
            this.OnValueLookupOptionChanged();
        }

        private void radCustom_CheckedChanged(object sender, EventArgs e)
        {
            this.OnValueLookupOptionChanged();
        }

        public override void ReloadCustomFunctions()
        {            
            // Remembers the current ID, -1 meaning none, because clearing the bound list loses the
            // combo's selection.
            int _iSelectedValue = -1;
            if (this.cboCustom.SelectedValue != null)
            {
                _iSelectedValue = (int)this.cboCustom.SelectedValue;
            }
            this.m_oAvailableCustomFunctions.Clear();

            CustomFunctionTypes _Types;
            // Same rule type test as LoadTableLookups chooses which kind of custom function is
            // listed.
            if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(SourceRuleDef.RuleType))
            {
                _Types = CustomFunctionTypes.DisplayProperty;
            }
            else
            {
                _Types = CustomFunctionTypes.AnswerGrilleIndicator;
            }

            foreach (var _NameValue in _dataAccess.GetCustomFunctions(_Types, 0))
            {
                this.m_oAvailableCustomFunctions.Add(_NameValue);

                // Re-selects the remembered ID if it is returned again; only positive IDs count,
                // e.g. with 7 selected and 3, 7, 9 returned, item 7 is chosen again, while if 7 is
                // gone no reselection happens.
                if (_iSelectedValue > 0 && _NameValue.Value == _iSelectedValue)
                {
                    cboCustom.SelectedItem = _NameValue;
                }
            }
        }


        #endregion
    }
}
