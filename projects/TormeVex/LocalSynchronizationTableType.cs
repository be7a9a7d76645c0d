/*
 * Declares an enum whose single member, Configurators, has the value 0.
 */
namespace TormeVex
{
    public enum LocalSynchronizationTableType
    {
        Configurators,
    }
}
