/*
 * Selection modes passed to IMultiSelector.MultiSelect; Single is zero and thus the default value.
 */
namespace WeltaRiaEditor.RuleBuilder.UI
{
    public enum SelectionTypes
    {
        Single,
        MultiIndividual,
        MultiRange
    }
}
