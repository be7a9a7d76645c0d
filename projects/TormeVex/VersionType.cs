/*
 * Three version types, PK, PKVersion and Catalog, valued 0 to 2.
 */
namespace TormeVex
{
    public enum VersionType
    {
        PK,
        PKVersion,
        Catalog,

    }
}
