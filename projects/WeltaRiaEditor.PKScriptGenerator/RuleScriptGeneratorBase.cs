namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>The base of the rule script generators (SimpleRuleScriptGenerator derives from it).</summary>
    internal abstract class RuleScriptGeneratorBase
    {
    }
}
