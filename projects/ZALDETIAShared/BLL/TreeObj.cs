using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A node of the tree table, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class TreeObj
	{
		public int PARENT;
		public string NAME;
		public int TreeOrder;
		public string Tag;
	}
}
