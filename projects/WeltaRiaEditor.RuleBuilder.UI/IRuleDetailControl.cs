/*
 * Contract for a control that edits one kind of rule detail: it loads details from a rule
 * definition, validates them and saves them back.
 */
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public interface IRuleDetailControl
    {
        RuleDetailControlTypes Type { get; }
        /// <summary>
        /// Each method returns a bool and takes its error manager by ref, so an implementation may
        /// replace the caller's manager instance as well as add to it.
        /// </summary>
        bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors);
        bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors);
        bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors);
        void ReloadCustomFunctions();
    }
}
