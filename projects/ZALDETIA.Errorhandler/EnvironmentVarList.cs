/*
 * A list of environment variables that can render itself as a two-column Name and Value table, one
 * row per entry.
 */
using System.Collections.Generic;
using System.Data;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// The environment variables of the process.
	/// </summary>
	internal class EnvironmentVarList : List<EnvironmentVar>
	{
		public DataView GetDataView()
		{
			DataTable dt = new DataTable("EnvironmentVariables");
			dt.Columns.Add(new DataColumn("Name", typeof(string)));
			dt.Columns.Add(new DataColumn("Value", typeof(string)));
			// Rows follow list order, so the sort made by EnvironmentErrorInformation carries into
			// the table.
			foreach (EnvironmentVar ev in this)
			{
				dt.Rows.Add(new object[] { ev.Name, ev.Value });
			}
			return dt.DefaultView;
		}
	}
}
