namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its caller (ComponentsListViewControl, which keeps its preference file
    /// beside this class's assembly). The components module; nothing shows more of it.
    /// </summary>
    public class BaseComponentsModule
    {
    }
}
