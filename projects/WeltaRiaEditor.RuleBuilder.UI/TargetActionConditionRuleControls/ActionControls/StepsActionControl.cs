/*
 * Lets a rule's action pick one step set from a drop-down bound to a list of name/ID pairs, and
 * moves that choice between the control and the rule's ActionInformation.StepSetID. Callers fill
 * AvailableSteps first. LoadRuleDetails then selects the stored ID only if the list contains it,
 * AreRuleDetailsValid requires a selection, and SaveDetailsToRule writes the selected ID back.
 * Each of these three methods adds a message to the error manager it is given and returns false
 * when it fails.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.NameValue;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class StepsActionControl : BaseControl
    {
        /// <summary>
        /// The drop-down is bound to this same instance, so items added to or removed from it show
        /// up in cbxStepSet without rebinding.
        /// </summary>
        public BindingList<KeyValuePair<string, int>> oAvailableSteps = new BindingList<KeyValuePair<string, int>>();

        public StepsActionControl()
        {
            InitializeComponent();
            cbxStepSet.DisplayMember = "Key";
            cbxStepSet.ValueMember = "Value";

            cbxStepSet.DataSource = AvailableSteps;
        }

        /// <summary>
        /// Represents the available steps in the editor.  Key matches the Step Name, Value matches Step ID
        /// </summary>
        public BindingList<KeyValuePair<string, int>> AvailableSteps
        {
            get { return oAvailableSteps; }
        }


        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool retVal = false;

            if (cbxStepSet.SelectedValue == null)
            {
                ValidationErrors.AddMessage(Strings.NeedToSelectSteps);
            }
            else
            {
                retVal = true;
            }

            return retVal;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool retVal = false;
          
            // A null StepSetID is an error only when RuleID is above zero; with RuleID 0 or less
            // the rule is treated as new and loads successfully with nothing selected.
            if (SourceRuleDef.ActionInformation.StepSetID != null)
            {
                int steps = SourceRuleDef.ActionInformation.StepSetID.Value;

                //ensure step id exists.
                foreach (KeyValuePair<string, int> step in cbxStepSet.Items)
                {
                    // The search runs over cbxStepSet.Items, so AvailableSteps must be filled
                    // before loading; for example, StepSetID 7 against items with values 3 and 7
                    // matches the second item, and 7 is selected.
                    if (step.Value == steps)
                    {
                        retVal = true;
                        break;
                    }
                }

                //if so, set the steps id.
                if (retVal)
                {
                    cbxStepSet.SelectedValue = steps;
                }
                else
                    LoadErrors.AddMessage(string.Format(Strings.StepsIdNotFound, steps));
            }
            else if (SourceRuleDef.RuleID > 0)
            {
                LoadErrors.AddMessage(Strings.StepNotSpecifiedForRule);
            }
            else
            {
                retVal = true;
            }

            return retVal;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool retVal = false;
            //should always be selected.
            if (cbxStepSet.SelectedValue != null)
            {
                // AreRuleDetailsValid applies the same non-null check, so a validated control
                // always reaches this branch.
                SourceRuleDef.ActionInformation.StepSetID = (int)cbxStepSet.SelectedValue;
                retVal = true;
            }
            else
            {
                SaveErrors.AddMessage(Strings.NoStepsSelected);
            }

            return retVal;
        }
    }
}
