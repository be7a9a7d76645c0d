using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A DataSet compressed by ZipManager.CompressDataSet, passed by value over remoting:
	/// the compressed XML (schema and rows) and its size before compression.
	/// </summary>
	[Serializable]
	public class DataSetObj
	{
		public byte[] Data;
		public int OriginalSize;
	}
}
