namespace TormeVex
{
    /// <summary>The kind of a workflow task.</summary>
    public enum TaskTypes
    {
        Basic,
        ParentTask,
        SubTask,
        CustomProcess,
        Scripted,
        Engineering,
        IncompleteWork,
        Appointment
    }
}
