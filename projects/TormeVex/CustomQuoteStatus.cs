/*
 * None is the only member and the default value, 0.
 */
namespace TormeVex
{
    public enum CustomQuoteStatus
    {
        None,

    }
}
