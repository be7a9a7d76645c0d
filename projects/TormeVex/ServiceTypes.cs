/*
 * Declares no named values, so only its unnamed zero default exists.
 */
namespace TormeVex
{
    public enum ServiceTypes
    {
    }
}
