// The piece of HorizontalStackedBar100 that adjusts its data to 100%: each value a percent of its category's total
// (an empty category, total 0, keeps its values).
using Valdezo.Data.DataSet;

namespace Valdezo.Charts.Bar
{
	public partial class HorizontalStackedBar100
	{
		protected override void MapData(IValdezoData data)
		{
			base.MapData(data);
			total = CategoryTotals(datapoint);
			for (int i = 0; i < datapoint.GetLength(0); i++)
				for (int j = 0; j < total.Length; j++)
					if (total[j] != 0) datapoint[i, j] = Data2Percent(datapoint[i, j], total[j]);
		}
	}
}
