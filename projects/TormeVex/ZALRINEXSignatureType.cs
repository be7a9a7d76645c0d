/*
 * An enum with no named members, so its values come only from casts or default.
 */
namespace TormeVex
{
    public enum ZALRINEXSignatureType
    {
    }
}
