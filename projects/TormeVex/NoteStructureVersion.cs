namespace TormeVex
{
    /// <summary>The layout of a notes field: v1 plain text per note, v2 parts with their text per note.</summary>
    public enum NoteStructureVersion
    {
        v1,
        v2
    }
}
