namespace ZALDETIA.TrackingShared
{
    /// <summary>(No given file holds the tracking model.) One built instance of an assembly (an assembly sequence number),
    /// with its work order: the scheduling model's AssemblySequence, which holds what tracking shows of it (its
    /// assembly, place, start date and flags); ZALDETIA.SchedulerNET's rework scan names it here.</summary>
    public class AssemblySequence : TormeVex.Scheduling.AssemblySequence
    {
    }
}
