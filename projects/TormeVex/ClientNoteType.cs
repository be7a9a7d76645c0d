namespace TormeVex
{
    public enum ClientNoteType
    {
        ID,
        Name,
        NoteType,

    }
}
