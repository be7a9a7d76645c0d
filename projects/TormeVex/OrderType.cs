namespace TormeVex
{
    public enum OrderType
    {
        ID,
        DisplayName,
        IsDefault,
        HardcodedType,
        SecuritySetting,

    }
}
