/*
 * Special order states, valued by order: Test 0, Approved 1, None 2.
 */
namespace TormeVex.Quotation
{
    public enum SpecialOrderStatus
    {
        Test,

        Approved,
        None,
    }
}
