using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The task definitions.</summary>
    public class TaskList : List<Task>
    {
    }
}
