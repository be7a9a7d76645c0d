using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Enumerable collection of SQL Server schema tables.
	/// </summary>
	public class SQLServerSchemaTableList : List<SQLServerSchemaTable>
	{
		/// <summary>
		/// Retrieves a generator that will iterate over name-filtered tables in a sorted list.
		/// </summary>
		/// <param name="RestartTableName">Name to use as a filter.</param>
		/// <returns>Enumerable.</returns>
		public IEnumerable<SQLServerSchemaTable> EnumerateTablesForRestart(string RestartTableName)
		{
			foreach (SQLServerSchemaTable oTemp in this)
			{
				// Tables whose name sorts at or after RestartTableName are yielded, in list order,
				// so the list must be sorted first for this to act as a restart point. A null
				// RestartTableName throws.
				if (RestartTableName.CompareTo(oTemp.TableName) <= 0)
				{
					yield return oTemp;
				}
			}
		}
	}
}
