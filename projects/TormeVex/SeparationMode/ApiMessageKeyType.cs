namespace TormeVex.SeparationMode
{
    /// <summary>The kind of record an ApiMessageQueue row's KeyValue names.</summary>
    public enum ApiMessageKeyType
    {
        Discount
    }
}
