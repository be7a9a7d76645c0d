/*
 * Holds a named table sort with a string ID and an untyped ArrayList of tables.
 */
using System;
using System.Collections;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for TableSort.
	/// </summary>
	public class TableSort
	{
		private string m_gTableSortID;
		private string m_sTableSortName;
		private ArrayList m_oTableSortTables;

		public TableSort()
		{
			// Each instance gets a new Guid in string form as its ID. The other constructor takes
			// the ID as given, without checking that it is a Guid.
			this.m_gTableSortID = Guid.NewGuid().ToString();
			this.m_sTableSortName = "";
			// Both constructors create an empty list, so TableSortTables starts non-null.
			this.m_oTableSortTables = new ArrayList();
		}

		public TableSort(string TableSortID, string Name)
		{
			this.m_gTableSortID = TableSortID;
			this.m_sTableSortName = Name;
			this.m_oTableSortTables = new ArrayList();
		}

		public string ID
		{
			get { return m_gTableSortID; }
			set { m_gTableSortID = value; }
		}

		public string Name
		{
			get { return m_sTableSortName; }
			set { m_sTableSortName = value; }
		}

		public ArrayList TableSortTables
		{
			get { return m_oTableSortTables; }
			set { m_oTableSortTables = value; }
		}

	}
}
