/*
 * Two master schedule kinds, parent and plain, numbered from one.
 */
namespace ZALDETIA.SchedulerNET
{
    public enum ScheduleTypeMasterSchedule
    {
        ParentMasterSchedule = 1,
        MasterSchedule = 2
    }
}
