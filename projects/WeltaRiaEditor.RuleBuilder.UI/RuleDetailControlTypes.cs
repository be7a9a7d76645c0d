/*
 * Kinds of rule detail control, with zero reserved for an unspecified kind.
 */
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public enum RuleDetailControlTypes
    {
        NotSpecified = 0,
        Action = 1,
        Condition = 2,
        Target = 3
    }
}
