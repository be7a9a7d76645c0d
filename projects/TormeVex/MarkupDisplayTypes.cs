/*
 * Declares an enum with no named members; values come only from casts.
 */
namespace TormeVex
{
    public enum MarkupDisplayTypes
    {
    }
}
