/*
 * Declares no members, so its only usable value is the default 0.
 */
namespace ZALDETIA.SchedulerNET
{
    public enum HistorySources
    {

    }
}
