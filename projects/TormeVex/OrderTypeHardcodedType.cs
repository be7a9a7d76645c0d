/*
 * The hardcoded kind of an order type; no named values are declared.
 */
namespace TormeVex
{
    public enum OrderTypeHardcodedType
    {
    }
}
