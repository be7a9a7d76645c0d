using System;
using System.Collections;
using System.Windows.Forms;

namespace ZALDETIA.Controls.VirtualListView
{

	/// <summary>
	/// Orders ListViewItems by the text of one column; anything else compares as equal.
	/// </summary>
	public class GenericComparer: IComparer  
	{
		private int _SortByColumn;
		public int SortByColumn {get{return _SortByColumn;}set{_SortByColumn = value;}}
		public GenericComparer()  
		{
 
		}
		public int Compare(object x, object y)  
		{
			if(x is ListViewItem && y is ListViewItem)
			{
				ListViewItem listviewX  , listviewY;

				// casting the objects to be compared to ListViewItem objects
				listviewX = x as ListViewItem;
				listviewY = y as ListViewItem;
				// A row lacking the sort column compares equal to every other row, so such rows
				// keep no defined place.
				if(listviewX.SubItems.Count > _SortByColumn && listviewY.SubItems.Count > _SortByColumn)
					// Compare the Litsview items . return the result
					// compareTo() is a method in the String class which
					// compares two strings and return the result
					return listviewX.SubItems[_SortByColumn].Text.CompareTo(listviewY.SubItems[_SortByColumn].Text); 

			}
			// Returning 0 for non-ListViewItem arguments makes mixed inputs compare as equal
			// instead of throwing.
			return 0;
		}
	}
}
