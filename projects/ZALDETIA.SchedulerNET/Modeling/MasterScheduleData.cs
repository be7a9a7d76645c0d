/*
 * Mutable record of one schedule: its name, start date, lead time, schedule id, a shift instance
 * and a list of work centres. Each value sits behind a plain property with no validation, and
 * nothing here ties the values to one another.
 */
using System;

namespace ZALDETIA.SchedulerNET.Modeling
{
	public class MasterScheduleData
	{
		public MasterScheduleData()
		{
			this.alWorkCenterDataList = new WorkCenterDataList();
		}
		#region Data Members		
		private Int32 iScheduleID;
		private Int32 iLeadTime;
		private WorkCenterDataList alWorkCenterDataList;
		/// <summary>
		/// Only the work centre list is created by the constructor; ShiftInstanceData stays null
		/// and StartDate stays DateTime.MinValue until they are set.
		/// </summary>
		private ShiftInstanceData oShiftInstanceData;
		private DateTime dtStartDate;
		private string sName;
		#endregion

		#region Properties
		public string Name
		{
			get{ return this.sName;}
			set{this.sName = value;}
		}

		public DateTime StartDate
		{
			get { return this.dtStartDate;}
			set {this.dtStartDate = value;}
		}

		public ShiftInstanceData ShiftInstanceData
		{
			get { return this.oShiftInstanceData;}
			set {this.oShiftInstanceData = value;}
		}

		public Int32 ScheduleID
		{
			get { return this.iScheduleID; }
			set { this.iScheduleID = value; }
		}


		public Int32 LeadTime
		{
			get { return this.iLeadTime; }
			set { this.iLeadTime = value; }
		}


		public WorkCenterDataList WorkCenterDataList
		{
			get { return this.alWorkCenterDataList; }
			set { this.alWorkCenterDataList = value; }
		}
		#endregion
	}
}
