/*
 * Special order work states; WaitingForAssignment is 0, so unset lines default to it.
 */
namespace TormeVex.Quotation
{
    public enum SpecialOrderWorkStatuses
    {
        WaitingForAssignment,
        NoWorkStatus,

    }
}
