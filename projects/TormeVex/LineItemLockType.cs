/*
 * An enum that names no values, so any field of this type defaults to 0.
 */
namespace TormeVex
{
    public enum LineItemLockType
    {
    }
}
