using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A row of the GrilleApp table, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class GrilleAppObj
	{
		public int GAI;
		public int OldGAI;
		public string DisplayName;
		public double BarThickness;
		public double ExteriorOffset;
		public double InteriorOffset;
		public double InternalOffset;
		public double LightSpeedOffsetHead;
		public double LightSpeedOffsetSide;
		public double MinDistance;
		public int TDL;
		public string Moniker;
		public int GrilleAppOrder;
	}
}
