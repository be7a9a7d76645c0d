/*
 * One status is declared, SUCCESS_OR_APPROVED, which takes the value 0.
 */
namespace TormeVex
{
    public enum TransactionStatuses
    {
        SUCCESS_OR_APPROVED,

    }
}
