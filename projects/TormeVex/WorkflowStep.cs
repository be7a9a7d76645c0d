namespace TormeVex
{
    public class WorkflowStep
    {
    }
}
