namespace TormeVex
{
    public enum WorkflowStatus
    {
    }
}
