// The piece of LineChart that reads its data.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Line
{
	public sealed partial class LineChart
	{
		/// <summary>
		/// Copies the data into datapoint[series, category] (a data column is a series) and keeps each
		/// category's total in maxpoint, which the data point labels take their percent from.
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
			stackedDirty = true;
			this.SeriesCount = cols;
			this.CategoryCount = rows;
		}
	}
}
