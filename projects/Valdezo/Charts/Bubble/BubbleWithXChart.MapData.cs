// The piece of BubbleWithXChart that reads its data.
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Bubble
{
	public partial class BubbleWithXChart
	{
		/// <summary>Copies the data into datapoint[column, row]: columns X, Y and bubble size.</summary>
		protected override void MapData(IValdezoData data)
		{
			datapoint = DataPoints(data);
			this.SeriesCount = 1;
		}
	}
}
