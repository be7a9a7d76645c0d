namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written from its caller (the tracking display lets a line item be unlocked while its assemblies
    /// are only starting or in progress): where an assembly's production update stands, stored as a
    /// byte. It stands in the tracking window's namespace, where it comes before System.Data's UpdateStatus, which
    /// the window's file also reads.</summary>
    public enum UpdateStatus : byte
    {
        Starting = 0,
        InProgress = 1
    }
}
