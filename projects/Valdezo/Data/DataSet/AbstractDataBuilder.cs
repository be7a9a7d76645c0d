/*
 * Selects a concrete data builder from a type name and declares what every builder supplies:
 * building a data set from an object or type string, and returning the result.
 */
using System;

namespace Valdezo.Data.DataSet
{
	/// <summary>
	/// Builds a ValdezoDataSet from a typed data source.
	/// </summary>
	public abstract class AbstractDataBuilder
	{
		public static AbstractDataBuilder GetInstance(
			string    dType)
		{
			// Stays null when dType matches none of the four names; matching is exact and
			// case-sensitive, so "array" returns null.
			AbstractDataBuilder dataBuilder = null;
			if(dType=="Array")
			{
				dataBuilder = new ArrayBuilder();
			}
			else if(dType=="DataSet")
			{
				dataBuilder = new DataSetBuilder();
			}
			else if(dType=="DemoArray")
			{
				dataBuilder = new DemoArrayBuilder();
			}
			else if(dType=="DemoDataSet")
			{
				dataBuilder = new DemoDataSetBuilder();
			}
			return dataBuilder;
		}

		public abstract void BuildValdezoDataSet(object typedObject);

		/// <summary>
		/// iob is passed by ref, so an implementation may replace the caller's object.
		/// </summary>
		public abstract void BuildValdezoDataSet(string scType, ref object iob);

		public abstract ValdezoDataSet GetValdezoDataSet();
	
		/// <summary>
		/// Does nothing unless a subclass overrides it.
		/// </summary>
		public virtual void BuildDemoDataSet(string scType)
		{
		}
	}
}
