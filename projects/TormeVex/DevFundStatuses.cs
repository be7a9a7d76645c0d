/*
 * An enum with no named values; its default is an unnamed zero.
 */
namespace TormeVex
{
    public enum DevFundStatuses
    {
    }
}
