/*
 * An enum with no named members, so its default value is zero.
 */
namespace TormeVex
{
    public enum PaymentTypes
    {
    }
}
