namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller (280's ComponentsListViewControl, which keeps its preference file
    /// beside this class's assembly); in no part. The components module; no part shows more of it.
    /// </summary>
    public class BaseComponentsModule
    {
    }
}
