namespace TormeVex
{
    public class WorkflowInfo
    {
    }
}
