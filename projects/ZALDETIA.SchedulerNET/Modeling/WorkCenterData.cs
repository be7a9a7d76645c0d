/*
 * Describes one work centre: its identity, department and display text, four capacity figures, and
 * three lists of assembly sequence entries. The constructor creates the three lists empty so they
 * can be filled at once, and the properties can swap in other lists. Instances order by department
 * name through CompareTo. That ordering is what lets List<WorkCenterData>.Sort bring the centres
 * of one department next to each other.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET.Modeling
{ 
	public class WorkCenterData : IComparable<WorkCenterData>	
	{
		public WorkCenterData()
		{
			this.alScheduledAssemblies = new List<AssemblySeqData>();
			this.alSelectedAssemblies = new List<AssemblySeqData>();
			this.alWIPAssemblies = new List<AssemblySeqData>();
		}

		#region Data Members
		private Int32 iID;
		/// <summary>
		/// The four capacities are independent doubles; nothing here keeps them in any relation to
		/// each other or to MaxCapacity.
		/// </summary>
		private double fMaxCapacity;
		private double fSelectedCapacity;
		private double fWIPCapacity;
		private double fScheduledCapacity;
		private string sDepartment;
		private string sWorkCenterName;
		private string sWorkCenterDescription;
		private string sWorkCenterCapacityLabel;
		private List<AssemblySeqData> alScheduledAssemblies;
		private List<AssemblySeqData> alSelectedAssemblies;
		private List<AssemblySeqData> alWIPAssemblies;
		#endregion

		#region Properties
		public Int32 ID
		{
			get { return this.iID; }
			set { this.iID = value; }
		}

		public string WorkCenterCapacityLabel
		{
			get{ return this.sWorkCenterCapacityLabel;}
			set{this.sWorkCenterCapacityLabel = value;}
		}

		public List<AssemblySeqData> ScheduledAssemblies
		{
			get {return alScheduledAssemblies;}
			set {alScheduledAssemblies = value;}
		}

		public List<AssemblySeqData> SelectedAssemblies
		{
			get {return alSelectedAssemblies;}
			set {alSelectedAssemblies = value;}
		}

		public List<AssemblySeqData> WIPAssemblies
		{
			get {return alWIPAssemblies;}
			set {alWIPAssemblies = value;}
		}

		public Double MaxCapacity
		{
			get {return this.fMaxCapacity;}
			set {this.fMaxCapacity = value;}
		}

		public Double SelectedCapacity
		{
			get {return this.fSelectedCapacity;}
			set {this.fSelectedCapacity = value;}
		}

		public Double WIPCapacity
		{
			get {return this.fWIPCapacity;}
			set {this.fWIPCapacity = value;}
		}

		public Double ScheduledCapacity
		{
			get {return this.fScheduledCapacity;}
			set {this.fScheduledCapacity = value;}
		}

		public string Department
		{
			get {return this.sDepartment;}
			set {this.sDepartment = value;}
		}

		public string WorkCenterName
		{
			get {return this.sWorkCenterName;}
			set {this.sWorkCenterName = value;}
		}

		public string WorkCenterDescription
		{
			get {return this.sWorkCenterDescription;}
			set {this.sWorkCenterDescription = value;}
		}
		#endregion

		#region Methods
		/// <summary>
		/// Orders by Department using string.Compare, so "Assembly" against "Paint" gives a
		/// negative number. A null Department sorts before any text. A null argument returns 0, so
		/// it is treated as equal rather than placed first or last.
		/// </summary>
		public int CompareTo(WorkCenterData obj)
        {
            if(obj == null)
				return 0;
			WorkCenterData wcd = (WorkCenterData) obj;
			return string.Compare(this.Department,wcd.Department);
        }
		#endregion

	}
}
