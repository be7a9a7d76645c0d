/*
 * Defines a report class whose layout is loaded at construction from a layout resource embedded in
 * the assembly. The report's data source is exposed as an XML data source. A caller points that
 * data source's FileURL at an XML file and then calls Run, as Purchasing.ProcessParts does. The
 * Detail section's text boxes are picked up by position so that code can reach them after the
 * layout loads.
 */
namespace ZALDETIA.SchedulerNET
{
	using DataDynamics.ActiveReports;


	/// <summary>
	/// Summary description for PurchaseReportGrouped.
	/// </summary>
	public class PurchaseReportGrouped : DataDynamics.ActiveReports.ActiveReport
	{
		public DataDynamics.ActiveReports.DataSources.XMLDataSource ds;

		public PurchaseReportGrouped()
		{
			InitializeReport();
		}

		#region ActiveReports Designer generated code

		/// <summary>
		/// The cast on the DataSource works only when the loaded layout defines an XML data source.
		/// The controls are taken by index, so their order in the layout's Detail section must
		/// match the order here. If the layout is reordered, the wrong text box lands in a field,
		/// or the cast fails when a control is not a TextBox.
		/// </summary>
		public void InitializeReport()
		{
			this.LoadLayout(this.GetType(), "ZALDETIA.SchedulerNET.PurchaseReportGrouped.rpx");
			// ds is the handle callers use to set FileURL before Run; it refers to the layout's
			// own data source object.
			this.ds = (DataDynamics.ActiveReports.DataSources.XMLDataSource)this.DataSource;
			this.Detail = (DataDynamics.ActiveReports.Detail)this.Sections["Detail"];
			this.TextBox9 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[0]));
			this.TextBox10 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[1]));
			this.TextBox47 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[2]));
			this.txtSALESORDERNUMBER = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[3]));
			this.txtWORKORDERNUMBER = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[4]));
			this.txtQUANTITY = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[5]));
			this.txtCUSTOMER = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[6]));
			this.TextBox50 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[7]));
			this.TextBox51 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[8]));
			this.TextBox52 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[9]));
			this.TextBox53 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[10]));
			this.TextBox55 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[11]));
			this.TextBox48 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[12]));
			this.TextBox49 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[13]));
			this.TextBox56 = ((DataDynamics.ActiveReports.TextBox)(this.Detail.Controls[14]));
		}
		#endregion

		private DataDynamics.ActiveReports.Detail Detail;
		private DataDynamics.ActiveReports.TextBox TextBox9;
		private DataDynamics.ActiveReports.TextBox TextBox10;
		private DataDynamics.ActiveReports.TextBox TextBox47;
		private DataDynamics.ActiveReports.TextBox txtSALESORDERNUMBER;
		private DataDynamics.ActiveReports.TextBox txtWORKORDERNUMBER;
		private DataDynamics.ActiveReports.TextBox txtQUANTITY;
		private DataDynamics.ActiveReports.TextBox txtCUSTOMER;
		private DataDynamics.ActiveReports.TextBox TextBox50;
		private DataDynamics.ActiveReports.TextBox TextBox51;
		private DataDynamics.ActiveReports.TextBox TextBox52;
		private DataDynamics.ActiveReports.TextBox TextBox53;
		private DataDynamics.ActiveReports.TextBox TextBox55;
		private DataDynamics.ActiveReports.TextBox TextBox48;
		private DataDynamics.ActiveReports.TextBox TextBox49;
		private DataDynamics.ActiveReports.TextBox TextBox56;
	}
}
