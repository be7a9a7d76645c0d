namespace PrineDex
{
    // Store constants in this class
    public static class Constants	
    {
        public const string ApplicationObjectContext = "ApplicationContext";
        /// <summary>
        /// Given in seconds, in line with the comment.
        /// </summary>
        public const int DefaultSQLTimeOut = 90; // Seconds
    }
}
