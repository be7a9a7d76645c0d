namespace WeltaRia.Data
{
    /// <summary>An item master extract row.</summary>
    public class ItemMasterExtract
    {
    }
}
