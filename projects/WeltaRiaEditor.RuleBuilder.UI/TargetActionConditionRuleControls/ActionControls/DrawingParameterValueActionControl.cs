/*
 * Edits the action part of a rule that changes a drawing parameter's value. The user picks how the
 * value is modified (set, increase, multiply, decrease or divide) and where it comes from (a typed
 * standard value, a custom function or a lookup table). Initialize must supply the data access
 * before ReloadCustomFunctions or the lookup-table load runs. SourceParameter should be set before
 * loading or saving, because the standard-value branch and the numeric checks read its value type.
 * LoadRuleDetails copies a SetParameterValueDrawingRuleAction into the radio buttons and
 * drop-downs, AreRuleDetailsValid checks the choices, SaveDetailsToRule writes them back, and
 * changing the value source raises FilterTypeChanged.
 */
using System; 
using System.Collections.Generic; 
using WeltaRiaEditor.Data; 
 

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class DrawingParameterValueActionControl : BaseControl
    {
        #region Member Variables

        /// <summary>
        /// Set once the lookup-table drop-down has been filled and never reset, so the tables are
        /// fetched at most once per control instance, on the first time the lookup option is
        /// checked.
        /// </summary>
        private bool m_LookupTablesLoaded = false;
        /// <summary>
        /// Backing field for SourceParameter; its ValueType decides how the standard value is
        /// parsed, validated and stored, and whether numeric operations are offered.
        /// </summary>
        private DrawingParametricParameter oSourceParameter;
        /// <summary>
        /// Source of the custom-function and lookup-table lists; it stays null until Initialize is
        /// called.
        /// </summary>
        private IEditorDataAccess _dataAccess;

        #endregion

        #region CONSTRUCTORS

        public DrawingParameterValueActionControl()
        {
            // Builds the designer controls and wires their CheckedChanged handlers, so the radio
            // buttons must exist before the drop-down bindings below are set.
            InitializeComponent();

            //NOTE: Need to add the binding lists to the drop downs here because if it is done in the same function
            // as the loading of them it goes into an infinite binding loop with the controls events (CheckChanged, etc.) 
            // Setup custom function drop down binding lists  
            cboCustomFunction.DisplayMember = "Key";

            // SelectedValue therefore returns the int function ID, which ReloadCustomFunctions and
            // SaveDetailsToRule read back.
            cboCustomFunction.ValueMember = "Value";
            // This list object is kept for the control's lifetime; the reload methods cast
            // DataSource back to it and only clear and refill it, never replacing it.
            cboCustomFunction.DataSource = new System.ComponentModel.BindingList<KeyValuePair<string, int>>();

            //Setup lookup table binding lists  
            cboLookupTable.DisplayMember = "Key";
            // For lookup tables the value is a string ID, e.g. "12", which SaveDetailsToRule later
            // parses to the integer 12.
            cboLookupTable.ValueMember = "Value";
            // Same pattern as the custom functions: LoadTableLookups refills this list in place.
            cboLookupTable.DataSource = new System.ComponentModel.BindingList<KeyValuePair<string, string>>();
        }

        /// <summary>
        /// Only stores the data access; nothing is loaded here, so the lists stay empty until
        /// ReloadCustomFunctions runs or the lookup option is first checked.
        /// </summary>
        public void Initialize(IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        #endregion

        #region PROPERTIES

        public DrawingParametricParameter SourceParameter
        {
            get { return oSourceParameter; }
            set 
            { 
                // Assigning the same parameter again does nothing, so the numeric-operation state
                // is recomputed only when the parameter reference actually changes.
                if (oSourceParameter != value)
                {
                    oSourceParameter = value;
                    OnSourceParameterChanged();
                }
            }
        }

        #endregion

        #region Overrides of BaseControl
        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }


        /// <summary>
        /// True while the lookup-table option is the chosen value source.
        /// </summary>
        private bool Lookup
        {
            get { return optLookup.Checked; }
        }

        /// <summary>
        /// False while a lookup table is the value source; FilterTypeChanged is raised on every
        /// source change so listeners can read this again.
        /// </summary>
        public bool ShowTargetOptions
        {
            get { return !Lookup; }
        }
        
        /// <summary>
        /// Refills the custom-function list from the data access and keeps the earlier choice by
        /// ID. For example, if ID 7 was selected and the new list still holds an entry with value
        /// 7, that entry is selected again. If the ID is gone, the code does not select any entry.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            //Keep track of what was selected  
            Int32 iSelectedFunction = -1;

            if (cboCustomFunction.SelectedValue != null)
            {
                // -1 stays as the "nothing selected" marker; the reselect test below only accepts
                // IDs greater than zero.
                iSelectedFunction = (Int32)cboCustomFunction.SelectedValue;
            }

            //Clear out what was in the lists  
            System.ComponentModel.BindingList<KeyValuePair<string, int>> lLookupItems = (System.ComponentModel.BindingList<KeyValuePair<string, int>>)cboCustomFunction.DataSource;
            // Clearing the bound list empties the combo box, which is why the earlier selection is
            // read first.
            lLookupItems.Clear();

            //Get the new items  
            KeyValuePair<string, Int32>[] dictCustomFunctions =
                _dataAccess.GetCustomFunctions(CustomFunctionTypes.DrawingParameterValue, 0);

            //Repopulate the dropdown  
            foreach (KeyValuePair<string, Int32> KVP in dictCustomFunctions)
            {
                // The second argument of GetCustomFunctions is passed as 0 above. Each pair is
                // added before it is compared, so SelectedItem can point at an item that is
                // already in the list.
                lLookupItems.Add(KVP);

                if ((iSelectedFunction > 0) && (KVP.Value == iSelectedFunction))
                {
                    //Also, if the function was selected already, reselect it  
                    cboCustomFunction.SelectedItem = KVP;
                }
            }
        }

        /// <summary>
        /// Works like ReloadCustomFunctions but with string IDs. It is called only from
        /// OnValueLookupOptionChanged, the first time the lookup option is checked.
        /// </summary>
        private void LoadTableLookups()
        {
            //Keep track of what was selected  
            string sSelected = null;

            if (cboLookupTable.SelectedValue != null)
            {
                sSelected = (string)cboLookupTable.SelectedValue;
            }

            //Clear out what was in the lists  
            System.ComponentModel.BindingList<KeyValuePair<string, string>> lLookupItems = (System.ComponentModel.BindingList<KeyValuePair<string, string>>)cboLookupTable.DataSource;
            lLookupItems.Clear();

            //Get the new items  
            List<KeyValuePair<string, string>> dictLookupTables = _dataAccess.GetRuleLookupTables(RuleLookupUseTypes.DrawingParameterLookupTable);

            //Repopulate the dropdown  
            foreach (KeyValuePair<string, string> KVP in dictLookupTables)
            {
                lLookupItems.Add(KVP);

                // A null sSelected means nothing was chosen before the reload, so nothing is
                // reselected.
                if ((sSelected != null) && (KVP.Value == sSelected))
                {
                    //Also, if the table was selected already, reselect it  
                    cboLookupTable.SelectedItem = KVP;
                }
            }

            // Marks the list as loaded even when the data access returned no tables, so an empty
            // result is not fetched again.
            m_LookupTablesLoaded = true;
        }

        /// <summary>
        /// Does not stop at the first problem. Every failed check adds its own message, so the user
        /// sees all missing or bad choices at once.
        /// </summary>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bAreValid = true;

            // Only checks that some modification type is chosen. A radio button disabled by
            // EnableDisableNumericOperations can still count if it is checked.
            if (!optSetValue.Checked && !optIncreaseValue.Checked && !optMultiplyValue.Checked && !optDivideValue.Checked && !optDecreaseValue.Checked)
            {
                ValidationErrors.AddMessage("Need to select a value modification type.");
                bAreValid = false;
            }

            if (!optStandardValue.Checked && !optCustomFunction.Checked && !optLookup.Checked)
            {
                ValidationErrors.AddMessage("Need to select a value option.");
                bAreValid = false;
            }

            if (optStandardValue.Checked)
            {
                // Only Numeric parameters get a format check; for any other value type, any
                // non-empty text passes.
                if (tbxStandardValue.Text.Length > 0)
                {
                    if (this.SourceParameter != null)
                    {
                        switch (this.SourceParameter.ValueType)
                        {
                            case ParametricParameterValueTypes.Numeric:
                                Double dTemp = 0;

                                // This TryParse check protects the float.Parse call in
                                // SaveDetailsToRule, which would throw on text such as "abc".
                                if (!Double.TryParse(tbxStandardValue.Text, out dTemp))
                                {
                                    ValidationErrors.AddMessage("The standard value needs to be in numeric format.");
                                    bAreValid = false;
                                }
                                break;
                        }
                    }
                    else
                    {
                        bAreValid = false;
                        ValidationErrors.AddMessage("Cannot validate value as no source parameter has been provided.");
                    }
                }
                else
                {
                    ValidationErrors.AddMessage("Need to specify a standard value for the parameter's value.");
                    bAreValid = false;
                }
            }

            // SelectedValue is null when the list is empty or nothing is chosen, for example when
            // ReloadCustomFunctions has not been run yet.
            if (optCustomFunction.Checked && cboCustomFunction.SelectedValue == null)
            {
                ValidationErrors.AddMessage("Need to select a custom value function from the drop down.");
                bAreValid = false;
            }

            if ((optLookup.Checked) && (this.cboLookupTable.SelectedItem == null))
            {
                ValidationErrors.AddMessage("Need to select a lookup table from the drop down.");
                bAreValid = false;
            }

            return bAreValid;
        }

        #endregion

        #region Overrides of BaseControl

        /// <summary>
        /// A non-zero custom function ID takes priority over a lookup table ID, and the standard
        /// value is used only when both are zero. Setting each radio button's Checked raises its
        /// CheckedChanged handler, which updates panel visibility as the values are loaded. An
        /// Action value outside the five listed cases leaves every modification option unchecked.
        /// </summary>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bWasSuccessful = true;

            SetParameterValueDrawingRuleAction dAction = SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction;

            switch (dAction.Action)
            {
                case SRActions.DrawingParameterSet:
                    optSetValue.Checked = true;
                    break;

                case SRActions.DrawingParameterIncrease:
                    optIncreaseValue.Checked = true;
                    break;

                case SRActions.DrawingParameterMultiply:
                    optMultiplyValue.Checked = true;
                    break;

                case SRActions.DrawingParameterDecrease:
                    optDecreaseValue.Checked = true;
                    break;

                case SRActions.DrawingParameterDivide:
                    optDivideValue.Checked = true;
                    break;
            }

            if (dAction.CustomValueFunctionID != 0)
            {
                // This search only finds the function if ReloadCustomFunctions has already filled
                // the list. Otherwise the function is reported as no longer existing.
                optCustomFunction.Checked = true;

                int iSearchID = dAction.CustomValueFunctionID;
                bool bIsInList = false;

                foreach (KeyValuePair<string, int> KVP in cboCustomFunction.Items)
                {
                    if (KVP.Value == iSearchID)
                    {
                        this.cboCustomFunction.SelectedItem = KVP;
                        bIsInList = true;
                        break;
                    }
                }

                if (!bIsInList)
                {
                    bWasSuccessful = false;
                    LoadErrors.AddMessage("The rule's custom value function no longer exists.");
                }
            }
            else if (dAction.ParameterLookupTableID != 0)
            {
                // Checking this option runs OnValueLookupOptionChanged, which loads the tables on
                // first use, so the list below is filled before it is searched.
                this.optLookup.Checked = true;

                // Combo values are strings, so the integer ID is turned into text, e.g. 12 becomes
                // "12", before comparing.
                string sSearchValue = dAction.ParameterLookupTableID.ToString();
                bool bIsInList = false;

                foreach (KeyValuePair<string, string> KVP in cboLookupTable.Items)
                {
                    if (KVP.Value == sSearchValue)
                    {
                        this.cboLookupTable.SelectedItem = KVP;
                        bIsInList = true;
                        break;
                    }
                }

                if (!bIsInList)
                {
                    bWasSuccessful = false;
                    LoadErrors.AddMessage("The rule's lookup table no longer exists.");
                }
            }
            else
            {
                // Only String and Numeric types fill the text box; for any other value type the
                // standard option stays unchecked and the load still counts as successful.
                if (this.SourceParameter != null)
                {
                    switch (this.SourceParameter.ValueType)
                    {
                        case ParametricParameterValueTypes.String:
                            this.optStandardValue.Checked = true;
                            this.tbxStandardValue.Text = dAction.StringValue;
                            break;

                        case ParametricParameterValueTypes.Numeric:
                            this.optStandardValue.Checked = true;
                            // The "R" round-trip format gives a string that parses back to the
                            // same float, e.g. 0.1f shows as "0.1" and not as a long expansion.
                            this.tbxStandardValue.Text = ((float)dAction.FloatValue).ToString("R");
                            break;
                    }
                }
                else
                {
                    bWasSuccessful = false;
                    LoadErrors.AddMessage("There is no source parameter specified.  Cannot load the rule's value.");
                }
            }

            return bWasSuccessful;
        }
        #endregion

        #region Overrides

        /// <summary>
        /// Resets every value field on the action first and then writes only the one that matches
        /// the chosen source. This keeps a rule from carrying both a function ID and a lookup ID.
        /// The return value is false when a required choice is missing, but the fields that were
        /// already written stay on the action.
        /// </summary>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef,
                                               ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bWasSuccessful = true;

            SetParameterValueDrawingRuleAction dAction = SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction;

            if (optSetValue.Checked)
            {
                dAction.Action = SRActions.DrawingParameterSet;
            }
            else if (optIncreaseValue.Checked)
            {
                dAction.Action = SRActions.DrawingParameterIncrease;
            }
            else if (optMultiplyValue.Checked)
            {
                dAction.Action = SRActions.DrawingParameterMultiply;
            }
            else if (optDecreaseValue.Checked)
            {
                dAction.Action = SRActions.DrawingParameterDecrease;
            }
            else if (optDivideValue.Checked)
            {
                dAction.Action = SRActions.DrawingParameterDivide;
            }
            else
            {
                bWasSuccessful = false;
                SaveErrors.AddMessage("An action type needs to be selected.");
            }

            //Make sure the values are default/initial values  
            dAction.CustomValueFunctionID = 0;
            // These resets must happen before the branches below, which fill only one of the three
            // value kinds.
            dAction.CustomValueFunction = null;

            dAction.FloatValue = 0;
            dAction.StringValue = String.Empty;

            dAction.ParameterLookupTable = null;
            dAction.ParameterLookupTableID = 0;

            //We only need to save the applicable function or value  
            if (optCustomFunction.Checked)
            {
                dAction.CustomValueFunctionID = Convert.ToInt32(this.cboCustomFunction.SelectedValue);
                // The function name saved here is the combo box's display text, i.e. the Key of
                // the selected pair.
                dAction.CustomValueFunction = new CustomFunction(dAction.CustomValueFunctionID, this.cboCustomFunction.Text, CustomFunctionTypes.DrawingParameterValue);

                if (dAction.ParameterLookupTableID != 0)
                {
                    dAction.ParameterLookupTableID = 0;
                    dAction.ParameterLookupTable = null;
                }
            }
            else if(optLookup.Checked)
            {
                if (cboLookupTable.SelectedValue != null)
                {
                    // The string ID from the bound pair is parsed to an int, and the table's name
                    // is taken from the pair's Key.
                    dAction.ParameterLookupTableID = int.Parse(cboLookupTable.SelectedValue.ToString());
                    dAction.ParameterLookupTable = new RuleLookup() { ID = dAction.ParameterLookupTableID, Name = ((System.Collections.Generic.KeyValuePair<string, string>)cboLookupTable.SelectedItem).Key };
                }
                else
                {
                    bWasSuccessful = false;
                    SaveErrors.AddMessage("There is no table lookup selected.");
                }
            }
            else
            {
                if (this.SourceParameter != null)
                {
                    switch (this.SourceParameter.ValueType)
                    {
                        case ParametricParameterValueTypes.String:
                            dAction.StringValue = this.tbxStandardValue.Text;
                            break;

                        case ParametricParameterValueTypes.Numeric:
                            // Parses with the same text AreRuleDetailsValid checked. Any other
                            // value type leaves both value fields at their reset defaults.
                            dAction.FloatValue = float.Parse(this.tbxStandardValue.Text);
                            break;
                    }
                }
                else
                {
                    bWasSuccessful = false;
                    SaveErrors.AddMessage("There is no source parameter specified.  Cannot save the rule's value");
                }
            }

            return bWasSuccessful;
        }

        /// <summary>
        /// A new parameter can change whether numeric operations are allowed; for a String
        /// parameter only "set" remains.
        /// </summary>
        protected virtual void OnSourceParameterChanged()
        {
            EnableDisableNumericOperations();
        }

        /// <summary>
        /// Runs from the CheckedChanged handler of each of the three value-source radio buttons.
        /// Switching the source usually fires it twice, once for the button being unchecked and
        /// once for the one being checked. The m_LookupTablesLoaded guard keeps the tables from
        /// being fetched twice.
        /// </summary>
        protected virtual void OnValueLookupOptionChanged()
        {
            pnlStandardValue.Visible = optStandardValue.Checked;
            pnlCustomFunction.Visible = optCustomFunction.Checked;
            pnlLookupTable.Visible = optLookup.Checked;

            if (optLookup.Checked && !m_LookupTablesLoaded)
            {
                // Shows a wait cursor while the data access call blocks the UI thread, then
                // restores the default cursor.
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                LoadTableLookups();
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }

            // Raised on every source change, including the unchecking half of a switch, so
            // listeners may get this event twice for one user click.
            if(FilterTypeChanged != null)
            {
                FilterTypeChanged(this, new EventArgs());
            }

            EnableDisableNumericOperations();
        }

        /// <summary>
        /// Allows increase, multiply, decrease and divide only for a non-lookup source on a
        /// parameter that is not String-typed. For example, a String parameter with "increase"
        /// checked gets the four numeric options disabled and "set" checked. Checking "set" clears
        /// "increase" because they share a group box. A null SourceParameter does not block numeric
        /// operations.
        /// </summary>
        private void EnableDisableNumericOperations()
        {
            bool bEnableNumericOps = !optLookup.Checked; 

            if ((SourceParameter != null) && (SourceParameter.ValueType == ParametricParameterValueTypes.String))
            {
                bEnableNumericOps = false;
            }

            optIncreaseValue.Enabled = bEnableNumericOps;
            optMultiplyValue.Enabled = bEnableNumericOps;
            optDecreaseValue.Enabled = bEnableNumericOps;
            optDivideValue.Enabled = bEnableNumericOps;

            if(!bEnableNumericOps && !optSetValue.Checked)
            {
                optSetValue.Checked = true;
            }
        }

        #endregion

        #region EVENTS

        /// <summary>
        /// Raised from OnValueLookupOptionChanged after panel visibility has been updated, so
        /// handlers see the new state of ShowTargetOptions.
        /// </summary>
        public event EventHandler FilterTypeChanged;
        #endregion

        #region EVENT HANDLERS

        private void tbxStandardValue_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        private void tbxStandardValue_Validated(object sender, EventArgs e)
        {
            ;
        }

        private void optStandardValue_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupOptionChanged();
        }

        private void optSetValue_CheckedChanged(object sender, EventArgs e)
        {
            ;
        }

        private void optIncreaseValue_CheckedChanged(object sender, EventArgs e)
        {
            ;
        }

        private void optMultiplyValue_CheckedChanged(object sender, EventArgs e)
        {
            ;
        }

        private void optCustomFunction_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupOptionChanged();
        }

        private void optDecreaseValue_CheckedChanged(object sender, EventArgs e)
        {
            ;
        }

        private void optDivideValue_CheckedChanged(object sender, EventArgs e)
        {
            ;
        }

        private void optLookup_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupOptionChanged();
        }

        #endregion
    }
}
