// The piece of BubbleChart that reads its data.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Bubble
{
	public partial class BubbleChart
	{
		/// <summary>Copies the data into datapoint[column, row]: each column is a series of bubble sizes.</summary>
		protected override void MapData(IValdezoData data)
		{
			int cols = data.GetColumnCount();
			int rows = data.GetRowCount();
			datapoint = new float[cols, rows];
			for (int i = 0; i < cols; i++)
				for (int j = 0; j < rows; j++)
					datapoint[i, j] = (float)data.GetValue(i, j);
			this.SeriesCount = cols;
			this.CategoryCount = rows;
		}
	}
}
