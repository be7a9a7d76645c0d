namespace TormeVex
{
    public enum LineItemOptionsExtractedStatus
    {
    }
}
