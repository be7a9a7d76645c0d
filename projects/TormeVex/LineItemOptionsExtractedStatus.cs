namespace TormeVex
{
    /// <summary>LineItemMaster.LineItemOptionsExtracted; 0 (or NULL) is still to be extracted.</summary>
    public enum LineItemOptionsExtractedStatus
    {
        NotExtracted = 0,
        Extracted = 1
    }
}
