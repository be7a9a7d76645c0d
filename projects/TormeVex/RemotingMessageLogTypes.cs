/*
 * An enum with no members, so only its default 0 exists.
 */
namespace TormeVex
{
    public enum RemotingMessageLogTypes
    {
    }
}
