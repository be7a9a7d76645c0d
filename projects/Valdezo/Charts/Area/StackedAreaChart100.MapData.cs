// The piece of StackedAreaChart100 that reads its data: its own datapoint, each value a percent of its category's total.
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Area
{
	public sealed partial class StackedAreaChart100
	{
		protected override void MapData(IValdezoData data)
		{
			base.MapData(data);
			float[,] values = base.datapoint;
			total = CategoryTotals(values);
			datapoint = new float[values.GetLength(0), values.GetLength(1)];
			for (int i = 0; i < values.GetLength(0); i++)
				for (int j = 0; j < values.GetLength(1); j++)
					datapoint[i, j] = Data2Percent(values[i, j], total[j]);
		}
	}
}
