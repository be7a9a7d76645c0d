/*
 * An enum for price protection statuses that declares no named values.
 */
namespace TormeVex
{
    public enum PriceProtectionStatuses
    {
    }
}
