/*
 * Bit flags for the kinds of BOM rule target, combinable with bitwise OR.
 */
namespace WeltaRiaEditor
{
    [System.Flags]
    public enum BOMRuleTargetTypesFlags
    {
        Assembly = 1,
        Mull = 2,
        None = 0,
        NotSet = 4,
        Part = 8,
        Performance = 16,
        Window = 32,
        Wrap = Wrapping,
        Wrapping = 128,
        /// <summary>
        /// Wrap repeats Wrapping, so All is 187; it leaves out NotSet (4), and no member uses 64.
        /// </summary>
        All = Assembly | Mull | Part | Performance | Window | Wrap | Wrapping
    }
}
