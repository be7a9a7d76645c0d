/*
 * Site measurement statuses; this enum declares no named members.
 */
namespace TormeVex.Quotation
{
    public enum SiteMeasurementStatuses
    {
    }
}
