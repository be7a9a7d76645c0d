namespace WeltaRia.Data
{
    /// <summary>A rule mapping a nomenclature answer to window answers.</summary>
    public class NomenclatureMappingRule
    {
    }
}
