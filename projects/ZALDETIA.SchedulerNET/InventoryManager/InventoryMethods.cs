namespace ZALDETIA.InventoryManager
{
	/// <summary>
	/// Byte-backed methods; names that differ only in case carry different numbers.
	/// </summary>
	public enum InventoryMethods : byte
	{
		None,  //0
		MRP,  //1
		KanBan,  //2
		All,  //3
		/// <summary>
		/// NONE is 4 and KANBAN is 5, so neither equals None (0) or KanBan (2).
		/// </summary>
		NONE = 4,
		KANBAN = 5,
		SpecialOrder = 6
	}
}
