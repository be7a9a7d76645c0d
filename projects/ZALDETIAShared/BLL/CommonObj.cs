using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// The row of the Common table that carries its lock, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class CommonObj
	{
		public int ID;
		public Guid LockID;
		public DateTime LockDate;
	}
}
