namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Six dealer-vendor outcomes, numbered 0 to 5 as the trailing comments show.
	/// </summary>
	public enum DealerVendorAction
	{
		Delete,  //0
		Update,  //1
		Add,  //2
		None,  //3
		AddNewDealerVendor,  //4
		AssociationExists  //5
	}
}
