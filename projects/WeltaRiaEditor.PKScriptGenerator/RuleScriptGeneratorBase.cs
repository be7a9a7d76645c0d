namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>The base of the rule script generators (271's SimpleRuleScriptGenerator derives from it).</summary>
    internal abstract class RuleScriptGeneratorBase
    {
    }
}
