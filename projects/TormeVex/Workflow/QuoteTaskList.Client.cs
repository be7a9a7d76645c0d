namespace TormeVex
{
    public partial class QuoteTaskList
    {
        /// <summary>The last task of this instance, or null (as PrineDex's CALRILINQuoteTaskList finds one).</summary>
        public QuoteTask GetTaskByInstance(int taskInstance)
        {
            return FindLast(task => task.Instance == taskInstance);
        }
    }
}
