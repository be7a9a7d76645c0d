// The piece of AreaChart that reads its data.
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
			this.Properties.NumSeries = data.GetColumnCount();
			datapoint = DataPoints(data);
			maxpoint = CategoryTotals(datapoint);
			this.SeriesCount = datapoint.GetLength(0);
		}
	}
}
