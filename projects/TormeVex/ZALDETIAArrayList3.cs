namespace TormeVex
{
    /// <summary>A list of the data access's records (quick codes, standards, dimensions).</summary>
    public class ZALDETIAArrayList3 : ZALDETIAArrayList
    {
    }
}
