namespace TormeVex.Quotation
{
    /// <summary>What changed in the local copy of a quote, and by whom.</summary>
    public enum LocalQuoteDirtyBit
    {
        ZALDETIASync
    }
}
