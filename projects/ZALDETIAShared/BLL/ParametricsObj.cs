using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A row of the Parametrics table, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class ParametricsObj
	{
		public int ID;
		public string Name;
		public string Description;
		public string Script;
		public string Moniker;
		public string ParametricsClass;
	}
}
