/*
 * The extra fields a project tree row can show; these are the keys of ProjectTreeFieldValues.
 */
namespace TormeVex.Quotation
{
    public enum ProjectTreeFieldType
    {
        CompanyId,
        CompanyName,
        CreatedDate,
        LastServerUpdate,
        PONumber,
        ShipToName,
    }
}
