namespace TormeVex
{
    /// <summary>What a nomenclature PK test of a line produced.</summary>
    public class NomenclaturePKTestResultData
    {
    }
}
