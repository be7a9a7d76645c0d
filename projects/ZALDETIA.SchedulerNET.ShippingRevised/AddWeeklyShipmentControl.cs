/*
 * A user control that shows a weekly-shipment details editor and a trailer editor on two tabs.
 * Initialize must be called before SaveInput: it passes the data access, configuration and weekly
 * shipment to the details editor, gives the trailer editor a new Shipment, and relays both
 * editors' Dirty events through this control's Dirty event. SaveInput saves both editors and, only
 * if both succeed, copies the trailer fields from that Shipment onto the weekly shipment.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	public class AddWeeklyShipmentControl : System.Windows.Forms.UserControl
	{
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oConfig;
		private WeeklyShipment m_oWeeklyShipment;
		private WeeklyShipmentDetails weeklyShipmentDetails1;
        private ShipmentTrailer shipmentTrailer1;
        private TabControl tabShipment;
        private TabPage tpWeekly;
        private TabPage tpTrailer;
        /// <summary>
        /// Shipment that the trailer editor writes into; its trailer values reach the weekly
        /// shipment only through SaveInput.
        /// </summary>
        private Shipment m_oShipmentTrailer;

		public event ShippingEventHandler Dirty;

		private System.ComponentModel.Container components = null;

		public AddWeeklyShipmentControl()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			 if( disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

        private void InitializeComponent()
        {
            this.weeklyShipmentDetails1 = new ZALDETIA.SchedulerNET.ShippingRevised.WeeklyShipmentDetails();
            this.shipmentTrailer1 = new ZALDETIA.SchedulerNET.ShippingRevised.ShipmentTrailer();
            this.tabShipment = new System.Windows.Forms.TabControl();
            this.tpWeekly = new System.Windows.Forms.TabPage();
            this.tpTrailer = new System.Windows.Forms.TabPage();
            this.tabShipment.SuspendLayout();
            this.tpWeekly.SuspendLayout();
            this.tpTrailer.SuspendLayout();
            this.SuspendLayout();
            // 
            // weeklyShipmentDetails1
            // 
            this.weeklyShipmentDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.weeklyShipmentDetails1.Location = new System.Drawing.Point(3, 3);
            this.weeklyShipmentDetails1.Name = "weeklyShipmentDetails1";
            this.weeklyShipmentDetails1.Size = new System.Drawing.Size(642, 256);
            this.weeklyShipmentDetails1.TabIndex = 0;
            // 
            // shipmentTrailer1
            // 
            this.shipmentTrailer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shipmentTrailer1.Location = new System.Drawing.Point(3, 3);
            this.shipmentTrailer1.Name = "shipmentTrailer1";
            this.shipmentTrailer1.Size = new System.Drawing.Size(642, 256);
            this.shipmentTrailer1.TabIndex = 2;
            // 
            // tabShipment
            // 
            this.tabShipment.Controls.Add(this.tpWeekly);
            this.tabShipment.Controls.Add(this.tpTrailer);
            this.tabShipment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabShipment.Location = new System.Drawing.Point(0, 0);
            this.tabShipment.Name = "tabShipment";
            this.tabShipment.SelectedIndex = 0;
            this.tabShipment.Size = new System.Drawing.Size(656, 288);
            this.tabShipment.TabIndex = 3;
            // 
            // tpWeekly
            // 
            this.tpWeekly.Controls.Add(this.weeklyShipmentDetails1);
            this.tpWeekly.Location = new System.Drawing.Point(4, 22);
            this.tpWeekly.Name = "tpWeekly";
            this.tpWeekly.Padding = new System.Windows.Forms.Padding(3);
            this.tpWeekly.Size = new System.Drawing.Size(648, 262);
            this.tpWeekly.TabIndex = 0;
            this.tpWeekly.Text = "Weekly Shipment";
            this.tpWeekly.UseVisualStyleBackColor = true;
            // 
            // tpTrailer
            // 
            this.tpTrailer.Controls.Add(this.shipmentTrailer1);
            this.tpTrailer.Location = new System.Drawing.Point(4, 22);
            this.tpTrailer.Name = "tpTrailer";
            this.tpTrailer.Padding = new System.Windows.Forms.Padding(3);
            this.tpTrailer.Size = new System.Drawing.Size(648, 262);
            this.tpTrailer.TabIndex = 1;
            this.tpTrailer.Text = "Trailer";
            this.tpTrailer.UseVisualStyleBackColor = true;
            // 
            // AddWeeklyShipmentControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabShipment);
            this.Name = "AddWeeklyShipmentControl";
            this.Size = new System.Drawing.Size(656, 288);
            this.tabShipment.ResumeLayout(false);
            this.tpWeekly.ResumeLayout(false);
            this.tpTrailer.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        public void Initialize(BaseDataAccess da, SchedulerConfiguration config, WeeklyShipment ws, ZALDETIA.User.clsUser user)
        {
            m_oDataAccess = da;
            m_oConfig = config;
            m_oWeeklyShipment = ws;
            m_oShipmentTrailer = new Shipment();

            this.weeklyShipmentDetails1.Dirty += new ShippingEventHandler(OnDirty);
            this.weeklyShipmentDetails1.Initialize(m_oDataAccess, m_oConfig, m_oWeeklyShipment, user);
            this.weeklyShipmentDetails1.TrailerNeeded += new ShippingTrailerEventHandler(OnShippingMethodChanged);

            this.shipmentTrailer1.Dirty += new ShippingEventHandler(OnDirty);
            this.shipmentTrailer1.Initialize(m_oShipmentTrailer, false, m_oDataAccess);
        }

        public bool SaveInput()
		{
			bool isOK = true;

            // Using &= instead of && means the trailer editor's SaveInput still runs when the
            // details editor fails.
            isOK &= weeklyShipmentDetails1.SaveInput();
            isOK &= shipmentTrailer1.SaveInput();

            if (isOK)
            {
                m_oWeeklyShipment.TrailerCapacity = m_oShipmentTrailer.TrailerCapacity;
                m_oWeeklyShipment.TrailerType = m_oShipmentTrailer.TrailerType;
                m_oWeeklyShipment.TruckingID = m_oShipmentTrailer.TruckingID;
                m_oWeeklyShipment.TruckObj = m_oShipmentTrailer.TruckObj;
            }

			return isOK;
		}

		private void OnDirty()
		{
			// Dirty is null until a handler is attached, so this check stops an exception.
			if (Dirty != null)
				Dirty();
		}

        /// <summary>
        /// Tells the trailer editor whether a trailer is needed whenever the details editor raises
        /// TrailerNeeded.
        /// </summary>
        private void OnShippingMethodChanged(object sender, bool isTrailerNeeded, System.EventArgs e)
        {
            shipmentTrailer1.SetIsTrailerNeeded(isTrailerNeeded);
        }
       
    }
}
