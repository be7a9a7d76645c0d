/*
 * Declares two delegate signatures: one takes a vendor and location, the other a purchase order
 * number.
 */
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
	public delegate void OnAddPurchasePartEventHandler(string Vendor, string Location);
	public delegate void OnPurchaseOrderShowEventHandler(string PurchaseOrderNumber);
}
