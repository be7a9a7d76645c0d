/*
 * The handling a HistoryEntryDetail carries for one field's change.
 */
namespace TormeVex.Quotation
{
    public enum HistoryDetailHandling
    {
        HideDetail,
        Standard,
        ValueChanged,

    }
}
