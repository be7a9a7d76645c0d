namespace TormeVex
{
    public enum WorkflowStatus
    {
        StatusOrder,
        StatusType,
        StatusID,
        StatusName,

    }
}
