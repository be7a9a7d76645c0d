namespace TormeVex
{
    /// <summary>The quote note fields, Note1 to Note6, that quote note configurations describe.</summary>
    public enum NoteTypes
    {
        Note1,
        Note2,
        Note3,
        Note4,
        Note5,
        Note6,
        Query
    }
}
