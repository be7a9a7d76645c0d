namespace TormeVex.Quotation
{
    /// <summary>
    /// What changed in the local copy of a quote, and by whom: the server's messages (ZALDETIASync),
    /// the user (Changed, 1: the quote is to be uploaded; a save of the whole quote, Entire, is such
    /// a change), or an alternate made from it (ChildChanged).
    /// </summary>
    public enum LocalQuoteDirtyBit
    {
        ZALDETIASync,
        Changed,
        ChildChanged,
        Entire = Changed
    }
}
