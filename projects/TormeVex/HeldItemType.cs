namespace TormeVex
{
    public enum HeldItemType
    {
    }
}
