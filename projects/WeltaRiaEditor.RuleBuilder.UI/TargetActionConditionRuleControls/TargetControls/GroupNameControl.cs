/*
 * Edits a rule's group-name target and, for price-modifier rules only, a price modification type
 * picked from a drop-down list. LoadRuleDetails first calls Initialize to show or hide the
 * drop-down and refill it. It then copies the rule's group name into the text box and selects the
 * matching drop-down entry. SaveDetailsToRule writes both values back and clears the target
 * question. AreRuleDetailsValid reads RuleHasConditions to decide whether a price-modifier rule
 * must have a set type.
 */
using System;
using System.Linq;
using System.Windows.Forms;

using WeltaRiaEditor.PKToolsBusinessLogic;
using TormeVex;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    public partial class GroupNameControl : BaseControl
    {
        // Constructors
        public GroupNameControl()
        {
            this.InitializeComponent();
        }


        // Properties
        public override RuleDetailControlTypes Type { get { return RuleDetailControlTypes.Target; } }

        /// <summary>
        /// Set from outside this control; when false, a price-modifier rule passes validation even
        /// with no type chosen.
        /// </summary>
        public Boolean RuleHasConditions { get; set; }


        // Methods
        private void Initialize(RuleDefinition rule)
        {
            if (rule.RuleType == SimpleRuleTypes.PriceModifier)
            {
                this.lblPriceModType.Visible = true;
                this.cboModType.Visible = true;
                // Clearing first keeps repeated loads from adding the same entries again.
                this.cboModType.Items.Clear();
                // One entry a type: the generator's names for some are aliases sharing their value.
                foreach (PriceModTypes type in Enum.GetValues(typeof(PriceModTypes)).Cast<PriceModTypes>().Distinct())
                {
                    // The two sum types are never offered, so a rule already holding one loads
                    // with no selection.
                    if (type != PriceModTypes.SumOfItems && type != PriceModTypes.SumOfItemsOrMsrp)
                    {
                        // Each value is wrapped with the business-logic string resources before it
                        // is added; the wrapper is cast back to the enum wherever a selection is
                        // read.
                        EnumUIWrapper<PriceModTypes> priceModTypeWrapper = new EnumUIWrapper<PriceModTypes>(type, PKToolsBusinessLogic.Strings.ResourceManager);
                        this.cboModType.Items.Add(priceModTypeWrapper);
                    }
                }
            }
            else
            {
                this.lblPriceModType.Visible = false;
                this.cboModType.Visible = false;
            }
        }

        public override Boolean LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            Boolean returnVal = true;

            this.Initialize(SourceRuleDef);

            this.txtGroupName.Text = SourceRuleDef.GroupName;

            // cboModTypes
            foreach (Object obj in this.cboModType.Items)
            {
                // The loop stops at the first match; when nothing matches, the freshly refilled
                // list keeps no selection.
                if (SourceRuleDef.PriceModType.Equals((PriceModTypes)(EnumUIWrapper<PriceModTypes>)obj))
                {
                    this.cboModType.SelectedItem = obj;
                    break;
                }
            }

            return returnVal;
        }

        public override Boolean SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            Boolean returnVal = true;
            SourceRuleDef.GroupName = this.txtGroupName.Text;
            // Only a price-modifier rule with a selection overwrites PriceModType; otherwise the
            // rule keeps its current value.
            if (SourceRuleDef.RuleType == SimpleRuleTypes.PriceModifier && this.cboModType.SelectedItem != null)
            {
                SourceRuleDef.PriceModType = (PriceModTypes)(EnumUIWrapper<PriceModTypes>)this.cboModType.SelectedItem;
            }
            // This target uses a group name, so any question target is cleared on every save.
            SourceRuleDef.ActionInformation.TargetQuestion = null;
            return returnVal;
        }

        public override Boolean AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            Boolean returnVal = true;

            if (SourceRuleDef.RuleType == SimpleRuleTypes.PriceModifier)
            {
                if (this.RuleHasConditions)
                {
                    // Both an empty selection and NotSet count as a missing type.
                    if ((this.cboModType.SelectedItem == null) || ((PriceModTypes)(EnumUIWrapper<PriceModTypes>)this.cboModType.SelectedItem == PriceModTypes.NotSet))
                    {
                        ValidationErrors.AddMessage(Strings.PriceModeTypeRequiredForPricingGroups);
                        returnVal = false;
                    }
                }
            }

            return returnVal;
        }
    }
}
