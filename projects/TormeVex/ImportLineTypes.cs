/*
 * Holds a single value, ImportQueue = 0, which is also its default.
 */
namespace TormeVex
{
    public enum ImportLineTypes
    {
        ImportQueue = 0,
    }
}
