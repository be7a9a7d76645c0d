/*
 * Declares Clone, which returns a T, and Copy, which fills from a source T and returns bool.
 */
namespace TormeVex
{
    public interface IShallowReplicable<T>
    {
        // Public Methods (2) 

        T Clone();
        bool Copy(T SourceObject);
    }
}
