/*
 * Mutable record of one shift instance with two integer ids, a name and a double duration, whose
 * text form is its name.
 */
using System;

namespace ZALDETIA.SchedulerNET.Modeling
{
	public class ShiftInstanceData
	{
		#region Data Members		
		private Int32 iShiftID;
		private Int32 iShiftInstanceID;
		private String sName;
		private double fDuration;
		#endregion

		#region Methods
		/// <summary>
		/// Returns Name unchanged, which is null until it is set.
		/// </summary>
		public override string ToString()
		{
			return this.sName;
		}
		#endregion

		#region Properties
		public Int32 ShiftID
		{
			get{  return this.iShiftID; }
			set{ this.iShiftID = value; }
		}


		public Int32 ShiftInstanceID
		{
			get{  return this.iShiftInstanceID; }
			set{ this.iShiftInstanceID = value; }
		}


		public double Duration
		{
			get{  return this.fDuration; }
			set{ this.fDuration = value; }
		}

		public string Name
		{
			get{return this.sName;}
			set{this.sName = value;}
		}
		#endregion
	}
}
