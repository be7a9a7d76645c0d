/*
 * A manufacturing status enum; Closed, its only member, is 0.
 */
namespace TormeVex.Quotation
{
    public enum ManufacturingStatus
    {
        Closed,

    }
}
