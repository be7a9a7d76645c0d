/*
 * Edits the action part of a BOM value rule. The user picks a modification operation, one of four
 * value sources (a standard value, a table lookup, a function lookup with an argument grid, or a
 * custom function) and optional rounding. LoadRuleDetails copies a BOMRuleAction into the
 * controls, AreRuleDetailsValid checks them, and SaveDetailsToRule writes them back, clearing
 * every value source except the chosen one. Initialize must supply the data access object before
 * any path that queries it runs. Control changes flow through protected On* methods, which adjust
 * visibility and then re-raise a matching public event.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.RuleEngine;
using WeltaRiaEditor.Data;
using System.ComponentModel;
using System.Drawing;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class BOMValueActionControl : BaseControl
    {
        //UPD:  Introduced private fields to assist renovating the function of this control in order to honor a PM request.  The renovations
        //      to this module include the ability to validate Value Action Types according to the specific Function prefix from the
        //      Virtual Functions and Custom Functions Identifiers.
        #region Private Fields

        object[] oLoadedValues = null;
        /// <summary>
        /// Supplied by Initialize. It is used for custom functions, function parameters, question
        /// lists, definition names and part numbers, so any of those paths would dereference null
        /// if Initialize was not called first.
        /// </summary>
        private IEditorDataAccess _dataAccess;
        /// <summary>
        /// Lazily filled cache of item-master part numbers. GetItemMasterPartNumbers fetches it
        /// once per control instance and then reuses it, so later changes at the source are not
        /// seen by this control.
        /// </summary>
        private HashSet<string> _partNumbers;

        #endregion

        #region Public Events

        /// <summary>
        /// Each event is raised only from its matching protected On* method. Handlers attached by
        /// the host therefore run after this control has already updated its own panel visibility
        /// or grid contents.
        /// </summary>
        public event EventHandler RoundResultChanged;
        public event EventHandler RoundingDirectionChanged;
        public event EventHandler RoundingPrecisionChanged;
        public event EventHandler ValueModificationTypeChanged;
        public event EventHandler ValueLookupTypeChanged;
        public event EventHandler StandardValueChanged;
        public event EventHandler SelectedTableLookupChanged;
        public event EventHandler SelectedFunctionLookupChanged;
        public event EventHandler FunctionLookupArgumentValueChanged;
        public event EventHandler SelectedCustomFunctionChanged;
        public event EventHandler AddEditTableLookupClicked;

        #endregion

        #region Public Fields

        /// <summary>
        /// These binding lists are the DataSources of the lookup combos and the argument grid.
        /// Clearing or adding to them through the public properties immediately changes what those
        /// controls show.
        /// </summary>
        private BindingList<KeyValuePair<string, string>> oAvailableTableLookups = new BindingList<KeyValuePair<string, string>>();
        private BindingList<KeyValuePair<string, string>> oAvailableFunctionLookups = new BindingList<KeyValuePair<string, string>>();
        /// <summary>
        /// Each entry is one argument of the selected function lookup: Key is the argument name
        /// shown in the grid, Value is its list of allowed values. An empty list makes that row
        /// free text.
        /// </summary>
        private BindingList<KeyValuePair<string, BindingList<string>>> oCurrentAvailableFunctionParameters = new BindingList<KeyValuePair<string, BindingList<string>>>();
        /// <summary>
        /// Keys are display names and values are integer IDs. The int value type is why the
        /// custom-function SelectedValue is cast straight to int elsewhere, unlike the
        /// string-valued lookups.
        /// </summary>
        private BindingList<KeyValuePair<string, int>> oAvailableCustomFunctions = new BindingList<KeyValuePair<string, int>>();

        /// <summary>
        /// Starts as an empty definition and is replaced by LoadRuleDetails.
        /// OnValueLookupTypeChanged reads its RuleType to decide whether the
        /// validate-full-part-number panel may show.
        /// </summary>
        private RuleDefinition m_SourceRuleDef = new RuleDefinition();

        #endregion

        #region Constructor

        /// <summary>
        /// Binds every combo and the argument grid to their lists once. Later code only mutates
        /// those lists and never reassigns the DataSources.
        /// </summary>
        public BOMValueActionControl()
        {
            InitializeComponent();

            // Display text is paired with the enum value, so SelectedValue on the direction combo
            // is a RoundingDirectionsApplication that SaveDetailsToRule casts directly. None is
            // absent, because None means rounding is off.
            BindingList<KeyValuePair<string, RoundingDirectionsApplication>> oAvailableRoundingDirections = new BindingList<KeyValuePair<string, RoundingDirectionsApplication>>();
            oAvailableRoundingDirections.Add(new KeyValuePair<string, RoundingDirectionsApplication>("Nearest", RoundingDirectionsApplication.Nearest));
            oAvailableRoundingDirections.Add(new KeyValuePair<string, RoundingDirectionsApplication>("Up", RoundingDirectionsApplication.Up));
            oAvailableRoundingDirections.Add(new KeyValuePair<string, RoundingDirectionsApplication>("Down", RoundingDirectionsApplication.Down));

            // DisplayMember and ValueMember are set before DataSource so the combo binds to the
            // pair's Key and Value from the first binding.
            cbxRoundingDirection.DisplayMember = "Key";
            cbxRoundingDirection.ValueMember = "Value";
            cbxRoundingDirection.DataSource = oAvailableRoundingDirections;

            cbxTableLookups.DisplayMember = "Key";
            cbxTableLookups.ValueMember = "Value";
            // Table lookup values are strings. Code that sets or reads this combo's SelectedValue
            // therefore uses ID.ToString() or int.Parse.
            cbxTableLookups.DataSource = AvailableTableLookups;

            cbxCustomFunctions.DisplayMember = "Key";
            cbxCustomFunctions.ValueMember = "Value";
            cbxCustomFunctions.DataSource = AvailableCustomFunctions;

            cbxFunctionLookups.DisplayMember = "Key";
            cbxFunctionLookups.ValueMember = "Value";
            cbxFunctionLookups.DataSource = AvailableFunctionLookups;

            // Column auto-generation is off, so the grid keeps only the two designer columns. The
            // name column binds to each pair's Key; the value column stays unbound and is filled
            // cell by cell.
            dgvLookupFunctionArguments.AutoGenerateColumns = false;
            dgvLookupFunctionArguments.Columns["clmArgumentName"].DataPropertyName = "Key";
            dgvLookupFunctionArguments.DataSource = CurrentAvailableFunctionParameters;

            // The items are the strings returned for "BOM". Load selects them by
            // ValueModificationTypes constant, and Save compares SelectedItem.ToString() against
            // the same constants.
            cbValueModificationType.Items.AddRange(ValueModificationTypes.Values("BOM"));

            // The add/edit table lookup button starts hidden. Nothing in this class shows it
            // again.
            btnAddEditTableLookups.Visible = false;
        }

        #endregion

        #region Public Method

        /// <summary>
        /// Only stores the reference. Call it before LoadRuleDetails, ReloadCustomFunctions or any
        /// user action that reaches the data access object.
        /// </summary>
        public void Initialize(IEditorDataAccess dataAccess)
        {
            _dataAccess = dataAccess;
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Exposes the same instance that cbxTableLookups is bound to, so the host fills the combo
        /// by adding pairs here.
        /// </summary>
        public BindingList<KeyValuePair<string, string>> AvailableTableLookups
        {
            get
            {
                return oAvailableTableLookups;
            }
        }
        public BindingList<KeyValuePair<string, string>> AvailableFunctionLookups
        {
            get
            {
                return oAvailableFunctionLookups;
            }
        }
        /// <summary>
        /// The grid's DataSource. OnSelectedFunctionLookupChanged clears and rebuilds it, and the
        /// cell-value handler replaces one entry in it.
        /// </summary>
        public BindingList<KeyValuePair<string, BindingList<string>>> CurrentAvailableFunctionParameters
        {
            get
            {
                return oCurrentAvailableFunctionParameters;
            }
        }
        public BindingList<KeyValuePair<string, int>> AvailableCustomFunctions
        {
            get
            {
                return oAvailableCustomFunctions;
            }
        }

        /// <summary>
        /// Identifies this rule detail control as an Action control.
        /// </summary>
        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Appends each part number to the standard-value combo's items. Order follows the set's
        /// enumeration. A null set adds nothing.
        /// </summary>
        private void LoadPartNumberToCombobox(HashSet<string> PartNumbers)
        {
            if (PartNumbers != null)
            {
                foreach (string part in PartNumbers)
                {
                    cbxStandardValue.Items.Add(part);
                }
            }
        }

        /// <summary>
        /// Refills the custom-function list from the data access object and tries to keep the
        /// current choice. Example: if ID 12 is selected before the Clear and the fresh list again
        /// contains a pair with value 12, that pair is reselected.
        /// </summary>
        public override void ReloadCustomFunctions()
        {
            // -1 marks "nothing selected". Because the test below requires a value above 0, an ID
            // of 0 or less is never reselected.
            int nWindowSelectedIndex = -1;

            if (cbxCustomFunctions.SelectedValue != null)
            {
                nWindowSelectedIndex = (int)cbxCustomFunctions.SelectedValue;
            }

            // Clear happens after the selected ID is saved, because clearing the bound list
            // changes the combo's selection.
            this.AvailableCustomFunctions.Clear();

            foreach (KeyValuePair<string, int> oValuePair in _dataAccess.GetCustomFunctions(CustomFunctionTypes.ValueFunction, 0))
            {
                this.AvailableCustomFunctions.Add(oValuePair);

                if (nWindowSelectedIndex > 0 && oValuePair.Value == nWindowSelectedIndex)
                {
                    this.cbxCustomFunctions.SelectedItem = oValuePair;
                }
            }
        }

        /// <summary>
        /// Overridden method that validates the user inputs that are part of this rule detail.
        /// </summary>
        /// <param name="SourceRuleDef">Source rule definition object</param>
        /// <param name="ValidationErrors">The error manager that is updated with messages if the inputs are invalid</param>
        /// <returns>True if all related user input is valid, false if not</returns>
        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // Checks keep going after a failure so that every problem is added to
            // ValidationErrors, and the result only moves from true to false.
            bool result = true;

            // The part-number prompt runs before all other checks, and only for a standard value
            // with validation turned on. The text is tested against the cached part number set.
            if (this.radStandardValue.Checked && this.chbxValidateFullPartNumber.Checked && !this.GetItemMasterPartNumbers().Contains(this.cbxStandardValue.Text.ToString()))
            {
                // Answering No colors the value red and returns false straight away, without
                // adding a message and without running the remaining checks. Answering Yes lets
                // validation continue.
                if (MessageBox.Show("There is a part that does not correspond to a part in TrackPoint. Are you sure you want to save?", this.ParentForm?.Text, MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.No)
                {
                    this.cbxStandardValue.BackColor = Color.OrangeRed;
                    return false;
                }
            }

            // The modification type combo is a DropDownList, so it is either null or one of the
            // "BOM" types loaded in the constructor.
            if (cbValueModificationType.SelectedItem == null)
            {
                ValidationErrors.AddMessage("Need to select an action option.");
                result = false;
            }

            if (chkRoundResult.Checked)
            {
                if (cbxRoundingDirection.SelectedValue == null)
                {
                    ValidationErrors.AddMessage("Need to specify a rounding direction.");
                    result = false;
                }
                // Empty precision text gets its own message. Non-empty text must parse as a double
                // with the current culture, for example "0.25" passes and "abc" fails.
                // SaveDetailsToRule relies on this because it uses double.Parse.
                if (tbxRoundingPrecision.Text.Length > 0)
                {
                    double nOut = 0.0;

                    bool IsGoodDouble = double.TryParse(tbxRoundingPrecision.Text, out nOut);

                    if (!IsGoodDouble)
                    {
                        ValidationErrors.AddMessage("The rounding precision value needs to be in numeric format.");
                        result = false;
                    }
                }
                else
                {
                    ValidationErrors.AddMessage("Need to specify a precision value to round to.");
                    result = false;
                }
            }

            // The designer starts with radStandardValue checked, so this only triggers if code
            // clears every value-source radio.
            if (!radStandardValue.Checked && !radTableLookup.Checked && !radFunctionLookup.Checked && !radCustomFunction.Checked)
            {
                ValidationErrors.AddMessage("Need to select a value option.");
                result = false;
            }

            // Only the length of the combo's text is tested, so any typed text passes here.
            // Membership in the part list is handled by the prompt above.
            if (radStandardValue.Checked && cbxStandardValue.Text.Length <= 0)
            {
                ValidationErrors.AddMessage("Need to specify a standard value.");
                result = false;
            }

            if (radTableLookup.Checked && cbxTableLookups.SelectedValue == null)
            {
                ValidationErrors.AddMessage("Need to specify a table lookup.");
                result = false;
            }

            if (radFunctionLookup.Checked)
            {
                if (cbxFunctionLookups.SelectedValue == null)
                {
                    ValidationErrors.AddMessage("Need to specify a function lookup.");
                    result = false;
                }

                // Revalidation of the Virtual Function Identifiers to verify the arguments are valid and generate proper validation messages accordingly.

                // Iteration over DataGridViewArgument Rows.

                foreach (DataGridViewRow drvRow in this.dgvLookupFunctionArguments.Rows)
                {
                    // Validation whether the argument has value or not.

                    if (drvRow.Cells["clmArgumentValue"].Value == null || drvRow.Cells["clmArgumentValue"].Value.ToString().Length <= 0)
                    {
                        // An empty argument adds a message naming the argument and then skips the
                        // numeric checks for that row.
                        ValidationErrors.AddMessage("Need to specify a value for the " + drvRow.Cells["clmArgumentName"].Value.ToString() + " argument.");
                        result = false;
                        continue;
                    }

                    // Validation in terms of arguments matching the necessary values in certain Virtual Functions based on Function prefix name.

                    else
                    {
                        // The checks below match by argument name only. SaveDetailsToRule also
                        // requires the function names DecreaseWindowDimensionValue or
                        // IncreaseWindowDimensionValue before repeating the same tests.
                        string strArgumentValue = drvRow.Cells["clmArgumentValue"].Value.ToString();

                        // Window Sizes and Location Position Functions behaviors [DecreaseWindowDimensionValue, IncreaseWindowDimensionValue].

                        if (drvRow.Cells["clmArgumentName"].Value.ToString() == "Decrease Value" && strArgumentValue.Length > 0)
                        {
                            double nDecreaseValue;

                            // TryParse is used only to test the text. The parsed number is
                            // discarded.
                            if (!double.TryParse(strArgumentValue, out nDecreaseValue))
                            {
                                result = false;
                                ValidationErrors.AddMessage("Decrease Value must be numeric.");
                            }
                        }

                        if (drvRow.Cells["clmArgumentName"].Value.ToString() == "Increase Value" && strArgumentValue.Length > 0)
                        {
                            double nIncreaseValue;

                            if (!double.TryParse(strArgumentValue, out nIncreaseValue))
                            {
                                result = false;
                                ValidationErrors.AddMessage("Increase Value must be numeric.");
                            }
                        }
                    }
                }
            }

            // With the custom-function radio chosen, an empty selection fails here, mirroring the
            // table and function lookup checks.
            if (radCustomFunction.Checked && cbxCustomFunctions.SelectedValue == null)
            {
                ValidationErrors.AddMessage("Need to specify a custom function.");
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Overridden method that loads information from the passed in rule definition and updates the related user inputs that are part of this rule detail.  Note
        /// that no data model locks are issued by this method, the user is responsible for that.
        /// </summary>
        /// <param name="SourceRuleDef">Source rule definition object</param>
        /// <param name="LoadErrors">The error manager that is updated with messages if the rule definition contains invalid data.</param>
        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            // Nothing below sets this to false, so the method returns true whenever it completes.
            bool result = true;

            // The action is read through an as-cast and used without a null check, so the
            // definition must carry a BOMRuleAction.
            BOMRuleAction bomActionInformation = SourceRuleDef.ActionInformation as BOMRuleAction;

            // Kept so that later radio changes can still test the rule type.
            m_SourceRuleDef = SourceRuleDef;

            // Maps the stored action onto the combo's string constant. An action not listed here
            // leaves the current selection unchanged.
            switch (bomActionInformation.Action)
            {
                case SRActions.SetValue:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.SetValue;
                    break;
                case SRActions.PlusEquals:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.PlusEquals;
                    break;
                case SRActions.MinusEquals:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.MinusEquals;
                    break;
                case SRActions.TimesEquals:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.TimesEquals;
                    break;
                case SRActions.DivideEquals:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.DivideEquals;
                    break;
                case SRActions.ConcatenateToEnd:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.ConcatenateA2B;
                    break;
                case SRActions.ConcatenateToBeginning:
                    cbValueModificationType.SelectedItem = ValueModificationTypes.ConcatenateB2A;
                    break;
            }
            // Sources are tested in a fixed order: standard value, table, function, custom.
            // Example: StandardValue "" with LookupTableID 5 selects the table lookup. The -1 IDs
            // written by SaveDetailsToRule fail every > 0 test.
            if (bomActionInformation.StandardValue != null && bomActionInformation.StandardValue.Length > 0)
            {
                // Checking the radio raises CheckedChanged, which runs OnValueLookupTypeChanged
                // and switches the visible panel before the value is filled in.
                radStandardValue.Checked = true;

                cbxStandardValue.Text = bomActionInformation.StandardValue;
            }
            else if (bomActionInformation.LookupTableID > 0)
            {
                radTableLookup.Checked = true;

                // Converted to a string because the table combo's values are strings. An ID
                // missing from the list leaves no match.
                cbxTableLookups.SelectedValue = bomActionInformation.LookupTableID.ToString();
            }
            else if (bomActionInformation.VirtualFunctionID > 0)
            {
                radFunctionLookup.Checked = true;

                // Changing this selection raises SelectedIndexChanged, which rebuilds the argument
                // grid from the data access object before the row count is compared below.
                cbxFunctionLookups.SelectedValue = bomActionInformation.VirtualFunctionID.ToString();

                // The raw arguments are stored even when the row count differs, so that the Load
                // handler can try to reapply them after it rebuilds the grid.
                this.oLoadedValues = bomActionInformation.VirtualFunctionArgs;

                // Arguments are applied by position, and only when there is exactly one stored
                // value per grid row. Example: 2 rows and 3 stored args leaves the rebuilt
                // defaults in place.
                if (bomActionInformation.VirtualFunctionArgs != null && bomActionInformation.VirtualFunctionArgs.Length > 0 && this.dgvLookupFunctionArguments.Rows.Count == bomActionInformation.VirtualFunctionArgs.Length)
                {
                    this.oLoadedValues = new object[this.dgvLookupFunctionArguments.Rows.Count];

                    for (int i = 0; i < this.dgvLookupFunctionArguments.Rows.Count; i++)
                    {
                        this.oLoadedValues[i] = bomActionInformation.VirtualFunctionArgs[i];

                        // For a row with an option list, a stored value missing from that list is
                        // cleared to null. Free-text rows take the stored value as it is.
                        if (((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[i].DataBoundItem).Value.Count > 0)
                        {
                            if (((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[i].DataBoundItem).Value.Contains(bomActionInformation.VirtualFunctionArgs[i]))
                            {
                                dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = bomActionInformation.VirtualFunctionArgs[i];
                            }
                            else
                            {
                                dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = null;
                            }
                        }
                        else
                        {
                            dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = bomActionInformation.VirtualFunctionArgs[i];
                        }
                    }
                }
            }
            else if (bomActionInformation.CustomValueFunctionID > 0)
            {
                radCustomFunction.Checked = true;

                // No ToString here, because custom function values are ints.
                cbxCustomFunctions.SelectedValue = bomActionInformation.CustomValueFunctionID;
            }


            // A direction of None means no rounding. Save writes None and precision 0 when
            // rounding is unchecked, so a saved rule without rounding reloads with the box
            // unchecked.
            if (bomActionInformation.RoundingDirection != RoundingDirectionsApplication.None)
            {
                chkRoundResult.Checked = true;

                cbxRoundingDirection.SelectedValue = bomActionInformation.RoundingDirection;
                tbxRoundingPrecision.Text = bomActionInformation.RoundingPrecision.ToString();
            }

            // Only these three rule types offer part-number validation. For them the part list is
            // fetched, which needs Initialize to have been called.
            if (SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValue || SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValueIfBlank || SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValueIfBlankOrZero)
            {
                this.pnlValidateFullPartNumber.Visible = true;

                if (SourceRuleDef.ValidateFullPartNumber == 1)
                {
                    this.chbxValidateFullPartNumber.Checked = true;

                    // Colors the standard value at once. The part list is read here before the
                    // combo items are filled below.
                    this.ValidatePartNumber();
                }

                LoadPartNumberToCombobox(this.GetItemMasterPartNumbers());
            }

            return result;
        }

        /// <summary>
        /// Overridden method that saves information from the user inputs to the appropriate parts of the passed in rule definition. Please ensure to call
        /// AreRuleDetailsValid first from the using code to ensure correct and valid data is saved from the user inputs.
        /// </summary>
        /// <param name="SourceRuleDef">Source rule definition object</param>
        /// <param name="SaveErrors">The error manager that is updated with messages if the rule definition contains invalid data. If this occurs,
        /// then the rule should be considered invalid</param>
        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool result = true;

            // Visible is false whenever the panel or any ancestor is hidden, so validation is
            // saved as 1 only when the option is actually on screen and checked.
            if (this.chbxValidateFullPartNumber.Checked && this.chbxValidateFullPartNumber.Visible)
            {
                SourceRuleDef.ValidateFullPartNumber = 1;
            }
            else
            {
                SourceRuleDef.ValidateFullPartNumber = 0;
            }

            // Same as-cast as in LoadRuleDetails. The action object is changed in place.
            BOMRuleAction bomActionInformation = SourceRuleDef.ActionInformation as BOMRuleAction;

            // SelectedItem is dereferenced without a null test, so AreRuleDetailsValid's "action
            // option" check must have passed first. A string matching none of the constants leaves
            // Action unchanged.
            if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.SetValue)
            {
                bomActionInformation.Action = SRActions.SetValue;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.PlusEquals)
            {
                bomActionInformation.Action = SRActions.PlusEquals;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.MinusEquals)
            {
                bomActionInformation.Action = SRActions.MinusEquals;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.TimesEquals)
            {
                bomActionInformation.Action = SRActions.TimesEquals;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.DivideEquals)
            {
                bomActionInformation.Action = SRActions.DivideEquals;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.ConcatenateA2B)
            {
                bomActionInformation.Action = SRActions.ConcatenateToEnd;
            }
            else if (cbValueModificationType.SelectedItem.ToString() == ValueModificationTypes.ConcatenateB2A)
            {
                bomActionInformation.Action = SRActions.ConcatenateToBeginning;
            }

            // Every value source is reset so only the branch below survives. The IDs become -1,
            // which LoadRuleDetails reads as absent.
            bomActionInformation.StandardValue = "";
            bomActionInformation.LookupTable = null;
            bomActionInformation.LookupTableID = -1;
            bomActionInformation.VirtualFunction = null;
            bomActionInformation.VirtualFunctionID = -1;
            bomActionInformation.VirtualFunctionArgs = null;
            bomActionInformation.CustomValueFunction = null;
            bomActionInformation.CustomValueFunctionID = -1;

            if (radStandardValue.Checked)
            {
                bomActionInformation.StandardValue = cbxStandardValue.Text;
            }
            else if (radTableLookup.Checked)
            {
                if (cbxTableLookups.SelectedValue != null)
                {
                    // The string value of the table combo is parsed back to int. The display Key
                    // becomes the lookup's name.
                    bomActionInformation.LookupTableID = int.Parse(cbxTableLookups.SelectedValue.ToString());
                    bomActionInformation.LookupTable = new RuleLookup();
                    bomActionInformation.LookupTable.ID = bomActionInformation.LookupTableID;

                    bomActionInformation.LookupTable.Name = ((KeyValuePair<string, string>)(cbxTableLookups.SelectedItem)).Key;
                }
                else
                {
                    result = false;
                    SaveErrors.AddMessage("There is no table lookup selected.");
                }
            }
            else if (radFunctionLookup.Checked)
            {
                if (cbxFunctionLookups.SelectedValue != null)
                {
                    bomActionInformation.VirtualFunctionID = int.Parse(cbxFunctionLookups.SelectedValue.ToString());
                    // Built from the ID, the combo's display name, and a definition name fetched
                    // for that ID from the data access object.
                    bomActionInformation.VirtualFunction = new BOMVirtualFunction(
                        bomActionInformation.VirtualFunctionID,
                        ((KeyValuePair<string, string>)(cbxFunctionLookups.SelectedItem)).Key,
                        _dataAccess.GetBOMVirtualFunctionDefinitionName(bomActionInformation.VirtualFunctionID));

                    // Iteration in Data Grid View to set the values from the cell values.

                    bomActionInformation.VirtualFunctionArgs = new string[this.dgvLookupFunctionArguments.Rows.Count];

                    // One array slot per grid row, in row order, matching the position-based
                    // restore in LoadRuleDetails and the Load handler. Empty cells become
                    // string.Empty.
                    for (int i = 0; i < this.dgvLookupFunctionArguments.Rows.Count; i++)
                    {
                        object validObject = this.dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value;
                        string validArgument = (validObject == null) ? string.Empty : validObject.ToString();

                        bomActionInformation.VirtualFunctionArgs[i] = validArgument;

                        // Window Sizes and Location Position Functions behaviors [DecreaseWindowDimensionValue, IncreaseWindowDimensionValue].

                        if (bomActionInformation.VirtualFunction.FunctionName == "DecreaseWindowDimensionValue" && this.dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentName"].Value.ToString() == "Decrease Value" && validArgument.Length > 0)
                        {
                            double nDecreaseValue;

                            if (!double.TryParse(validArgument, out nDecreaseValue))
                            {
                                // A non-numeric Decrease Value blanks the grid cell and sets
                                // result false. The array slot already holds the text assigned
                                // above.
                                this.dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = "";

                                result = false;
                                SaveErrors.AddMessage("Decrease Value must be numeric.");
                                continue;
                            }
                        }

                        if (bomActionInformation.VirtualFunction.FunctionName == "IncreaseWindowDimensionValue" && dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentName"].Value.ToString() == "Increase Value" && validArgument.Length > 0)
                        {
                            double nIncreaseValue;

                            if (!double.TryParse(validArgument, out nIncreaseValue))
                            {
                                this.dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = "";

                                result = false;
                                SaveErrors.AddMessage("Increase Value must be numeric.");
                                continue;
                            }
                        }
                    }
                }
                else
                {
                    result = false;
                    SaveErrors.AddMessage("There is no function lookup selected.");
                }
            }
            else if (radCustomFunction.Checked)
            {
                if (cbxCustomFunctions.SelectedValue != null)
                {
                    // Direct int cast, since the custom function list stores int values.
                    bomActionInformation.CustomValueFunctionID = (int)cbxCustomFunctions.SelectedValue;
                    bomActionInformation.CustomValueFunction = new CustomFunction(bomActionInformation.CustomValueFunctionID, ((KeyValuePair<string, int>)(cbxCustomFunctions.SelectedItem)).Key, CustomFunctionTypes.ValueFunction);
                }
                else
                {
                    result = false;
                    SaveErrors.AddMessage("There is no custom function selected.");
                }
            }

            if (chkRoundResult.Checked)
            {
                bomActionInformation.RoundingDirection =
                    (RoundingDirectionsApplication)cbxRoundingDirection.SelectedValue;
                // double.Parse throws on text that is not numeric, so the precision check in
                // AreRuleDetailsValid has to run before this.
                bomActionInformation.RoundingPrecision = double.Parse(tbxRoundingPrecision.Text);
            }
            else
            {
                bomActionInformation.RoundingDirection = RoundingDirectionsApplication.None;
                bomActionInformation.RoundingPrecision = 0;
            }



            return result;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Keeps the direction combo and precision box enabled exactly when rounding is checked,
        /// then notifies listeners.
        /// </summary>
        protected virtual void OnRoundResultChanged()
        {
            if (chkRoundResult.Checked)
            {
                cbxRoundingDirection.Enabled = true;
                tbxRoundingPrecision.Enabled = true;
            }
            else
            {
                cbxRoundingDirection.Enabled = false;
                tbxRoundingPrecision.Enabled = false;
            }

            if (RoundResultChanged != null)
            {
                RoundResultChanged(this, new EventArgs());
            }
        }

        protected virtual void OnRoundingDirectionChanged()
        {
            if (RoundingDirectionChanged != null)
            {
                RoundingDirectionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnRoundingPrecisionChanged()
        {
            if (RoundingPrecisionChanged != null)
            {
                RoundingPrecisionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnValueModificationTypeChanged()
        {
            if (ValueModificationTypeChanged != null)
            {
                ValueModificationTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Runs for both radios in a switch, since CheckedChanged fires on the one being unchecked
        /// as well as the one being checked. It hides all four panels, shows the checked source's
        /// panel and runs that source's change hook.
        /// </summary>
        protected virtual void OnValueLookupTypeChanged()
        {
            pnlStandardValue.Visible = false;
            pnlTableLookup.Visible = false;
            pnlFunctionLookup.Visible = false;
            pnlCustomFunctions.Visible = false;

            if (radStandardValue.Checked)
            {
                pnlStandardValue.Visible = true;
                OnStandardValueChanged();
            }
            else if (radTableLookup.Checked)
            {
                pnlTableLookup.Visible = true;
                OnSelectedTableLookupChanged();
            }
            else if (radFunctionLookup.Checked)
            {
                pnlFunctionLookup.Visible = true;
                OnSelectedFunctionLookupChanged();
            }
            else if (radCustomFunction.Checked)
            {
                pnlCustomFunctions.Visible = true;
                OnSelectedCustomFunctionChanged();
            }

            if (ValueLookupTypeChanged != null)
            {
                ValueLookupTypeChanged(this, new EventArgs());
            }

            // The validate option shows only for a standard value on one of the three set-value
            // rule types, and is hidden for any other source. Hiding it also makes Save write 0.
            if (radStandardValue.Checked)
            {
                if (this.m_SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValue || this.m_SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValueIfBlank || this.m_SourceRuleDef.RuleType == SimpleRuleTypes.BOMSetValueIfBlankOrZero)
                {
                    this.pnlValidateFullPartNumber.Visible = true;
                }
            }
            else
            {
                this.pnlValidateFullPartNumber.Visible = false;
            }
        }

        protected virtual void OnStandardValueChanged()
        {
            if (StandardValueChanged != null)
            {
                StandardValueChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedTableLookupChanged()
        {
            if (SelectedTableLookupChanged != null)
            {
                SelectedTableLookupChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Rebuilds the argument grid for the selected function while keeping earlier entries by
        /// argument name. Example: switching between two functions that both have an argument named
        /// "Window" keeps its value if the new option list contains it.
        /// </summary>
        protected virtual void OnSelectedFunctionLookupChanged()
        {
            Dictionary<string, object> valuesBuffer = new Dictionary<string, object>();

            foreach (DataGridViewRow dr in dgvLookupFunctionArguments.Rows)
            {
                if (dr.Cells["clmArgumentValue"].Value != null)
                {
                    // Only non-null cells are buffered, keyed by argument name. A value survives a
                    // function change only where the new function has an argument with the same
                    // name.
                    valuesBuffer.Add(dr.Cells["clmArgumentName"].Value.ToString(), dr.Cells["clmArgumentValue"].Value);
                }
            }

            // Clearing the bound list removes every grid row. The rows then come back from the
            // parameters the data access object returns for the selected function ID.
            this.CurrentAvailableFunctionParameters.Clear();

            if (cbxFunctionLookups.SelectedValue != null)
            {
                foreach (KeyValuePair<string, string[]> kvpInfo in _dataAccess.GetBOMVirtualFunctionParameters(cbxFunctionLookups.SelectedValue.ToString()))
                {
                    CurrentAvailableFunctionParameters.Add(new KeyValuePair<string, BindingList<string>>(kvpInfo.Key, new BindingList<string>(kvpInfo.Value)));
                }

                foreach (DataGridViewRow drvRow in dgvLookupFunctionArguments.Rows)
                {
                    // Rows with options get a combo cell bound to their list and default to the
                    // first option, so the cell never holds a value outside the list.
                    if (((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[drvRow.Index].DataBoundItem).Value.Count > 0)
                    {
                        ((DataGridViewComboBoxCell)(drvRow.Cells["clmArgumentValue"])).DataSource =
                            ((KeyValuePair<string, BindingList<string>>)
                                dgvLookupFunctionArguments.Rows[drvRow.Index].DataBoundItem).Value;

                        if (((DataGridViewComboBoxCell)(drvRow.Cells["clmArgumentValue"])).Items.Count > 0)
                        {
                            ((DataGridViewComboBoxCell)(drvRow.Cells["clmArgumentValue"])).Value =
                                ((DataGridViewComboBoxCell)(drvRow.Cells["clmArgumentValue"])).Items[0];
                        }
                    }
                    else
                    {
                        // A parameter with an empty option list gets its combo cell replaced by a
                        // plain text cell, so the user can type any value.
                        drvRow.Cells["clmArgumentValue"] = new DataGridViewTextBoxCell();
                    }
                }

                // Buffered values are put back by matching argument name. A value not in the row's
                // option list is skipped, leaving the first-option default in place.
                foreach (KeyValuePair<string, object> kvpValue in valuesBuffer)
                {
                    foreach (DataGridViewRow drvRow in this.dgvLookupFunctionArguments.Rows)
                    {
                        if (kvpValue.Key == drvRow.Cells["clmArgumentName"].Value.ToString())
                        {
                            if (((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[drvRow.Index].DataBoundItem).Value.Count > 0)
                            {
                                if (!((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[drvRow.Index].DataBoundItem).Value.Contains(kvpValue.Value.ToString()))
                                {
                                    break;
                                }

                                drvRow.Cells["clmArgumentValue"].Value = kvpValue.Value;
                            }
                            else
                            {
                                drvRow.Cells["clmArgumentValue"].Value = kvpValue.Value;
                            }

                            break;
                        }
                    }
                }


            }

            if (SelectedFunctionLookupChanged != null)
            {
                SelectedFunctionLookupChanged(this, new EventArgs());
            }
        }

        protected virtual void OnSelectedCustomFunctionChanged()
        {
            if (SelectedCustomFunctionChanged != null)
            {
                SelectedCustomFunctionChanged(this, new EventArgs());
            }
        }

        protected virtual void OnFunctionLookupArgumentValueChanged()
        {
            if (FunctionLookupArgumentValueChanged != null)
            {
                FunctionLookupArgumentValueChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// The current table selection is remembered before the handlers run, because they may
        /// change the bound list, and is reselected afterwards. SelectedValue is a string here
        /// since the table values are strings.
        /// </summary>
        protected virtual void OnAddEditTableLookupClicked()
        {
            string selectedID = null;

            if (cbxTableLookups.SelectedValue is string)
            {
                selectedID = (string)cbxTableLookups.SelectedValue;
            }

            if (AddEditTableLookupClicked != null)
            {
                AddEditTableLookupClicked(this, new EventArgs());
            }

            if (selectedID != null)
            {
                cbxTableLookups.SelectedValue = selectedID;
            }
        }

        #endregion

        #region GUI Event Handlers

        private void chkRoundResult_CheckedChanged(object sender, EventArgs e)
        {
            OnRoundResultChanged();
        }

        private void radStandardValue_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        private void radTableLookup_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        private void radFunctionLookup_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        private void radCustomFunction_CheckedChanged(object sender, EventArgs e)
        {
            OnValueLookupTypeChanged();
        }

        private void cbxTableLookups_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedTableLookupChanged();
        }

        private void cbxFunctionLookups_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedFunctionLookupChanged();
        }

        private void cbxCustomFunctions_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedCustomFunctionChanged();
        }



        /// <summary>
        /// Rebuilds the grid once the control loads, which resets option cells to their first item,
        /// then reapplies the arguments kept by LoadRuleDetails by position. Counts must match, and
        /// option values not in the list become null.
        /// </summary>
        private void BOMValueActionControl_Load(object sender, EventArgs e)
        {
            OnSelectedFunctionLookupChanged();

            if (oLoadedValues != null && this.dgvLookupFunctionArguments.Rows.Count == oLoadedValues.Length)
            {
                for (int i = 0; i < this.dgvLookupFunctionArguments.Rows.Count; i++)
                {
                    if (((KeyValuePair<string, BindingList<string>>)this.dgvLookupFunctionArguments.Rows[i].DataBoundItem).Value.Count > 0)
                    {
                        if (((KeyValuePair<string, BindingList<string>>)this.dgvLookupFunctionArguments.Rows[i].DataBoundItem).Value.Contains(oLoadedValues[i].ToString()))
                        {
                            dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = oLoadedValues[i];
                        }
                        else
                        {
                            dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = null;
                        }
                    }
                    else
                    {
                        dgvLookupFunctionArguments.Rows[i].Cells["clmArgumentValue"].Value = oLoadedValues[i];
                    }
                }
            }
        }
        private void cbxRoundingDirection_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnRoundingDirectionChanged();
        }
        /// <summary>
        /// When the first argument of a question-to-value function changes, the option list of the
        /// second argument is replaced with the questions for the chosen entry. Example: choosing a
        /// window in row 0 of "Get Question Float Value (Window)" refills row 1.
        /// </summary>
        private void dgvLookupFunctionArguments_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {

            // Check if the selected lookup function is one of the functions where the value input should be based on the selected question.
            //      Example, question to value functions : "Get Win Float Value (Window)"
            if (cbxFunctionLookups.SelectedValue != null && dgvLookupFunctionArguments[e.ColumnIndex, e.RowIndex].Value != null && e.RowIndex == 0 && dgvLookupFunctionArguments[e.ColumnIndex, e.RowIndex] is DataGridViewComboBoxCell)
            {
                // Acts only when row 0 is a combo cell whose new value is one of its own items,
                // which excludes free-text rows and stale values.
                if (((DataGridViewComboBoxCell)(dgvLookupFunctionArguments[e.ColumnIndex, e.RowIndex])).Items.Contains(
                    dgvLookupFunctionArguments[e.ColumnIndex, e.RowIndex].Value))
                {
                    // The switch compares the function's display name (the combo Key), not its ID.
                    KeyValuePair<string, string> value = (KeyValuePair<string, string>)(cbxFunctionLookups.SelectedItem);
                    string selectedLookupFunc = value.Key;
                    string selectedQuestion = dgvLookupFunctionArguments[e.ColumnIndex, e.RowIndex].Value.ToString();
                    string parameterName = string.Empty;

                    // UPD: In case the function type is a question to value type.
                    switch (selectedLookupFunc)
                    {
                        case "Get Question Current Answer Display Name (Window)":
                        case "Get Question String Value (Window)":
                        case "Get Question Float Value (Window)":
                        case "Get Question Current Answer Backend Name (Window)":
                        case "Get Wrapping Question Current Answer Display Name":
                        case "Get Wrapping Question Current Answer Backend Name":
                        case "Get Wrapping Question Float Value":
                            parameterName = dgvLookupFunctionArguments.Rows[1].Cells["clmArgumentName"].Value.ToString();


                            // The options come from GetQuestionsForGroup for this function and the
                            // value chosen in row 0.
                            var dropDowns = new BindingList<string>(_dataAccess.GetQuestionsForGroup(selectedLookupFunc, selectedQuestion));
                            // The bound pair for row 1 is removed and a new pair with the same
                            // argument name is added, so the grid rows are rebuilt from the
                            // parameter list.
                            CurrentAvailableFunctionParameters.Remove((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[1].DataBoundItem);
                            CurrentAvailableFunctionParameters.Add(new KeyValuePair<string, BindingList<string>>(parameterName, dropDowns));

                            DataGridViewComboBoxCell dgvrRow = (DataGridViewComboBoxCell)dgvLookupFunctionArguments[e.ColumnIndex, 1];

                            dgvrRow.DataSource = ((KeyValuePair<string, BindingList<string>>)dgvLookupFunctionArguments.Rows[1].DataBoundItem).Value;

                            if (dgvrRow.Items.Count > 0)
                            {
                                // Setting row 1's value raises CellValueChanged again, but that
                                // call leaves the block because its row index is not 0. It only
                                // reaches the notification at the end.
                                dgvrRow.Value = dgvrRow.Items[0];
                            }
                            break;

                    }
                }

            }

            // Listeners are notified for every cell change, including ones that do not touch the
            // question lists.
            OnFunctionLookupArgumentValueChanged();
        }

        /// <summary>
        /// Precision listeners are notified only after the text box passes validation, usually when
        /// focus leaves it, not on every keystroke.
        /// </summary>
        private void tbxRoundingPrecision_Validated(object sender, EventArgs e)
        {
            OnRoundingPrecisionChanged();
        }

        private void tbxRoundingPrecision_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        private void btnAddEditTableLookups_Click(object sender, EventArgs e)
        {
            OnAddEditTableLookupClicked();
        }

        private void cbValueModificationType_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnValueModificationTypeChanged();
        }

        /// <summary>
        /// The grid reuses its editing combo, so the handler is detached before it is attached.
        /// This keeps at most one subscription however many times editing starts.
        /// </summary>
        private void dgvLookupFunctionArguments_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            ComboBox cb = e.Control as ComboBox;
            if (cb != null)
            {
                // attach the event
                cb.SelectedValueChanged -= DataGridComboBox_SelectionChanged;
                cb.SelectedValueChanged += DataGridComboBox_SelectionChanged;
            }
        }

        /// <summary>
        /// Copies the dropdown choice into the first selected cell straight away, so
        /// CellValueChanged and the question refill run without waiting for the edit to commit.
        /// </summary>
        private void DataGridComboBox_SelectionChanged(object sender, EventArgs e)
        {
            // catch the change event, then assign the selected value to the selected datagridview cell
            if (((ComboBox)sender).SelectedValue != null)
            {
                dgvLookupFunctionArguments.SelectedCells[0].Value = ((ComboBox)sender).SelectedValue;
            }
        }

        private void chbxValidateFullPartNumber_CheckedChanged(object sender, EventArgs e)
        {
            this.ValidatePartNumber();
        }

        /// <summary>
        /// Colors the standard value OrangeRed when validation is checked and the text is not an
        /// exact entry in the part set, otherwise White. Example: text "ABC-1" with the set lacking
        /// it turns red.
        /// </summary>
        private void ValidatePartNumber()
        {
            if (this.chbxValidateFullPartNumber.Checked && !this.GetItemMasterPartNumbers().Contains(this.cbxStandardValue.Text.ToString()))
            {
                this.cbxStandardValue.BackColor = Color.OrangeRed;
            }
            else
            {
                this.cbxStandardValue.BackColor = Color.White;
            }
        }

        /// <summary>
        /// The first call fetches the set from the data access object. Later calls return the
        /// cached instance.
        /// </summary>
        private HashSet<string> GetItemMasterPartNumbers()
        {
            if (this._partNumbers == null)
            {
                this._partNumbers = this._dataAccess.GetPartNumbers();
            }

            return this._partNumbers;
        }

        private void cbxStandardValue_SelectedValueChanged(object sender, EventArgs e)
        {
            this.ValidatePartNumber();
        }

        /// <summary>
        /// Every keystroke notifies standard-value listeners and rechecks the part number.
        /// </summary>
        private void cbxStandardValue_TextChanged(object sender, EventArgs e)
        {
            this.OnStandardValueChanged();
            this.ValidatePartNumber();
        }

        #endregion
    }
}
