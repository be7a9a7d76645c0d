/*
 * Lets the user pick one parameter of a drawing parametric as the target of a
 * SetDrawingParameterValue rule. The caller fills the choices through SetSourceParametric, which
 * copies the parametric's parameters into the BindingList behind the combo box. That has to happen
 * before LoadRuleDetails so the stored parameter ID can be matched. The combo box itself holds the
 * selection: GetSelectedParameter reads it, SaveDetailsToRule stores it on the
 * SetParameterValueDrawingRuleAction, and each selection change raises
 * SelectedDrawingParameterChanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    public partial class DrawingParameterTargetControl : BaseControl
    {
        #region Member Variables
        private BindingList<DrawingParametricParameter> oAvailableDrawingParameters = new BindingList<DrawingParametricParameter>();
        #endregion
        public event EventHandler SelectedDrawingParameterChanged;

        public DrawingParameterTargetControl()
        {
            this.InitializeComponent();
            cbxDrawingParameter.DisplayMember = "Name";
            cbxDrawingParameter.ValueMember = "ID";
            // Items show Name and are matched by ID through SelectedValue, which LoadRuleDetails
            // relies on.
            cbxDrawingParameter.DataSource = oAvailableDrawingParameters;
        }

        #region Public Properties

        public override RuleDetailControlTypes Type
        {
            get
            {
                return RuleDetailControlTypes.Target;
            }
        }

        #endregion

        #region Public Routines

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool bValid = true;

            // This is the only place an empty selection is reported; SaveDetailsToRule does not
            // require one.
            if (cbxDrawingParameter.SelectedItem == null)
            {
                ValidationErrors.AddMessage(Strings.SelectDrawingParameterAsTarget);
                bValid = false;
            }

            return bValid;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bLoaded = true;
            SetParameterValueDrawingRuleAction oParameterRuleAction = SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction;

            // The rule type, not the result of the cast, decides whether the action is treated as
            // a parameter action.
            if (SourceRuleDef.RuleType == SimpleRuleTypes.SetDrawingParameterValue)
            {
                // There are three outcomes: a stored parameter is selected by ID; no parameter
                // with a ParameterLookupTableID of 0 is a load error; no parameter with a nonzero
                // ParameterLookupTableID loads successfully and leaves the selection as it is.
                if (oParameterRuleAction.DrawingParameter != null)
                {
                    cbxDrawingParameter.SelectedValue = oParameterRuleAction.DrawingParameter.ID;
                }
                else if (oParameterRuleAction.ParameterLookupTableID == 0)
                {
                    bLoaded = false;
                    LoadErrors.AddMessage(Strings.NotSetDrawingParameterValueForRule);
                }
            }
            else
            {
                bLoaded = false;
                LoadErrors.AddMessage(Strings.InvalidRuleTypeForDrawingParameterTarget);
            }

            return bLoaded;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bSaved = true;
            SetParameterValueDrawingRuleAction oParameterRuleAction = SourceRuleDef.ActionInformation as SetParameterValueDrawingRuleAction;

            if (SourceRuleDef.RuleType == SimpleRuleTypes.SetDrawingParameterValue)
            {
                try
                {
                    // GetSelectedParameter returns null when nothing is selected, so this can
                    // clear the action's parameter; any exception here becomes a save error
                    // instead of propagating.
                    oParameterRuleAction.DrawingParameter = GetSelectedParameter();
                }
                catch (Exception lException)
                {
                    bSaved = false;
                    SaveErrors.AddMessage("An error occured while looking up the selected parameter to save.  " + lException.Message);
                }
            }
            else
            {
                bSaved = false;
                SaveErrors.AddMessage("The rule type being save to is not valid for a drawing parameter target.");
            }

            return bSaved;
        }
        public void SetSourceParametric(DrawingParametric parametric)
        {
            // Each call replaces the whole list, and a null parametric leaves it empty, which also
            // empties the combo box.
            oAvailableDrawingParameters.Clear();
            if (parametric != null)
            {
                foreach (DrawingParametricParameter oFunction in parametric.Parameters)
                {
                    oAvailableDrawingParameters.Add(oFunction);
                }
            }
        }
        public DrawingParametricParameter GetSelectedParameter()
        {
            // This is a cast of SelectedItem, so it is null when the list is empty or nothing is
            // chosen.
            return (DrawingParametricParameter)cbxDrawingParameter.SelectedItem;
        }
        #endregion

        #region Private Routines

        protected virtual void OnSelectedDrawingParameterChanged()
        {
            if(SelectedDrawingParameterChanged != null)
            {
                SelectedDrawingParameterChanged(this, new EventArgs());
            }
        }
        private void cbxDrawingParameter_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This can also fire when SetSourceParametric changes the list and the selection
            // moves, not only on picks by the user.
            OnSelectedDrawingParameterChanged();
        }
        #endregion
    }
}
