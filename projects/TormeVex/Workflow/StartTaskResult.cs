namespace TormeVex
{
    /// <summary>Whether a workflow task could be completed, and the message why not.</summary>
    public class StartTaskResult
    {
        public StartTaskResult(bool success, string message)
        {
            Success = success;
            Message = message;
        }

        public bool Success { get; private set; }
        public string Message { get; private set; }
    }
}
