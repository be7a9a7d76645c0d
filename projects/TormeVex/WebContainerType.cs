/*
 * Declares an enum with no named members; only default 0 exists.
 */
namespace TormeVex
{
    public enum WebContainerType
    {
    }
}
