/*
 * A list of work centres with helpers that split the centres by their Department string, treating
 * equal strings as one department.
 */
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET.Modeling
{
	public class WorkCenterDataList : List<WorkCenterData>
	{
		#region Methods

		/// <summary>
		/// Counts distinct Department values by linear lookup. Null counts as one value, and an
		/// empty list gives 0; for example, Paint, Weld, Paint gives 2.
		/// </summary>
		public int DepartmentCount()
		{
			List<string> sDepartmentList = new List<string>();
			foreach(WorkCenterData wcdTemp in this)
			{
				if(!sDepartmentList.Contains(wcdTemp.Department))
					sDepartmentList.Add(wcdTemp.Department);
			}
			return sDepartmentList.Count;
		}

		/// <summary>
		/// Builds one DepartmentData per distinct department in first-seen order, each holding its
		/// centres in list order. For example, Paint, Weld, Paint gives Paint with two centres,
		/// then Weld with one.
		/// </summary>
		public List<DepartmentData> GetDepartmentList()
		{
			List<DepartmentData> alDepartmentList = new List<DepartmentData>();
			List<string> sDepartmentList = new List<string>();
			foreach(WorkCenterData wcdTemp in this)
			{
				if(!sDepartmentList.Contains(wcdTemp.Department))
				{
					DepartmentData departmentData = new DepartmentData();
					departmentData.WorkCenters.Add(wcdTemp);
					departmentData.Name = wcdTemp.Department;
					alDepartmentList.Add(departmentData);
					sDepartmentList.Add(wcdTemp.Department);
				}
				else
				{
					foreach(DepartmentData dptmp in alDepartmentList)
					{
						if(dptmp.Name == wcdTemp.Department)
						{
							dptmp.WorkCenters.Add(wcdTemp);
						}
					}
				}
			}
			return alDepartmentList;
		}
		#endregion

	}
}
