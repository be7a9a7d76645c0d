/*
 * Carries a lock request's result: the granted ID or the existing holder's details.
 */
using System;

namespace ZALDETIA.SchedulerNET.Data
{
	public class LockInfo
	{
		public int LockID;
		public string HostName;
		public string HostIP;
		public string UserID;
		public DateTime LockTime;
		public int ExistingLockID;
	}
}
