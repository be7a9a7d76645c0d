namespace WeltaRia.Data
{
    /// <summary>The columns of the NFRC ratings table, found on first use.</summary>
    public class NFRCRatingsDynamicTableColumnMappings
    {
    }
}
