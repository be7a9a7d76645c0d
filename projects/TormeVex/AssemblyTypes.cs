/*
 * An enum that declares no named values, so any value must come from an integer cast.
 */
namespace TormeVex
{
    public enum AssemblyTypes
    {
    }
}
