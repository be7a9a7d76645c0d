/*
 * Four NFRC data categories, numbered zero to three in declaration order.
 */
namespace WeltaRiaEditor
{
    public enum NFRCDataCategory
    {
        Configuration,
        Metadata,
        Output,
        PrimaryKey
    }
}
