/*
 * Shipping stages are fixed integer codes from zero to five.
 */
namespace TormeVex.Scheduling
{
	public enum ShippingStatus
	{
		NotInProduction = 0x0,
		InProduction = 0x1,
		ShippedNotInvoiced = 0x2,
		Invoiced = 0x3,
		Canceled = 0x4,
		Received = 0x5
	}
}
