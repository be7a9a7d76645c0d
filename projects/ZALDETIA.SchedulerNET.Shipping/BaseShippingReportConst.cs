namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Constants used in the BaseShipping dll
	/// </summary>
	public abstract class BaseShippingReportConst
	{
		/// <summary>
		/// Protected constructor on an abstract class: the class holds constants only and is never
		/// created directly.
		/// </summary>
		protected BaseShippingReportConst()
		{

		}
		//These names are the names of the reports and must match the 
		//name of the report in the database. The report is located in Scheduler.ReportingAR
		public const string SHIPPING = "Shipping";
		public const string ORDERS_TO_INVOICE = "Orders to Invoice";
		public const string SHIPPING_NO_PRICE = "Shipping No Price";
		public const string PACKING_SLIP = "Packing Slip";
	}
}
