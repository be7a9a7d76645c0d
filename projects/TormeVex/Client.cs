namespace TormeVex
{
    /// <summary>A client as the Clients table stores it.</summary>
    public static class Client
    {
        /// <summary>The Status column.</summary>
        public enum eStatus
        {
            Active,
            Inactive
        }
    }
}
