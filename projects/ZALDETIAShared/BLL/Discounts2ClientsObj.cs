using System;

namespace ZALDETIAShared.BLL
{
	/// <summary>
	/// A discount given to a client, passed by value over remoting.
	/// </summary>
	[Serializable]
	public class Discounts2ClientsObj
	{
		public Guid ClientID;
		public Guid DiscountID;
		public Guid OldDiscountID;
		public double DiscountPercent;
		public Guid PresetDiscountID;
	}
}
