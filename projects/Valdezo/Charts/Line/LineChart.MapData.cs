// The piece of LineChart that reads its data.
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
			this.Properties.NumSeries = data.GetColumnCount();
			datapoint = DataPoints(data);
			maxpoint = CategoryTotals(datapoint);
			stackedDirty = true;
			this.SeriesCount = datapoint.GetLength(0);
		}
	}
}
