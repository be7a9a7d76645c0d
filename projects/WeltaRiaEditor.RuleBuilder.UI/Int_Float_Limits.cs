namespace WeltaRiaEditor
{
    /// <summary>
    /// The type of a lookup cell holding integer and float limits, which LookupTableUiHelper's
    /// debug check of cell types names; no project holds it and no built grid makes such cells, so
    /// it stands without members.
    /// </summary>
    public class Int_Float_Limits
    {
    }
}
