namespace WeltaRia.Data
{
    /// <summary>A version of a brand's nomenclature.</summary>
    public class NomenclatureVersion
    {
    }
}
