// A chart data set: the values plus the bucket (a DataSet or an array) they come from.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Data.DataSet
{
	public interface ValdezoDataSet : IValdezoData
	{
		System.Data.DataSet DataSetBucket { get; set; }
		double[,] ArrayBucket { get; set; }
	}
}
