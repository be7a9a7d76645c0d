/*
 * A three-state result: False is 0, True is 1 and Error is 2.
 */
namespace TormeVex
{
    public enum IPCStatus
    {
        False = 0,
        True = 1,
        Error = 2
    }
}
