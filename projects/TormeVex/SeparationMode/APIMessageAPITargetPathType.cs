namespace TormeVex.SeparationMode
{
    /// <summary>The API an ApiMessageQueue row is sent to.</summary>
    public enum APIMessageAPITargetPathType
    {
        WTSAPI,
        MANUFACTURER_WEBAPI,
        ERP_WEBAPI,
        Integration,
    }
}
