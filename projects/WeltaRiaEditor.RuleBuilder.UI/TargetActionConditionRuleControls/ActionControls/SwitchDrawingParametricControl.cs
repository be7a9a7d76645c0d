/*
 * Edits a switch-drawing-parametric action, letting the user choose either a standard drawing
 * parametric from one drop-down or a custom value function from another. Two radio buttons decide
 * which panel is shown and which value is used. Initialize must supply the data access object
 * before ReloadCustomFunctions runs or a standard-value save happens, since both call it.
 * ReloadCustomFunctions fills the custom-function list that LoadRuleDetails searches, so it has to
 * run before a rule with a custom function is loaded. Load and save require the rule type
 * SwitchDrawingParametric and treat a CustomValueFunctionID of 0 as meaning the standard value is
 * in use.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class SwitchDrawingParametricControl : BaseControl
    {
        private IEditorDataAccess _dataAccess;
        
        public event EventHandler SelectedDrawingParametricChanged;

        /// <summary>
        /// cbxDrawingParametrics is bound to this instance, so changes to it appear in the
        /// drop-down directly.
        /// </summary>
        public BindingList<NameID> oAvailableDrawingParametrics = new BindingList<NameID>();

        public SwitchDrawingParametricControl()
        {
            InitializeComponent();

            cbxDrawingParametrics.DisplayMember = "Name";
            cbxDrawingParametrics.ValueMember = "ID";
            cbxDrawingParametrics.DataSource = AvailableDrawingParametrics;

            cboCustomFunction.DisplayMember = "Key";
            cboCustomFunction.ValueMember = "Value";
            // The custom-function drop-down gets its own empty BindingList here.
            // ReloadCustomFunctions later casts DataSource back to that exact type and refills it
            // in place, so a DataSource of any other type would make that cast fail.
            cboCustomFunction.DataSource = new BindingList<KeyValuePair<string, int>>();
        }

        public void Initialize(IEditorDataAccess dataAccess) 
        {
            _dataAccess = dataAccess;
        }

        public int SelectedDrawingParametricID
        {
            get
            {
                // Returns -1 when nothing is selected, for example while
                // AvailableDrawingParametrics is empty.
                return (cbxDrawingParametrics.SelectedValue != null ? (int) cbxDrawingParametrics.SelectedValue : -1);
            }
        }

        public BindingList<NameID> AvailableDrawingParametrics
        {
            get { return oAvailableDrawingParametrics; }
        }

        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        public override void ReloadCustomFunctions()
        {
            // The current choice is read before Clear, because emptying the bound list leaves no
            // item selected. Only IDs above zero are restored, so -1 or 0 leaves nothing
            // reselected.
            var selectedID = -1;
            if (cboCustomFunction.SelectedValue != null)
            {
                selectedID = (int)cboCustomFunction.SelectedValue;
            }

            var theDataSource = (BindingList<KeyValuePair<string, int>>)cboCustomFunction.DataSource;
            theDataSource.Clear();
            // Functions of type Drawing_Parametric_Value are fetched with 0 as the second
            // argument. If the earlier selected ID, say 12, is in the new list, that item is
            // selected again as soon as it is added.
            foreach (var currentFunction in _dataAccess.GetCustomFunctions(CustomFunctionTypes.Drawing_Parametric_Value, 0))
            {
                theDataSource.Add(currentFunction);
                if (selectedID > 0 && currentFunction.Value == selectedID)
                {
                    cboCustomFunction.SelectedItem = currentFunction;
                }
            }
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool retVal = true;
            
            // Only the drop-down that matches the checked radio button is tested, so a leftover
            // selection in the hidden one has no effect.
            if (optCustomFunction.Checked)
            {
                if (cboCustomFunction.SelectedValue == null)
                {
                    ValidationErrors.AddMessage("Need to select a custom value function from the drop down.");
                    retVal = false;
                }
            }
            else
            {
                if (cbxDrawingParametrics.SelectedValue == null)
                {
                    ValidationErrors.AddMessage("Need to select a drawing parametric from the drop down.");
                    retVal = false;
                }
            }

            return retVal;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool retVal = true;
            
            // The action is read as SetParametricDrawingRuleAction and used only when the rule
            // type is SwitchDrawingParametric. Any other rule type just records an error and
            // returns false.
            SetParametricDrawingRuleAction realAction = SourceRuleDef.ActionInformation as SetParametricDrawingRuleAction;
            if (SourceRuleDef.RuleType == SimpleRuleTypes.SwitchDrawingParametric)
            {
                // A non-zero CustomValueFunctionID selects the custom path. The ID must be among
                // the items ReloadCustomFunctions placed in cboCustomFunction; otherwise an error
                // is added, while the custom radio button stays checked.
                if (realAction.CustomValueFunctionID != 0)
                {
                    optCustomFunction.Checked = true;

                    var functionID = realAction.CustomValueFunctionID;
                    bool foundFunction = false;
                    foreach (KeyValuePair<string, int> kvpair in cboCustomFunction.Items)
                    {
                        if (kvpair.Value == functionID)
                        {
                            cboCustomFunction.SelectedItem = kvpair;
                            foundFunction = true;
                            break;
                        }
                    }

                    if (foundFunction == false)
                    {
                        retVal = false;
                        LoadErrors.AddMessage(Strings.RuleCustomValueFunctionNotExist);
                    }
                }
                else
                {
                    optStandardValue.Checked = true;
                    if (realAction.DrawingParametric != null)
                    {
                        cbxDrawingParametrics.SelectedValue = realAction.DrawingParametric.ID;
                    }
                    else
                    {
                        retVal = false;
                        LoadErrors.AddMessage(Strings.NoParametricAvailableForRule);
                    }
                }
            }
            else
            {
                retVal = false;
                LoadErrors.AddMessage(Strings.RuleTypeDoesNotMatchSwitchDrawingControlExpected);
            }
            return retVal;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool retVal = true;
            

            SetParametricDrawingRuleAction realAction = SourceRuleDef.ActionInformation as SetParametricDrawingRuleAction;
            if (SourceRuleDef.RuleType == SimpleRuleTypes.SwitchDrawingParametric)
            {
                // AreRuleDetailsValid requires a selection on this path. Convert.ToInt32 maps a
                // null value to 0, which is the ID that LoadRuleDetails treats as the standard
                // value.
                if (optCustomFunction.Checked)
                {
                   realAction.DrawingParametric = null;
                   realAction.CustomValueFunctionID = Convert.ToInt32(cboCustomFunction.SelectedValue);
                   // The stored CustomFunction takes its name from the drop-down's displayed text
                   // for the chosen item.
                   realAction.CustomValueFunction = new CustomFunction(realAction.CustomValueFunctionID, cboCustomFunction.Text,
                                                                        CustomFunctionTypes.Drawing_Parametric_Value);
                }
                else
                {
                    // The standard path fetches the full parametric by the selected ID and clears
                    // both custom-function fields, so only one of the two choices is set on the
                    // action.
                    realAction.DrawingParametric = _dataAccess.GetDrawingParametric(SelectedDrawingParametricID);
                    realAction.CustomValueFunctionID = 0;
                    realAction.CustomValueFunction = null;
                }
                

            }
            else
            {
                retVal = false;
                SaveErrors.AddMessage("The rule type doesn't match a type the switch drawing parametic can save to.");
            }


            return retVal;
        }

        protected virtual void OnSelectedDrawingParametricChanged()
        {
            if (SelectedDrawingParametricChanged != null)
                SelectedDrawingParametricChanged(this, new EventArgs());
        }

        /// <summary>
        /// SelectedIndexChanged also fires for selection changes made in code, such as
        /// LoadRuleDetails setting SelectedValue, so subscribers see those changes too.
        /// </summary>
        private void cbxDrawingParametrics_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedDrawingParametricChanged();
        }

        private void optStandardValue_CheckedChanged(object sender, EventArgs e)
        {
            OnStandardCustomChanged();
        }

        private void optCustomFunction_CheckedChanged(object sender, EventArgs e)
        {
            OnStandardCustomChanged();
        }

        /// <summary>
        /// Both radio buttons call this when either one changes, so it runs twice per switch. It
        /// reads only optCustomFunction.Checked, so the second call gives the same result.
        /// </summary>
        private void OnStandardCustomChanged()
        {
            if (optCustomFunction.Checked)
            {
                pnlCustomFunction.Visible = true;
                pnlStandardValue.Visible = false;
            }
            else
            {
                pnlStandardValue.Visible = true;
                pnlCustomFunction.Visible = false;
            }
        }
    }
}
