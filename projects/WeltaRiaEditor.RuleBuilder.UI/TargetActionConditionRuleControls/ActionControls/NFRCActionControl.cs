/*
 * Edits the action part of a rule that targets an NFRC field. The action can set a value, append a
 * value or be not applied, and a set value comes either from a lookup table or from a standard
 * answer, typed or picked from a list. The caller passes the data access to Initialize and the
 * field type and its answer options to OnNFRCFieldChange, then calls LoadRuleDetails to show a
 * rule and SaveDetailsToRule to write the choices back. UpdateFieldUI alone decides which value
 * control is visible and keeps the two radio groups consistent. The radio handlers route to it
 * unless m_ProgrammaticallySettingUI marks the change as made by code.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Security.Permissions;

using TormeVex;
using WeltaRiaEditor.Data;
using System.ComponentModel;
using System.Globalization;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public class NFRCActionControl : BaseControl
    {
        /// <summary>
        /// Set by LoadTableLookups; UpdateFieldUI checks it so the lookup tables are fetched at
        /// most once for each instance of the control.
        /// </summary>
        private bool m_LookupTablesLoaded;
        /// <summary>
        /// True while code rather than the user is changing controls; the radio handlers skip
        /// UpdateFieldUI while it is set, and UpdateFieldUI saves and restores it so an outer
        /// caller's value survives.
        /// </summary>
        private bool m_ProgrammaticallySettingUI;
        /// <summary>
        /// Data source of the answer combo; OnNFRCFieldChange replaces it, and SetSelectedAnswer
        /// searches it to find the item to select.
        /// </summary>
        private BindingList<NFRCConfigurationValue> m_oAvailableAnswers;

        /// <summary>
        /// Holds the enum's default value until OnNFRCFieldChange sets it; it decides between
        /// dropdown and text box and how SaveDetailsToRule validates and formats the value.
        /// </summary>
        private CommonLibrary.NFRCFields CurrentFieldType;
        /// <summary>
        /// Null until Initialize runs; LoadTableLookups and SaveDetailsToRule both use it, so
        /// Initialize must come before either.
        /// </summary>
        private WeltaRiaEditor.Data.IEditorDataAccess _dataAccess;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel pnlStandardFilterFunctions;
        private System.Windows.Forms.Panel pnlCustomFilterFunctions;
        private System.Windows.Forms.GroupBox gbxValue;
        private System.Windows.Forms.ComboBox cboLookupTable;
        private System.Windows.Forms.Label lblAnswer;
        private System.Windows.Forms.TextBox txtAnswerValue;
        private System.Windows.Forms.ComboBox cboAnswerList;
        private System.Windows.Forms.Panel pnlValueOptions;
        private System.Windows.Forms.RadioButton radTableLookup;
        private System.Windows.Forms.RadioButton radStandardAnswerSetting;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rbNotApplied;
        private System.Windows.Forms.RadioButton rbAppend;
        private System.Windows.Forms.RadioButton rbSet;

        /// <summary>
        /// Tells UpdateFieldUI which radio group the user changed, so it applies only that group's
        /// coupling rule; None applies neither rule.
        /// </summary>
        private enum OptionBeingChanged
        {
            None = 0,
            ValueModificationType = 1,
            ValueType = 2,
        }

        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        /// <summary>
        /// The flag is held for the whole setup, so the UpdateFieldUI call below runs without the
        /// coupling rules and only sets visibility.
        /// </summary>
        public NFRCActionControl()
        {
            InitializeComponent();

            m_ProgrammaticallySettingUI = true;

            // Items are name/ID pairs: the combo shows the table name (Key) and reports the ID
            // text (Value) as SelectedValue.
            this.cboLookupTable.DisplayMember = "Key";
            this.cboLookupTable.ValueMember = "Value";
            // the lookup is the only field that will always stay bound
            this.cboLookupTable.DataSource = new BindingList<KeyValuePair<string, string>>();

            // Shows each answer's Value and reports its ID; OnNFRCFieldChange later rebinds this
            // combo to a fresh list.
            this.cboAnswerList.DisplayMember = "Value";
            this.cboAnswerList.ValueMember = "ID";
            this.m_oAvailableAnswers = new BindingList<NFRCConfigurationValue>();
            this.cboAnswerList.DataSource = this.m_oAvailableAnswers;

            // initial settings
            this.rbNotApplied.Checked = true;
            // With Not applied checked, UpdateFieldUI hides the whole value panel.
            this.UpdateFieldUI(OptionBeingChanged.None);

            m_ProgrammaticallySettingUI = false;
        }

        public void Initialize(WeltaRiaEditor.Data.IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        /// <summary>
        /// Binding the combo to a new list drops any previous selection; visibility is refreshed
        /// afterwards because the choice between dropdown and text box depends on the new field
        /// type.
        /// </summary>
        public void OnNFRCFieldChange(NFRCFields FieldType, NFRCConfigurationValue[] values)
        {
            this.CurrentFieldType = FieldType;

            // if we were displaying an Answer List, but the new field does not have an Answer List, we need to clear the existing value in the
            // dropdown, because the text will be retained even though the selected value has been cleared.
            this.cboAnswerList.Text = "";

            this.m_oAvailableAnswers = new BindingList<NFRCConfigurationValue>(values);
            this.cboAnswerList.DataSource = this.m_oAvailableAnswers;

            this.UpdateFieldUI(OptionBeingChanged.None);
        }

        /// <summary>
        /// Remembers the selected table ID, refills the bound list in place in name order, then
        /// selects the entry with the same ID again so a reload keeps the user's choice.
        /// </summary>
        private void LoadTableLookups()
        {
            string szOldSelectedValue = null;
            if (this.cboLookupTable.SelectedValue != null)
            {
                szOldSelectedValue = (string)this.cboLookupTable.SelectedValue;
            }

            // Relies on the constructor's binding; refilling this same list object keeps the combo
            // bound to it.
            BindingList<KeyValuePair<string, string>> oLookups = (BindingList<KeyValuePair<string, string>>)this.cboLookupTable.DataSource;
            oLookups.Clear();

            // note: we do this because inserting the data one at a time into the binding list will cause a rebind and reset
            // of the selected index.
            oLookups.RaiseListChangedEvents = false;
            // Fetches through _dataAccess, so Initialize must already have been called.
            List<KeyValuePair<string, string>> tableLookups = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.Simple);

            // sort it first...
            tableLookups = tableLookups.OrderBy(x => x.Key).ToList();

            foreach (KeyValuePair<string, string> kv in tableLookups)
            {
                oLookups.Add(kv);
            }
            oLookups.RaiseListChangedEvents = true;
            // Tells the combo once, after the bulk add, that the whole list changed.
            oLookups.ResetBindings();

            // The match is by ID text only, so a table that was renamed since the last load is
            // still found.
            if (szOldSelectedValue != null)
            {
                KeyValuePair<string, string> oKV = tableLookups.Find(kv => kv.Value == szOldSelectedValue);
                this.cboLookupTable.SelectedItem = oKV;
            }

            this.m_LookupTablesLoaded = true;
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bValid = true;

            return bValid;
        }

        /// <summary>
        /// Checking the radios here fires their handlers, because the flag is not set, so
        /// UpdateFieldUI applies its coupling rules during the load. An unknown action adds an
        /// error and returns false, but the value part is still loaded.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bValid = true;

            // verify the action to make sure we're in the right place
            switch (SourceRuleDef.ActionInformation.Action)
            {
                case SRActions.SetAnswer:
                    {
                        rbSet.Checked = true;
                        break;
                    }
                case SRActions.AppendAnswer:
                    {
                        rbAppend.Checked = true;
                        break;
                    }
                case SRActions.NotApplicable:
                    {
                        rbNotApplied.Checked = true;
                        break;
                    }
                default:
                    {
                        bValid = false;
                        LoadErrors.AddMessage(Strings.RulesActionUnknown);
                        break;
                    }
            }

            // A lookup table takes precedence over a target question. Checking the table option,
            // if it changes, forces Set and loads the tables through UpdateFieldUI before
            // SelectedItem is assigned. The new pair selects an entry only when one in the list
            // has the same name and the same ID text.
            if ((SourceRuleDef.ActionInformation.RuleLookupTableID > 0) && (SourceRuleDef.ActionInformation.RuleLookup != null))
            {
                this.radTableLookup.Checked = true;
                KeyValuePair<string, string> kv = new KeyValuePair<string, string>(SourceRuleDef.ActionInformation.RuleLookup.Name, SourceRuleDef.ActionInformation.RuleLookup.ID.ToString());
                this.cboLookupTable.SelectedItem = kv;
            }
            else if (SourceRuleDef.ActionInformation.TargetQuestion != null)
            {
                switch (SourceRuleDef.ActionInformation.Action)
                {
                    case SRActions.SetAnswer:
                        {
                            // The question's GenericIntID is read as the field type, and the
                            // stored AnswerName is passed as the ID; SetSelectedAnswer treats a
                            // name equal to the value as having no ID.
                            this.SetSelectedAnswer((CommonLibrary.NFRCFields)SourceRuleDef.ActionInformation.TargetQuestion.GenericIntID, SourceRuleDef.ActionInformation.TargetQuestion.AnswerName, SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue);
                            break;
                        }
                    case SRActions.AppendAnswer:
                        {
                            // Append always uses free text, so only the text box is filled.
                            this.txtAnswerValue.Text = SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue;
                            break;
                        }
                }
            }

            return bValid;
        }

        /// <summary>
        /// Writes the action chosen on the radios first. For Set it validates the input and, on
        /// failure, adds one message and returns false with only Action changed. Otherwise it
        /// writes either the lookup table or the answer name and value.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bValid = true;

            bool bUseDynamic;
            // The returned flag decides below whether AnswerName gets a null or an ID, or a copy
            // of the value.
            bool bIsActive = _dataAccess.UseDynamicNFRCRatings(out bUseDynamic);

            NFRCFields eField = this.CurrentFieldType;

            // These two helpers decide whether the value comes from the dropdown or the text box
            // and whether it is formatted as a decimal.
            bool bUsesDropdown = NFRCConfigurationValue.NFRCFieldUsesDropdown(eField);
            bool bIsDecimalField = NFRCConfigurationValue.FieldIsDecimalField(eField);
            // The enum name is kept for the "Pane" prefix test further down.
            string szFieldType = eField.ToString();
            if (this.rbAppend.Checked)
            {
                SourceRuleDef.ActionInformation.Action = SRActions.AppendAnswer;
            }
            else if (this.rbSet.Checked)
            {
                SourceRuleDef.ActionInformation.Action = SRActions.SetAnswer;
                string errMsg = string.Empty;

                if (this.radStandardAnswerSetting.Checked)
                {
                    if (bUsesDropdown)
                    {
                        bValid = (this.cboAnswerList.SelectedValue != null);
                    }
                    else
                    {
                        bValid = true;
                        // A CPD number is checked against the data instead of being parsed.
                        if (eField != NFRCFields.CPDNumber)
                        {
                            int iTempInt;
                            // This range test relies on the enum's numeric order: only fields from
                            // HorizontalInterior to NFRCClass inclusive must parse as int, so "12"
                            // passes and "12.5" fails; other text fields accept any text.
                            if ((eField >= NFRCFields.HorizontalInterior && eField <= NFRCFields.NFRCClass) &&
                                 (!int.TryParse(this.txtAnswerValue.Text, out iTempInt))) // ints for others
                            {
                                bValid = false;
                                errMsg = "Only integer values are permitted.";
                            }
                        }
                        else if (this.rbSet.Checked
                            && !this._dataAccess.ValidateThatNFRCValueExists(NFRCFields.CPDNumber, 0, this.txtAnswerValue.Text))
                        {
                            bValid = false;
                            errMsg = "That CPD Number does not exist in the data.";
                        }
                    }
                }
                else if (this.radTableLookup.Checked)
                {
                    // A table lookup is valid only when a table is selected.
                    bValid = (this.cboLookupTable.SelectedValue != null);
                }

                // Falls back to a generic message when no specific one was set, e.g. a dropdown
                // field with nothing selected.
                if (!bValid)
                {
                    if (string.IsNullOrEmpty(errMsg))
                    {
                        errMsg = "The selected value is not in the list of available entries";
                    }
                    SaveErrors.AddMessage(errMsg);
                    return bValid;
                }
            }
            else if (this.rbNotApplied.Checked)
            {
                SourceRuleDef.ActionInformation.Action = SRActions.NotApplicable;
            }

            // UpdateFieldUI shows the lookup combo only for Set with table lookup, so its
            // visibility stands for that mode here.
            if (this.cboLookupTable.Visible && this.cboLookupTable.SelectedValue.ToString() != string.Empty)
            {
                // SelectedValue holds the table ID as text; it is parsed back to int and copied,
                // with the table name, into a new RuleLookup.
                SourceRuleDef.ActionInformation.RuleLookupTableID = int.Parse(this.cboLookupTable.SelectedValue.ToString());
                SourceRuleDef.ActionInformation.RuleLookup = new RuleLookup();
                SourceRuleDef.ActionInformation.RuleLookup.ID = SourceRuleDef.ActionInformation.RuleLookupTableID;
                SourceRuleDef.ActionInformation.RuleLookup.Name = ((KeyValuePair<string, string>)this.cboLookupTable.SelectedItem).Key;
            }
            else
            {
                // Clearing both values keeps LoadRuleDetails from taking the lookup branch when
                // the rule is loaded again.
                SourceRuleDef.ActionInformation.RuleLookupTableID = 0;
                SourceRuleDef.ActionInformation.RuleLookup = null;

                switch (SourceRuleDef.ActionInformation.Action)
                {
                    case SRActions.SetAnswer:
                        {
                            string szID;
                            string szValue;
                            if (bUsesDropdown)
                            {
                                // The validation above has already required a selection for Set
                                // with a dropdown field.
                                NFRCConfigurationValue oValue = (NFRCConfigurationValue)this.cboAnswerList.SelectedItem;

                                // SetSelectedAnswer looks for these same marker strings, so the
                                // two places must stay in step.
                                if (oValue.IsUnanswered)
                                {
                                    //Unanswered value
                                    szID = null;
                                    szValue = "###Unanswered###";
                                }
                                else if (oValue.IsNull)
                                {
                                    //NULL value
                                    szID = null;
                                    szValue = "###NULL###";
                                }
                                else if (eField == CommonLibrary.NFRCFields.CPDIdentifier)
                                {
                                    // The value is split at each '-' and only the first two parts
                                    // are used: "ABC-12" gives "ABC" and "12", and "ABC" gives
                                    // "ABC" and an empty string.
                                    string[] rgParams = oValue.Value.Split('-');
                                    string szMFG = rgParams[0];
                                    string szIA = rgParams.Length > 1 ? rgParams[1] : string.Empty;

                                    _dataAccess.GetCPDManufacturerIdentifierID(szMFG);

                                    _dataAccess.GetCPDIACodeID(szIA);

                                    szID = null;
                                    szValue = oValue.Value;
                                }
                                else
                                {
                                    if (bIsDecimalField)
                                    {
                                        szID = null;
                                        // Invariant culture makes the decimal separator always
                                        // '.', so 0.35 is saved as "0.35" whatever the user's
                                        // locale.
                                        szValue = oValue.DecimalValue.ToString(CultureInfo.InvariantCulture);
                                    }
                                    else if (szFieldType.StartsWith("Pane"))
                                    {
                                        // no ID for the pane fields, only the value
                                        szID = null;
                                        szValue = oValue.Value;
                                    }
                                    else
                                    {
                                        // Other dropdown fields store the item ID as AnswerName,
                                        // which SetSelectedAnswer matches first when it is
                                        // positive.
                                        szID = oValue.ID.ToString();
                                        szValue = oValue.Value;
                                    }
                                }
                            }
                            else
                            {
                                // noID if it doesn't use a dropdown
                                szID = null;
                                szValue = this.txtAnswerValue.Text;
                            }
                            if (!bIsActive)
                            {
                                // If the NFRC ratings aren't currently active, the value is also saved as the AnswerName.
                                szID = szValue;
                            }
                            // A null AnswerName, or one equal to the value, makes
                            // SetSelectedAnswer match by value text when the rule is loaded again.
                            SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = szID;
                            SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = szValue;
                            break;
                        }
                    case SRActions.AppendAnswer:
                        {
                            string szAppendValue = this.txtAnswerValue.Text;
                            // Same rule as for Set: AnswerName is null while the ratings are
                            // active and a copy of the text otherwise.
                            SourceRuleDef.ActionInformation.TargetQuestion.AnswerName = bIsActive ? null : szAppendValue;
                            SourceRuleDef.ActionInformation.TargetQuestion.AnswerValue = szAppendValue;
                            break;
                        }
                }
            }
                        
            return bValid;
        }
        
        /// <summary>
        /// For dropdown fields it selects the matching item from m_oAvailableAnswers and leaves the
        /// selection as it is when nothing matches. An ID equal to the value is cleared, and an ID
        /// that does not parse counts as 0; either way the match falls back to the value text.
        /// Other fields just put the value in the text box.
        /// </summary>
        public void SetSelectedAnswer(NFRCFields FieldType, string ID, string Value)
        {
            if (NFRCConfigurationValue.NFRCFieldUsesDropdown(FieldType))
            {
                int iID = 0;

                if (string.Equals(ID, Value))
                {
                    ID = string.Empty;
                }
                else
                {
                    int.TryParse(ID, out iID);
                }

                // need to find the value in the list and set the select if it's there.
                NFRCConfigurationValue oFoundItem = null;
                // The first matching item wins. The two marker values match their special items
                // before any ID or text comparison is made.
                foreach (NFRCConfigurationValue oValue in this.m_oAvailableAnswers)
                {
                    if (oValue.IsUnanswered && Value.Equals("###Unanswered###"))
                    {
                        oFoundItem = oValue;
                        break;
                    }
                    else if (oValue.IsNull && Value.Equals("###NULL###"))
                    {
                        oFoundItem = oValue;
                        break;
                    }
                    else if (iID > 0)
                    {
                        if (oValue.ID == iID)
                        {
                            oFoundItem = oValue;
                            break;
                        }
                    }
                    else
                    {
                        if (string.Equals(oValue.Value, Value))
                        {
                            oFoundItem = oValue;
                            break;
                        }
                    }
                }

                if (oFoundItem != null)
                {
                    this.cboAnswerList.SelectedItem = oFoundItem;
                }
            }
            else
            {
                this.txtAnswerValue.Text = Value;
            }
        }

        /// <summary>
        /// Serves both value-type radios; CheckedChanged fires for the radio that loses the check
        /// and for the one that gains it, so UpdateFieldUI can run twice per click and works from
        /// the current state each time.
        /// </summary>
        private void radValueType_CheckedChanged(object sender, EventArgs e)
        {
            if (!this.m_ProgrammaticallySettingUI)
            {
                this.UpdateFieldUI(OptionBeingChanged.ValueType);
            }
        }

        /// <summary>
        /// Serves all three action radios, with the same double firing per click as the handler
        /// above.
        /// </summary>
        private void rbValueModificationType_CheckedChanged(object sender, EventArgs e)
        {
            if (!this.m_ProgrammaticallySettingUI)
            {
                this.UpdateFieldUI(OptionBeingChanged.ValueModificationType);
            }
        }

        /// <summary>
        /// First applies one coupling rule: choosing Append forces the standard answer, and
        /// choosing a table lookup forces Set. The flag is set so the radio changes made here do
        /// not come back in through the handlers. Then it picks one value control: none for Not
        /// applied, the text box for Append, the lookup combo for Set with a table lookup, or a
        /// dropdown or text box by field type.
        /// </summary>
        private void UpdateFieldUI(OptionBeingChanged ChangeOption)
        {
            // When entered with the flag already set, as from the constructor, the coupling rules
            // are skipped and the flag is restored unchanged at the end.
            bool bEntryState = m_ProgrammaticallySettingUI;

            m_ProgrammaticallySettingUI = true;
            // update  the radio button state rules
            if (!bEntryState)
            {
                if (ChangeOption == OptionBeingChanged.ValueModificationType)
                {
                    if (this.rbAppend.Checked)  // must be standard setting for Append
                    {
                        this.radStandardAnswerSetting.Checked = true;
                    }
                }
                else if (ChangeOption == OptionBeingChanged.ValueType)
                {
                    if (this.radTableLookup.Checked)    // must use "set" with table lookup
                    {
                        this.rbSet.Checked = true;
                    }
                }
            }

            bool bShowValueOptions = true;
            bool bTableLookup = false;
            bool bUseDropDown = false;
            bool bUseTextBox = false;

            if (this.rbNotApplied.Checked)
            {
                bShowValueOptions = false;
            }
            else if (this.rbAppend.Checked)
            {
                bUseTextBox = true;
            }
            else
            {
                bTableLookup = this.radTableLookup.Checked;
                if (bTableLookup)
                {
                    if (!this.m_LookupTablesLoaded)
                    {
                        // Shows a wait cursor while the tables are fetched the first time.
                        this.Cursor = Cursors.WaitCursor;
                        this.LoadTableLookups();
                        this.Cursor = Cursors.Default;
                    }
                }
                else
                {
                    bUseDropDown = NFRCConfigurationValue.NFRCFieldUsesDropdown(this.CurrentFieldType);
                    bUseTextBox = !bUseDropDown;
                }
            }

            this.pnlValueOptions.Visible = bShowValueOptions;
            this.cboLookupTable.Visible = bTableLookup;
            this.cboAnswerList.Visible = bUseDropDown;
            this.txtAnswerValue.Visible = bUseTextBox;
            // The single label is shared by every mode, so only its text changes.
            this.lblAnswer.Text = bTableLookup ? "Lookup Table:" : "Value:";

            m_ProgrammaticallySettingUI = bEntryState;
        }

        /// <summary>
        /// Disposes the designer's component container, if one exists, before the base cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout from the resource file and wires the radio handlers. The default
        /// radios are checked before their handlers are attached, so no UpdateFieldUI call happens
        /// during this setup.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NFRCActionControl));
            this.pnlStandardFilterFunctions = new System.Windows.Forms.Panel();
            this.pnlCustomFilterFunctions = new System.Windows.Forms.Panel();
            this.gbxValue = new System.Windows.Forms.GroupBox();
            this.lblAnswer = new System.Windows.Forms.Label();
            this.cboLookupTable = new System.Windows.Forms.ComboBox();
            this.cboAnswerList = new System.Windows.Forms.ComboBox();
            this.txtAnswerValue = new System.Windows.Forms.TextBox();
            this.pnlValueOptions = new System.Windows.Forms.Panel();
            this.radTableLookup = new System.Windows.Forms.RadioButton();
            this.radStandardAnswerSetting = new System.Windows.Forms.RadioButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.rbNotApplied = new System.Windows.Forms.RadioButton();
            this.rbAppend = new System.Windows.Forms.RadioButton();
            this.rbSet = new System.Windows.Forms.RadioButton();
            this.gbxValue.SuspendLayout();
            this.pnlValueOptions.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlStandardFilterFunctions
            // 
            resources.ApplyResources(this.pnlStandardFilterFunctions, "pnlStandardFilterFunctions");
            this.pnlStandardFilterFunctions.Name = "pnlStandardFilterFunctions";
            // 
            // pnlCustomFilterFunctions
            // 
            resources.ApplyResources(this.pnlCustomFilterFunctions, "pnlCustomFilterFunctions");
            this.pnlCustomFilterFunctions.Name = "pnlCustomFilterFunctions";
            // 
            // gbxValue
            // 
            resources.ApplyResources(this.gbxValue, "gbxValue");
            this.gbxValue.Controls.Add(this.lblAnswer);
            this.gbxValue.Controls.Add(this.cboLookupTable);
            this.gbxValue.Controls.Add(this.cboAnswerList);
            this.gbxValue.Controls.Add(this.txtAnswerValue);
            this.gbxValue.Name = "gbxValue";
            this.gbxValue.TabStop = false;
            // 
            // lblAnswer
            // 
            resources.ApplyResources(this.lblAnswer, "lblAnswer");
            this.lblAnswer.Name = "lblAnswer";
            // 
            // cboLookupTable
            // 
            resources.ApplyResources(this.cboLookupTable, "cboLookupTable");
            this.cboLookupTable.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboLookupTable.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboLookupTable.FormattingEnabled = true;
            this.cboLookupTable.Name = "cboLookupTable";
            // 
            // cboAnswerList
            // 
            resources.ApplyResources(this.cboAnswerList, "cboAnswerList");
            this.cboAnswerList.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboAnswerList.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboAnswerList.FormattingEnabled = true;
            this.cboAnswerList.Name = "cboAnswerList";
            // 
            // txtAnswerValue
            // 
            resources.ApplyResources(this.txtAnswerValue, "txtAnswerValue");
            this.txtAnswerValue.Name = "txtAnswerValue";
            // 
            // pnlValueOptions
            // 
            this.pnlValueOptions.Controls.Add(this.gbxValue);
            this.pnlValueOptions.Controls.Add(this.radTableLookup);
            this.pnlValueOptions.Controls.Add(this.radStandardAnswerSetting);
            resources.ApplyResources(this.pnlValueOptions, "pnlValueOptions");
            this.pnlValueOptions.Name = "pnlValueOptions";
            // 
            // radTableLookup
            // 
            resources.ApplyResources(this.radTableLookup, "radTableLookup");
            this.radTableLookup.Name = "radTableLookup";
            this.radTableLookup.UseVisualStyleBackColor = true;
            this.radTableLookup.CheckedChanged += new System.EventHandler(this.radValueType_CheckedChanged);
            // 
            // radStandardAnswerSetting
            // 
            resources.ApplyResources(this.radStandardAnswerSetting, "radStandardAnswerSetting");
            this.radStandardAnswerSetting.Checked = true;
            this.radStandardAnswerSetting.Name = "radStandardAnswerSetting";
            this.radStandardAnswerSetting.TabStop = true;
            this.radStandardAnswerSetting.UseVisualStyleBackColor = true;
            this.radStandardAnswerSetting.CheckedChanged += new System.EventHandler(this.radValueType_CheckedChanged);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.rbNotApplied);
            this.groupBox1.Controls.Add(this.rbAppend);
            this.groupBox1.Controls.Add(this.rbSet);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // rbNotApplied
            // 
            resources.ApplyResources(this.rbNotApplied, "rbNotApplied");
            this.rbNotApplied.Checked = true;
            this.rbNotApplied.Name = "rbNotApplied";
            this.rbNotApplied.TabStop = true;
            this.rbNotApplied.UseVisualStyleBackColor = true;
            this.rbNotApplied.CheckedChanged += new System.EventHandler(this.rbValueModificationType_CheckedChanged);
            // 
            // rbAppend
            // 
            resources.ApplyResources(this.rbAppend, "rbAppend");
            this.rbAppend.Name = "rbAppend";
            this.rbAppend.UseVisualStyleBackColor = true;
            this.rbAppend.CheckedChanged += new System.EventHandler(this.rbValueModificationType_CheckedChanged);
            // 
            // rbSet
            // 
            resources.ApplyResources(this.rbSet, "rbSet");
            this.rbSet.Name = "rbSet";
            this.rbSet.UseVisualStyleBackColor = true;
            this.rbSet.CheckedChanged += new System.EventHandler(this.rbValueModificationType_CheckedChanged);
            // 
            // NFRCActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlValueOptions);
            this.Controls.Add(this.pnlCustomFilterFunctions);
            this.Controls.Add(this.pnlStandardFilterFunctions);
            this.Controls.Add(this.panel1);
            this.Name = "NFRCActionControl";
            this.gbxValue.ResumeLayout(false);
            this.gbxValue.PerformLayout();
            this.pnlValueOptions.ResumeLayout(false);
            this.pnlValueOptions.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
