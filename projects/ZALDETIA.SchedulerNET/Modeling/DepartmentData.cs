/*
 * A named group of WorkCenterData entries. The constructor starts WorkCenters as an empty list so
 * callers can add to it at once, though the setter can replace it, including with null.
 */
namespace ZALDETIA.SchedulerNET.Modeling
{
	public class DepartmentData
	{
		public DepartmentData()
		{
			this.alWorkCenters = new WorkCenterDataList();
			
		}

		#region Data Members		
		private string sName;
		private WorkCenterDataList alWorkCenters;
		#endregion

		#region Properties
		public string Name
		{
			get{ return this.sName;}
			set{this.sName = value;}
		}

		public WorkCenterDataList WorkCenters
		{
			get { return this.alWorkCenters;}
			set {this.alWorkCenters = value;}
		}
		#endregion

	}
}
