/*
 * None is 0, Full 1 and Incremental 2; AWS and AWX follow as 3 and 4.
 */
namespace TormeVex
{
    public enum IncrementalPKTypes
    {
        None = 0,
        Full = 1,
        Incremental = 2,
        AWS,
        AWX,
    }
}
