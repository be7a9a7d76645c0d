/*
 * The kinds of order hold; POHoldOrder, the only member, is 0.
 */
namespace TormeVex.Quotation
{
    public enum OrderHoldTypes
    {
        POHoldOrder,
    }
}
