namespace TormeVex
{
    /// <summary>A task definition that workflows are built from.</summary>
    public partial class Task
    {
        public int TaskID { get; set; }
        public string Name { get; set; }
        public TaskTypes Type { get; set; }
        public string Description { get; set; }
        public string Message { get; set; }
        public bool EmailGroup { get; set; }
    }
}
