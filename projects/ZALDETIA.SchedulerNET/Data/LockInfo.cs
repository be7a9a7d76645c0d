using System;

namespace ZALDETIA.SchedulerNET.Data
{
    /// <summary>
    /// This class provides information about locks.
    /// </summary>
    public class LockInfo
    {
        /// <summary>
        /// Every string field stays null until assigned.
        /// </summary>
        public string LockID;
        public string HostName;
        public string HostIP;
        public string UserID;
        /// <summary>
        /// Holds DateTime.MinValue until assigned, and nothing here fixes local or UTC kind.
        /// </summary>
        public DateTime LockTime;
        public string ExistingLockID;
    }
}
