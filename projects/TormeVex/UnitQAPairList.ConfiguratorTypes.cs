namespace TormeVex
{
    /// <summary>The questions of a nomenclature search result that stand on other assemblies of the unit (the configurator only passes it on; no member is called).</summary>
    public class UnitQAPairList
    {
    }
}
