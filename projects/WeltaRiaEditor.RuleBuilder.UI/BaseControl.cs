using System.Windows.Forms;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls
{
    /// <summary>
    /// The base of the rule details' target, action and condition controls: each loads its part
    /// of a rule, checks it and saves it back. A control with nothing of its own to load, check or
    /// save succeeds.
    /// </summary>
    public class BaseControl : UserControl, IRuleDetailControl
    {
        public virtual RuleDetailControlTypes Type { get { return RuleDetailControlTypes.NotSpecified; } }

        public virtual bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            return true;
        }

        public virtual bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            return true;
        }

        public virtual bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            return true;
        }

        public virtual void ReloadCustomFunctions()
        {
        }
    }
}
