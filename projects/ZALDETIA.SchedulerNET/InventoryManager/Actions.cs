/*
 * Three named operations, Add, Edit and Delete, numbered 0, 1 and 2 in that order.
 */
namespace ZALDETIA.InventoryManager
{
	public enum Actions
	{ 
		Add,
		Edit,
		Delete
	}
}
