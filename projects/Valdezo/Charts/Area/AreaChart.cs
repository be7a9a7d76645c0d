// The piece of AreaChart that reads its data.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Area
{
	public partial class AreaChart
	{
		/// <summary>
		/// Copies the data into datapoint[series, category] and keeps each category's total in
		/// maxpoint for the stacked labels.
		/// </summary>
		protected override void MapData(IValdezoData data)
		{
			int cols = data.GetColumnCount();
			int rows = data.GetRowCount();
			this.Properties.NumSeries = cols;
			datapoint = new float[cols, rows];
			maxpoint = new float[rows];
			for (int i = 0; i < cols; i++)
				for (int j = 0; j < rows; j++)
				{
					datapoint[i, j] = (float)data.GetValue(i, j);
					maxpoint[j] += datapoint[i, j];
				}
			this.SeriesCount = cols;
			this.CategoryCount = rows;
		}
	}
}
