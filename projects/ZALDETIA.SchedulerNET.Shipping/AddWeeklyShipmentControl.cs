/*
 * A user control with two tabs, one for weekly shipment details and one for a trailer editor,
 * whose input it merges into one WeeklyShipment. Initialize must run before SaveInput. It stores
 * the data access and configuration, creates a separate Shipment for the trailer fields, and
 * relays both editors' Dirty events through this control's Dirty event. It also passes the details
 * editor's TrailerNeeded flag to the trailer editor. SaveInput saves both editors and copies the
 * trailer fields onto the weekly shipment only when both succeed.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

using Infragistics.Win.UltraWinGrid;

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for AddWeeklyShipmentControl.
	/// </summary>
	public class AddWeeklyShipmentControl : System.Windows.Forms.UserControl
	{
		private WeeklyShipmentDetails weeklyShipmentDetails1;
		private ActiproSoftware.Controls.TabStripPanel tabStripPanel1;
		private ShipmentTrailer shipmentTrailer1;
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oConfig;
		private WeeklyShipment m_oWeeklyShipment;
		/// <summary>
		/// Holds the trailer tab's edits apart from the weekly shipment until a save passes.
		/// </summary>
		private Shipment m_oShipmentTrailer;
		private System.Windows.Forms.Panel panel_upper;
		private System.Windows.Forms.Panel panel_lower;
		private System.ComponentModel.Container components;

		/// <summary>
		/// Backing delegate for Dirty; add and remove lock the instance so concurrent subscribers
		/// are not lost.
		/// </summary>
		private ShippingEventHandler DirtyEvent;
		public event ShippingEventHandler Dirty
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				DirtyEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				DirtyEvent -= value;
			}
		}

		public AddWeeklyShipmentControl() : base()
		{
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.weeklyShipmentDetails1 = new WeeklyShipmentDetails();
			this.tabStripPanel1 = new ActiproSoftware.Controls.TabStripPanel();
			this.shipmentTrailer1 = new ShipmentTrailer();
			this.panel_upper = new System.Windows.Forms.Panel();
			this.panel_lower = new System.Windows.Forms.Panel();
			this.panel_upper.SuspendLayout();
			this.panel_lower.SuspendLayout();
			this.SuspendLayout();
			// 
			// weeklyShipmentDetails1
			// 
			this.weeklyShipmentDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.weeklyShipmentDetails1.Name = "weeklyShipmentDetails1";
			this.weeklyShipmentDetails1.Size = new System.Drawing.Size(656, 264);
			this.weeklyShipmentDetails1.TabIndex = 0;
			// 
			// tabStripPanel1
			// 
			this.tabStripPanel1.Items.AddRange(new ActiproSoftware.Controls.TabStripPanelItem[] {
																									new ActiproSoftware.Controls.TabStripPanelItem("Weekly Shipment", -1, null, this.weeklyShipmentDetails1),
																									new ActiproSoftware.Controls.TabStripPanelItem("Trailer", -1, null, this.shipmentTrailer1)});
			this.tabStripPanel1.Name = "tabStripPanel1";
			this.tabStripPanel1.Size = new System.Drawing.Size(654, 24);
			this.tabStripPanel1.TabIndex = 1;
			// 
			// shipmentTrailer1
			// 
			this.shipmentTrailer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.shipmentTrailer1.Name = "shipmentTrailer1";
			this.shipmentTrailer1.Size = new System.Drawing.Size(656, 264);
			this.shipmentTrailer1.TabIndex = 2;
			// 
			// panel_upper
			// 
			this.panel_upper.Controls.AddRange(new System.Windows.Forms.Control[] {
																								 this.tabStripPanel1});
			this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_upper.Name = "panel_upper";
			this.panel_upper.Size = new System.Drawing.Size(656, 24);
			this.panel_upper.TabIndex = 3;
			// 
			// panel_lower
			// 
			this.panel_lower.Controls.AddRange(new System.Windows.Forms.Control[] {
																								 this.weeklyShipmentDetails1,
																								 this.shipmentTrailer1});
			this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_lower.Location = new System.Drawing.Point(0, 24);
			this.panel_lower.Name = "panel_lower";
			this.panel_lower.Size = new System.Drawing.Size(656, 264);
			this.panel_lower.TabIndex = 4;
			// 
			// AddEditWeeklyShipmentControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																			this.panel_lower,
																			this.panel_upper});
			this.Name = "AddEditWeeklyShipmentControl";
			this.Size = new System.Drawing.Size(656, 288);
			this.panel_upper.ResumeLayout(false);
			this.panel_lower.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		public void Initialize(BaseDataAccess da, SchedulerConfiguration config, WeeklyShipment ws)
		{
			m_oDataAccess = da;
			m_oConfig = config;
			m_oWeeklyShipment = ws;
			m_oShipmentTrailer = new Shipment(m_oConfig.UseFENMEROSchema);
			weeklyShipmentDetails1.Dirty += new ShippingEventHandler(OnDirty);
			weeklyShipmentDetails1.Initialize(m_oDataAccess,m_oConfig, m_oWeeklyShipment);
			weeklyShipmentDetails1.TrailerNeeded += new ShippingTrailerEventHandler(OnShippingMethodChanged);

			shipmentTrailer1.Dirty += new ShippingEventHandler(OnDirty);
			shipmentTrailer1.Initialize(m_oShipmentTrailer,false,m_oDataAccess);
		}

		public bool SaveInput() 
		{
			bool isValid = true;
			// The non-short-circuit &= still runs the trailer editor's SaveInput when the details
			// editor fails, so both editors always save.
			isValid &= weeklyShipmentDetails1.SaveInput();
			isValid &= shipmentTrailer1.SaveInput();

			// On failure the weekly shipment's trailer fields keep their previous values.
			if(isValid)
			{
				m_oWeeklyShipment.TrailerCapacity = m_oShipmentTrailer.TrailerCapacity;
				m_oWeeklyShipment.TrailerType = m_oShipmentTrailer.TrailerType;
				m_oWeeklyShipment.TruckingID = m_oShipmentTrailer.TruckingID;
				m_oWeeklyShipment.TruckObj = m_oShipmentTrailer.TruckObj;
			}
			return isValid;
		}
		#region event handlers
		private void OnDirty()
		{
			// Null when nothing has subscribed to Dirty.
			if (DirtyEvent != null)
			{
				DirtyEvent();
			}
		}
		/// <summary>
		/// Sender and e are ignored; only the flag is forwarded.
		/// </summary>
		private void OnShippingMethodChanged(object sender, bool isTrailerNeeded, EventArgs e)
		{
			shipmentTrailer1.SetIsTrailerNeeded(isTrailerNeeded);
		}
		#endregion
	}
}
