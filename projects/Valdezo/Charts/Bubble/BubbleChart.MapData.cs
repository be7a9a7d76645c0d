// The piece of BubbleChart that reads its data.
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Bubble
{
	public partial class BubbleChart
	{
		/// <summary>Copies the data into datapoint[column, row]: each column is a series of bubble sizes.</summary>
		protected override void MapData(IValdezoData data)
		{
			datapoint = DataPoints(data);
			this.SeriesCount = datapoint.GetLength(0);
		}
	}
}
