namespace TormeVex
{
    /// <summary>A task as a workflow template places it: group, step, start day, length and buffer.</summary>
    public class WorkflowTask : Task
    {
        public WorkflowTask()
        {
        }

        /// <summary>Places the task definition in a workflow; placement starts at day 0, one day long.</summary>
        public WorkflowTask(Task task)
        {
            TaskID = task.TaskID;
            Name = task.Name;
            Type = task.Type;
            Description = task.Description;
            Message = task.Message;
            EmailGroup = task.EmailGroup;
            Length = 1;
        }

        public int WorkflowID { get; set; }
        public int GroupID { get; set; }
        public int Step { get; set; }
        public int StartDay { get; set; }
        public int Length { get; set; }
        public int BufferDays { get; set; }
        public int Row { get; set; }
        public string Notes { get; set; }
        public bool Required { get; set; }
    }
}
