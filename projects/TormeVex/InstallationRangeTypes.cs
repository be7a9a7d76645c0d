/*
 * Material is 0 and Labor is 1, so a new range's Type defaults to Material.
 */
namespace TormeVex
{
    public enum InstallationRangeTypes
    {
        Material,
        Labor,

    }
}
