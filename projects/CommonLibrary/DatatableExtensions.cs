using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace CommonLibrary
{
	/// <summary>
	/// Helpers over data tables, written from their caller, WeltaRiaEditor.Screens' frmNFRCRatings, which
	/// shows a large table a page at a time.
	/// </summary>
	public static class DatatableExtensions
	{
		/// <summary>
		/// Page pageNumber (from 1) of pageSize rows of data, sorted first by the columns of
		/// sortList (by index, in its order), as a table of data's columns.
		/// </summary>
		public static DataTable GetDataPage(DataTable data, int pageSize, int pageNumber, Dictionary<int, SortOrder> sortList)
		{
			IEnumerable<DataRow> rows = data.Rows.Cast<DataRow>();
			IOrderedEnumerable<DataRow> sorted = null;
			foreach (KeyValuePair<int, SortOrder> sort in sortList.Where(s => s.Value != SortOrder.None))
			{
				Func<DataRow, object> key = row => row[sort.Key] == DBNull.Value ? null : row[sort.Key];
				bool descending = sort.Value == SortOrder.Descending;
				sorted = sorted == null
					? (descending ? rows.OrderByDescending(key, Comparer<object>.Default) : rows.OrderBy(key, Comparer<object>.Default))
					: (descending ? sorted.ThenByDescending(key, Comparer<object>.Default) : sorted.ThenBy(key, Comparer<object>.Default));
			}
			DataTable page = data.Clone();
			foreach (DataRow row in (sorted ?? rows).Skip(Math.Max(0, pageNumber - 1) * pageSize).Take(pageSize))
				page.ImportRow(row);
			return page;
		}
	}
}
