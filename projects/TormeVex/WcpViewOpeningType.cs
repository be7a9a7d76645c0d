/*
 * An enum that declares no members; its default value is 0.
 */
namespace TormeVex
{
    public enum WcpViewOpeningType
    {
    }
}
