/*
 * Lets a pricing rule's action pick a target price book from a drop-down bound to a list of
 * name/ID pairs, and copies that ID between the control and the rule's PricingRuleAction. A
 * SelectedPriceBookChanged event is raised on each change of the drop-down's selection so a host
 * can react to it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.NameValue;



namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class SwitchPriceBookControl : BaseControl
    {
        public event EventHandler SelectedPriceBookChanged;
        /// <summary>
        /// The drop-down binds to this instance, so callers fill it before LoadRuleDetails sets the
        /// selection.
        /// </summary>
        public BindingList<NameID> oAvailablePriceBookIDs = new BindingList<NameID>();
        public SwitchPriceBookControl()
        {
            InitializeComponent();

            cbxPriceBooks.DisplayMember = "Name";
            cbxPriceBooks.ValueMember = "ID";
            cbxPriceBooks.DataSource = AvailablePriceBookIDs;
        }

        public int SelectedPriceBookID
        {
            get
            {
                // -1 stands for no selection, for example while the list is empty.
                return (cbxPriceBooks.SelectedValue != null ? (int)cbxPriceBooks.SelectedValue : -1);
            }
        }

        public BindingList<NameID> AvailablePriceBookIDs
        {
            get { return oAvailablePriceBookIDs; }
        }

        public override RuleDetailControlTypes Type
        {
            get { return RuleDetailControlTypes.Action; }
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            bool retVal = true;

            if (cbxPriceBooks.SelectedValue == null)
            {
                ValidationErrors.AddMessage(Strings.NoPriceBookSelected);
               retVal = false;
            }
            return retVal;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool retVal = true;
           // Load casts ActionInformation to PricingRuleAction and sets its stored ID as the
           // selected value. It returns true in every case and adds no load errors.
           cbxPriceBooks.SelectedValue = ((PricingRuleAction)SourceRuleDef.ActionInformation).TargetPriceBookID;

            return retVal;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool retVal = true;

            // Saving needs a selection and reports the same NoPriceBookSelected message that
            // validation uses.
            if (cbxPriceBooks.SelectedValue != null)
            {
                ((PricingRuleAction) (SourceRuleDef.ActionInformation)).TargetPriceBookID = (int)cbxPriceBooks.SelectedValue;
            }
            else
            {
                retVal = false;
                SaveErrors.AddMessage(Strings.NoPriceBookSelected);
            }

            return retVal;
        }

        protected virtual void OnSelectedPriceBookChanged()
        {
            if (SelectedPriceBookChanged != null)
                SelectedPriceBookChanged(this, new EventArgs());
        }

        private void cbxPriceBooks_SelectedIndexChanged(object sender, EventArgs e)
        {
            OnSelectedPriceBookChanged();
        }
    }
}
