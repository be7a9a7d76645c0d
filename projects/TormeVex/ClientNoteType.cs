namespace TormeVex
{
    public enum ClientNoteType
    {
    }
}
