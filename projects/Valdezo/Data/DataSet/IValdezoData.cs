// Read access to a table of chart values: columns are series, rows are categories.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Data.DataSet
{
	public interface IValdezoData
	{
		int GetColumnCount();
		string GetColumnLabel(int cIndex);
		int GetRowCount();
		string GetRowLabel(int rIndex);
		double GetDataMin();
		double GetDataMax();
		double GetValue(int cIndex, int rIndex);
		string GetStringValue(int cIndex, int rIndex);
		object GetObjectValue(int cIndex, int rIndex);
	}
}
