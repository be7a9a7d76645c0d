namespace PrineDex
{
    /// <summary>What the follower service, which works through the ProcessQueue table, shares with its callers.</summary>
    public static class AlveVioFollowerServiceHelper
    {
        /// <summary>The Status of a ProcessQueue row; a queued row starts Open.</summary>
        public enum ProcessStatus
        {
            Open
        }
    }
}
