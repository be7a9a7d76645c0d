/*
 * Declares no named values, so only the zero default exists and other casts stay unnamed.
 */
namespace TormeVex
{
    public enum SecondMeasureStatus
    {
    }
}
