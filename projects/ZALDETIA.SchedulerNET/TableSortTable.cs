/*
 * Holds a table with a string ID, a name and an untyped ArrayList of line items.
 */
using System;
using System.Collections;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for TableSortTable.
	/// </summary>
	public class TableSortTable
	{
		private string m_gTableID;
		private string m_sTableName;
		private ArrayList m_oLineItems;

		public TableSortTable()
		{
			// A new Guid string becomes the ID and the line item list starts empty, so neither
			// starts null.
			this.m_gTableID = Guid.NewGuid().ToString();
			this.m_sTableName = "";
			m_oLineItems = new ArrayList();
		}

		public string TableID
		{
			get { return m_gTableID; }
			set { m_gTableID = value; }
		}

		public string Name
		{
			get { return m_sTableName; }
			set { m_sTableName = value; }
		}

		public ArrayList LineItems
		{
			get { return m_oLineItems; }
			set { m_oLineItems = value; }
		}
	}
}
