namespace TormeVex
{
    public enum HeldItemType
    {
        HeldItemTypeID,
        Name,
        Active,

    }
}
