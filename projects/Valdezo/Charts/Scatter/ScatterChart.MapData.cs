// The piece of ScatterChart that reads its data.
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Scatter
{
	public partial class ScatterChart
	{
		/// <summary>Copies the data into datapoint[column, row]; every two columns (X, Y) make a series, and SeriesCount counts the columns, as the renderers' checks read it.</summary>
		protected override void MapData(IValdezoData data)
		{
			datapoint = DataPoints(data);
			this.SeriesCount = datapoint.GetLength(0);
		}
	}
}
