/*
 * The ways an order is acknowledged; None is 0, the default value.
 */
namespace TormeVex.Quotation
{
    public enum OrderAcknowledgementTypes
    {
        None,
        EDI,
        OA_INTEGRATION_ASSEMBLY,

    }
}
