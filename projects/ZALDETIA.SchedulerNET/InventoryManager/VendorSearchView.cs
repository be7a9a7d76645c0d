namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Holds one vendor row for display: an integer ID plus number, term code, name, contact, city
	/// and state strings. Each property reads and writes its private field directly, and every
	/// string defaults to null.
	/// </summary>
	public class VendorSearchView
	{
		#region Private Data Members
		private string sVendorNumber;
		private string sVendorTermCode;
		private string sName;
		private string sContactName;
		private string sCity;
		private string sState;
		/// <summary>
		/// Backs the ID property and defaults to 0 until assigned.
		/// </summary>
		private int gID;
		#endregion

		public int ID
		{
			get { return gID; }
			set { gID = value; }
		}
		public string VendorNumber
		{
			get { return sVendorNumber; }
			set { sVendorNumber = value; }
		}
		public string VendorTermCode
		{
			get { return sVendorTermCode; }
			set { sVendorTermCode = value; }
		}
		public string Name
		{
			get { return sName; }
			set { sName = value; }
		}
		public string ContactName
		{
			get { return sContactName; }
			set { sContactName = value; }
		}
		public string City
		{
			get { return sCity; }
			set { sCity = value; }
		}
		public string State
		{
			get { return sState; }
			set { sState = value; }
		}
	}
}
