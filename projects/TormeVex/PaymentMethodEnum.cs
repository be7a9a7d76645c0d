/*
 * How a payment was made; NotSet, value zero, is its one named member.
 */
namespace TormeVex
{
    public enum PaymentMethodEnum
    {
        NotSet,
    }
}
