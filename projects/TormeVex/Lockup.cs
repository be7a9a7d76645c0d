/*
 * Declares an enum whose only member, None, has the value 0.
 */
namespace TormeVex
{
    public enum Lockup
    {
        None = 0,
    }
}
