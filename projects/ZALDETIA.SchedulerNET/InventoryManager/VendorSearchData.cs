namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Holds three vendor search values, a number, a name and a contact, each stored in a private
	/// string that defaults to null.
	/// </summary>
	public class VendorSearchData
	{
		public string VendorNumber
		{
			get { return sVendorNumber; }
			set { sVendorNumber = value; }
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


		#region Private Data Members
		private string sVendorNumber;
		private string sName;
		private string sContactName;
		#endregion
	}
}
