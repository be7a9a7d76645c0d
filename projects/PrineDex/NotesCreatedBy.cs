namespace PrineDex
{
    /// <summary>Who writes a quote note: the value is the number of its note field (notes/noteN).</summary>
    public enum NotesCreatedBy
    {
        QuoteOwner = 1
    }
}
