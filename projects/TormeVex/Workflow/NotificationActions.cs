namespace TormeVex
{
    /// <summary>What a notification does to its task; the server stores it as its number.</summary>
    public enum NotificationActions
    {
        /// <summary>The task's start moves from OldDate to TargetDate.</summary>
        Move
    }
}
