/*
 * Edits the action part of a limitation rule: soft or hard stop, a display message, a preview
 * flag, and an optional custom action function or lookup table. The constructor binds empty lists
 * to both combo boxes. Initialize supplies the data access object, which ReloadCustomFunctions and
 * the lazy lookup load both use, so it must be called before either runs. LoadRuleDetails copies a
 * rule into the controls, AreRuleDetailsValid checks the entries, and SaveDetailsToRule writes
 * them back. The two checkbox handlers keep custom action and lookup from being checked together,
 * and the lookup tables are fetched only the first time lookup is checked.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.Data;
using WeltaRia;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class LimitationActionControl : BaseControl
    {
        #region Private data members

        /// <summary>
        /// Set once LoadTableLookups has run, so later lookup checks skip the data access call.
        /// </summary>
        private bool bLookupTablesLoaded;
        /// <summary>
        /// Stays null until Initialize is called.
        /// </summary>
        private WeltaRiaEditor.Data.IEditorDataAccess _dataAccess;
        /// <summary>
        /// Filled by LoadTableLookups, then made cboLookup's DataSource in place of the
        /// constructor's empty list.
        /// </summary>
        private BindingList<KeyValuePair<string, string>> oAvailableLookups = new BindingList<KeyValuePair<string, string>>();

        #endregion

        #region Constructors

        public LimitationActionControl()
        {
            // InitializeComponent must run first because the lines below configure the combo boxes
            // it creates.
            this.InitializeComponent();

            this.cboCustomFunction.DisplayMember = "Key";
            this.cboCustomFunction.ValueMember = "Value";
            // Display text is the Key and the value is the function ID; ReloadCustomFunctions and
            // LoadRuleDetails cast items back to this pair type.
            this.cboCustomFunction.DataSource = new BindingList<KeyValuePair<string, int>>();

            this.cboLookup.DisplayMember = "Key";
            this.cboLookup.ValueMember = "Value";
            // Value holds the lookup table ID as a string, which is why LoadRuleDetails converts
            // the ID to text and SaveDetailsToRule parses it back.
            this.cboLookup.DataSource = new BindingList<KeyValuePair<string, string>>();

            // Initialize what's enabled in the form
            this.OnValueLookupOptionChanged();
        }

        #endregion

        #region UI Initialization

        /// <summary>
        /// Must be called before ReloadCustomFunctions or before lookup is checked, since both read
        /// _dataAccess.
        /// </summary>
        public void Initialize(WeltaRiaEditor.Data.IEditorDataAccess dataAccess)
        {
            this._dataAccess = dataAccess;
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Read by validation, saving and both checkbox handlers to decide whether the lookup path
        /// is in use.
        /// </summary>
        public bool Lookup
        {
            get
            {
                return this.chkLookup.Checked;
            }
        }


        /// <summary>
        /// Returns the lookup tables available for selection.
        /// </summary>
        public BindingList<KeyValuePair<string, string>> AvailableLookups
        {
            get
            {
                return this.oAvailableLookups;
            }
        }

        #endregion

        #region Supporting properties

        /// <summary>
        /// Setting this back to false makes the next lookup check call LoadTableLookups again,
        /// which appends to AvailableLookups without clearing it.
        /// </summary>
        public bool LookupTablesLoaded
        {
            get
            {
                return this.bLookupTablesLoaded;
            }
            set
            {
                if (this.bLookupTablesLoaded != value)
                {
                    this.bLookupTablesLoaded = value;
                }
            }
        }
        #endregion

        #region Base Control Methods
        public override RuleDetailControlTypes Type
        {
            get
            {
                return RuleDetailControlTypes.Action;
            }
        }

        /// <summary>
        /// Remembers the selected function ID, refills the bound list from the data access, and
        /// reselects the pair with the same ID. For example, with ID 7 selected, the reloaded pair
        /// whose Value is 7 becomes selected again; with nothing selected, the selection is cleared
        /// at the end.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            int iSelectedValue = -1;

            if (this.cboCustomFunction.SelectedValue != null)
            {
                iSelectedValue = (int)this.cboCustomFunction.SelectedValue;
            }

            BindingList<KeyValuePair<string, int>> oList = (BindingList<KeyValuePair<string, int>>)this.cboCustomFunction.DataSource;
            // Clearing the list instance already bound as DataSource lets the combo box refresh
            // through BindingList notifications.
            oList.Clear();

            foreach (KeyValuePair<string, int> kvPair in this._dataAccess.GetCustomFunctions(CustomFunctionTypes.LimitationRuleUICombo, 0))
            {
                oList.Add(kvPair );

                if (iSelectedValue > 0)
                {
                    if (kvPair.Value == iSelectedValue)
                    {
                        this.cboCustomFunction.SelectedItem = kvPair;
                    }
                }
            }

            if (iSelectedValue < 0)
            {
                this.cboCustomFunction.SelectedItem = null;
            }
        }

        /// <summary>
        /// Every check runs even after a failure, so all errors are collected together. Exactly one
        /// of a display message or a lookup must be used. For example, an empty message with lookup
        /// unchecked adds NeedToAddDisplayMessage, and the message "Stop" with lookup checked adds
        /// CannotHaveADisplayMessageAndLookup.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bIsValid = true;           
            
            // Whitespace-only text counts as a message here and in the next check.
            if (string.IsNullOrEmpty(this.txtDisplayMessage.Text)  && !Lookup)
            {
                ValidationErrors.AddMessage(Strings.NeedToAddDisplayMessage);
                bIsValid = false;
            }

            if (this.txtDisplayMessage.Text.Length > 0 && Lookup)
            {
                ValidationErrors.AddMessage(Strings.CannotHaveADisplayMessageAndLookup);
                bIsValid = false;
            }                                              

            if (this.chbxCustomAction.Checked)
            {
                if (this.cboCustomFunction.SelectedValue == null)
                {
                    ValidationErrors.AddMessage(Strings.SelectCustomActionFromDropDown);
                    bIsValid = false;
                }
            }            

            return bIsValid;
        }

        /// <summary>
        /// Works only on limitation rule types; any other type adds an error and leaves the
        /// controls unchanged.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bIsLoaded = true;

            if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef.RuleType))
            {
                LimitationRuleAction ruleAction = SourceRuleDef.ActionInformation as LimitationRuleAction;

                //Custom Function
                if (ruleAction.CustomActionFunctionID != 0)
                {
                    // Checking the box fires chbxCustomAction_CheckedChanged, which enables the
                    // combo box and unchecks lookup.
                    this.chbxCustomAction.Checked = true;
                    int customFunctionID = ruleAction.CustomActionFunctionID;
                    bool customFunctionFound = false;
                    // The items must already be loaded by ReloadCustomFunctions; otherwise no ID
                    // matches and a load error is added.
                    foreach (KeyValuePair<string, int> pair in this.cboCustomFunction.Items)
                    {
                        if (pair.Value == customFunctionID)
                        {
                            this.cboCustomFunction.SelectedItem = pair;
                            customFunctionFound = true;
                            break;
                        }
                    }

                    if (!customFunctionFound)
                    {
                        bIsLoaded = false;
                        LoadErrors.AddMessage(Strings.RuleCustomActionFunctionNotExist);
                    }
                }
                else
                {
                    // If the box was already unchecked, CheckedChanged does not fire, so the
                    // following lines set the disabled, empty state directly.
                    this.chbxCustomAction.Checked = false;
                    this.cboCustomFunction.SelectedItem = null;
                    this.cboCustomFunction.Enabled = false;
                }

                // Lookup
                if (SourceRuleDef.ActionInformation.RuleLookupTableID > 0 && SourceRuleDef.ActionInformation.RuleLookup != null)
                {
                    // Checking lookup fires chkLookup_CheckedChanged, which unchecks custom action
                    // and loads the tables if needed. Because this runs after the custom function
                    // step, a rule that has both ends up showing only the lookup.
                    this.chkLookup.Checked = true;
                    // The ID is matched as text, e.g. 12 becomes "12".
                    this.cboLookup.SelectedValue = SourceRuleDef.ActionInformation.RuleLookupTableID.ToString();
                }

                //Set the stop type
                if (ruleAction.LimitationLevel == LimitationLevels.Soft)
                {
                    // Any level other than Soft is shown as a hard stop.
                    this.rbutSoftStop.Checked = true;
                }
                else
                {
                    this.rbutHardStop.Checked = true;
                }

                if (!String.IsNullOrEmpty(ruleAction.DisplayMessage))
                {
                    // An empty message leaves whatever text the box already holds.
                    this.txtDisplayMessage.Text = ruleAction.DisplayMessage;
                }

                this.chkMinMaxPred.Checked = ruleAction.DisplayInLimitationPreview;
            }
            else
            {
                bIsLoaded = false;
                LoadErrors.AddMessage(Strings.RuleTypeDoesnotMatchLimitationActionControlExpects);
            }


            return bIsLoaded;
        }

        /// <summary>
        /// Writes the stop type, message and preview flag, then the custom function and lookup
        /// fields. It relies on AreRuleDetailsValid having ensured a custom function is selected
        /// when its box is checked, because SelectedItem is unboxed directly.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bIsSaved = true;

            if (LimitationRuleHelper.IsLimitationRule(SourceRuleDef.RuleType))
            {
                LimitationRuleAction ruleAction = SourceRuleDef.ActionInformation as LimitationRuleAction;

                // Set the stop type
                if (this.rbutSoftStop.Checked)
                {
                    ruleAction.LimitationLevel = LimitationLevels.Soft;
                }
                else
                {
                    ruleAction.LimitationLevel = LimitationLevels.Hard;
                }
                
                // Saved even when empty, which is the expected state when a lookup is used.
                ruleAction.DisplayMessage = this.txtDisplayMessage.Text;
                ruleAction.DisplayInLimitationPreview = this.chkMinMaxPred.Checked;

                // Custom Function
                if (this.chbxCustomAction.Checked)
                {
                    KeyValuePair<string, int> oKVPair = (KeyValuePair<string, int>)this.cboCustomFunction.SelectedItem;
                    ruleAction.CustomActionFunctionID = oKVPair.Value;
                    // The CustomFunction object is rebuilt from the selected pair's ID and display
                    // text.
                    ruleAction.CustomAction = new CustomFunction(ruleAction.CustomActionFunctionID, oKVPair.Key, CustomFunctionTypes.LimitationRuleUICombo);
                }
                else
                {
                    ruleAction.CustomActionFunctionID = 0;
                    ruleAction.CustomAction = null;
                }

                // Lookup
                if (this.Lookup)
                {
                    // If lookup is checked but nothing is selected, the rule's existing lookup
                    // fields are left unchanged.
                    if (this.cboLookup.SelectedValue != null && this.cboLookup.SelectedValue.ToString() != string.Empty)
                    {
                        // Parses the text value back to a number, e.g. "12" gives 12, then builds
                        // a RuleLookup using that ID and the selected display name.
                        SourceRuleDef.ActionInformation.RuleLookupTableID = Int32.Parse(this.cboLookup.SelectedValue.ToString());
                        SourceRuleDef.ActionInformation.RuleLookup = new RuleLookup();
                        SourceRuleDef.ActionInformation.RuleLookup.ID = SourceRuleDef.ActionInformation.RuleLookupTableID;
                        SourceRuleDef.ActionInformation.RuleLookup.Name = ((KeyValuePair<string, string>)this.cboLookup.SelectedItem).Key;
                    }
                }
                else
                {
                    SourceRuleDef.ActionInformation.RuleLookupTableID = 0;
                    SourceRuleDef.ActionInformation.RuleLookup = null;
                }

            }
            else
            {
                bIsSaved = false;
                SaveErrors.AddMessage(Strings.RuleTypeDoesnotMatchLimitationActionControlExpects);
            }

            return bIsSaved;
        }
        #endregion

        #region Value/Lookup methods

        /// <summary>
        /// Enables the lookup combo to match the checkbox and fetches the tables only on the first
        /// check, showing a wait cursor during the call.
        /// </summary>
        protected virtual void OnValueLookupOptionChanged()
        {
            this.cboLookup.Enabled = this.Lookup;

            if (this.Lookup && !this.LookupTablesLoaded)
            {
                this.Cursor = Cursors.WaitCursor;
                this.LoadTableLookups();
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// This method loads the lookup tables into the available cboLookup combo box
        /// </summary>
        private void LoadTableLookups()
        {
            // Holds the current selection so the matching table can be reselected while the list
            // is appended.
            string oCurrentSelectedLookup = null;

            if (this.cboLookup.SelectedValue != null)
            {
                oCurrentSelectedLookup = (string)this.cboLookup.SelectedValue;
            }

            foreach (KeyValuePair<string, string> oKVPair in this._dataAccess.GetRuleLookupTables(RuleLookupUseTypes.Limitations))
            {
                this.AvailableLookups.Add(oKVPair);

                if (oCurrentSelectedLookup != null)
                {
                    if (oKVPair.Value == oCurrentSelectedLookup)
                    {
                        this.cboLookup.SelectedItem = oKVPair;
                    }
                }
            }

            // Set before the DataSource swap so the tables are not fetched again on later checks.
            this.LookupTablesLoaded = true;

            this.cboLookup.DataSource = this.AvailableLookups;
        }
        #endregion

        /// <summary>
        /// Checking custom action unchecks lookup, keeping the two options exclusive; unchecking it
        /// disables the combo box and clears its selection.
        /// </summary>
        private void chbxCustomAction_CheckedChanged(object sender, EventArgs e)
        {
            if (this.chbxCustomAction.Checked)
            {
                this.cboCustomFunction.Enabled = true;
                this.chkLookup.Checked = false;
            }
            else
            {
                this.cboCustomFunction.Enabled = false;
                this.cboCustomFunction.SelectedItem = null;
            }
        }

        /// <summary>
        /// Checking lookup unchecks custom action and then enables and loads the lookup combo;
        /// unchecking it disables the combo box and clears its selection.
        /// </summary>
        private void chkLookup_CheckedChanged(object sender, EventArgs e)
        {
            if (this.Lookup)
            {
                this.chbxCustomAction.Checked = false;
                this.OnValueLookupOptionChanged();
            }
            else
            {
                this.cboLookup.Enabled = false;
                this.cboLookup.SelectedItem = null;
            }
        }
    }
}
