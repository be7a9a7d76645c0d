namespace TormeVex
{
    public class WorkflowGrp
    {
    }
}
