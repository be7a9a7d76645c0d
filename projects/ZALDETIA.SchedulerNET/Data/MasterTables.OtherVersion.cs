/*
 * Names the lockable record kinds; each selects which ID parameter receives rowID.
 */
namespace ZALDETIA.SchedulerNET.Data
{
    public enum MasterTables
	{
		PurchaseOrder, AssemblySequence, PurchasedPart
	}
}
