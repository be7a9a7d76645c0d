namespace TormeVex
{
    public enum StatusTypes
    {
        Active,
        Inactive,
        InActive,

    }
}
