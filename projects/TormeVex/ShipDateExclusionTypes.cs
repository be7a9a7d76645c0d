/*
 * Declares no named values, so only the zero default exists.
 */
namespace TormeVex
{
    public enum ShipDateExclusionTypes
    {
    }
}
