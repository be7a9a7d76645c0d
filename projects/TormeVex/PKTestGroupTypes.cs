/*
 * The test group types; Configurator is the only one, with value zero.
 */
namespace TormeVex
{
    public enum PKTestGroupTypes
    {
        Configurator,

    }
}
