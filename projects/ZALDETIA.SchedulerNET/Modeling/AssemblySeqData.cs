/*
 * Mutable holder of two integers, an ID and a WorkCenterID, each behind a get/set property without
 * checks; both start at 0.
 */
using System;

namespace ZALDETIA.SchedulerNET.Modeling
{
	public class AssemblySeqData
	{
		#region Data Members		
		private Int32 iID;
		private Int32 iWorkCenterID;
		#endregion

		#region Properties
		public Int32 ID
		{
			get{ return this.iID;}
			set{this.iID = value;}
		}

		public Int32 WorkCenterID
		{
			get{return this.iWorkCenterID;}
			set{this.iWorkCenterID = value;}
		}
		#endregion
	}
}
