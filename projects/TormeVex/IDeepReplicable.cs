/*
 * Declares a typed copy contract: DeepClone returns a T, and DeepCopy fills from a source T,
 * returning bool.
 */
namespace TormeVex
{
    public interface IDeepReplicable<T>
    {
        // Public Methods (2) 

        T DeepClone();
        bool DeepCopy(T SourceObject);
    }
}
