using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A row of the GrillePattern table, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class GrillePatternObj
	{
		public int GPI;
		public int OldGPI;
		public string DisplayName;
		public string Moniker;
		public int GrillePatternOrder;
	}
}
