/*
 * Edits the weekly schedule fields of a WeeklyShipment: name, zone, method, load, ship and return
 * days, weight type and notes. Initialize stores the data access and shipment, then
 * InitializeControls fills the combos from data-access lists and enums and either applies defaults
 * for a never-saved shipment or selects its stored values. Every handler writes its change
 * straight into the shared shipment and raises Dirty; zone and load-day changes also rebuild the
 * name, and a user-committed method change raises TrailerNeeded. SaveInput then copies every
 * control into the shipment again, drawing a new shipment number for unsaved ones.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TormeVex.Scheduling;


namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Details control for shipping
	/// </summary>
	public class WeeklyShipmentDetails : System.Windows.Forms.UserControl
	{
		#region Data Members

		// reference to the data access layer
		private ZALDETIA.SchedulerNET.BaseDataAccess			m_oDataAccess;
		
		// application configuration
		private ZALDETIA.SchedulerNET.SchedulerConfiguration	m_oConfig;

		// Reference to the current shipment
		private WeeklyShipment						m_oWeeklyShipment;

		// events
		public event ZALDETIA.SchedulerNET.ShippingEventHandler Dirty;
		/// <summary>
		/// Raised with the sender, the selected method's NeedTrailer flag and the event args.
		/// </summary>
		public event ZALDETIA.SchedulerNET.Shipping.ShippingTrailerEventHandler TrailerNeeded;
		
		#endregion
 
		#region Windows Designer Controls

		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.ComboBox cbxWeightType;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.TextBox txtNotes;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.ComboBox cbxShippingMethods;
		private System.Windows.Forms.ComboBox cbxShippingZones;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.TextBox txtShipmentName;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox cbxLoadDay;
		private System.Windows.Forms.ComboBox cbxShipDay;
		private System.Windows.Forms.ComboBox cbxReturnDay;
		private System.Windows.Forms.TextBox txtShipmentNumber;
		private System.Windows.Forms.Label label1;

		#endregion

		// Required designer variable.
		private System.ComponentModel.Container components = null;

		#region public Methods

		/// <summary>
		/// Designer wiring adds no combo items, so no handler runs here; Initialize must run before
		/// user input, since every handler writes to the shipment.
		/// </summary>
		public WeeklyShipmentDetails()
		{

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Component Designer generated codes

		private void InitializeComponent()
		{
			this.label15 = new System.Windows.Forms.Label();
			this.cbxWeightType = new System.Windows.Forms.ComboBox();
			this.label14 = new System.Windows.Forms.Label();
			this.txtNotes = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.cbxShippingMethods = new System.Windows.Forms.ComboBox();
			this.cbxShippingZones = new System.Windows.Forms.ComboBox();
			this.label8 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.txtShipmentName = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cbxLoadDay = new System.Windows.Forms.ComboBox();
			this.cbxShipDay = new System.Windows.Forms.ComboBox();
			this.cbxReturnDay = new System.Windows.Forms.ComboBox();
			this.txtShipmentNumber = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point( 8, 168 );
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size( 104, 17 );
            this.label15.TabIndex = 47;
            this.label15.Text = "Return Day:";
            // 
            // cbxWeightType
            // 
            this.cbxWeightType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxWeightType.Location = new System.Drawing.Point( 448, 16 );
            this.cbxWeightType.Name = "cbxWeightType";
            this.cbxWeightType.Size = new System.Drawing.Size( 192, 21 );
            this.cbxWeightType.TabIndex = 67;
            this.cbxWeightType.SelectedIndexChanged += new System.EventHandler( this.cbxWeightType_SelectedIndexChanged );
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point( 336, 16 );
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size( 104, 23 );
            this.label14.TabIndex = 66;
            this.label14.Text = "Weight Type:";
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point( 448, 40 );
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size( 192, 128 );
            this.txtNotes.TabIndex = 50;
            this.txtNotes.Text = "";
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point( 336, 40 );
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size( 104, 23 );
            this.label10.TabIndex = 49;
            this.label10.Text = "Notes:";
            // 
            // cbxShippingMethods
            // 
            this.cbxShippingMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingMethods.Location = new System.Drawing.Point( 120, 80 );
            this.cbxShippingMethods.Name = "cbxShippingMethods";
            this.cbxShippingMethods.Size = new System.Drawing.Size( 200, 21 );
            this.cbxShippingMethods.TabIndex = 55;
            this.cbxShippingMethods.SelectionChangeCommitted += new System.EventHandler( this.cbxShippingMethods_SelectionChangeCommitted );
            // 
            // cbxShippingZones
            // 
            this.cbxShippingZones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShippingZones.Location = new System.Drawing.Point( 120, 56 );
            this.cbxShippingZones.Name = "cbxShippingZones";
            this.cbxShippingZones.Size = new System.Drawing.Size( 200, 21 );
            this.cbxShippingZones.TabIndex = 52;
            this.cbxShippingZones.SelectedIndexChanged += new System.EventHandler( this.cbxShippingZones_SelectedIndexChanged );
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point( 8, 80 );
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size( 104, 23 );
            this.label8.TabIndex = 54;
            this.label8.Text = "Shipment Method:";
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point( 8, 56 );
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size( 104, 23 );
            this.label7.TabIndex = 51;
            this.label7.Text = "Shipping Zone:";
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point( 8, 120 );
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size( 104, 23 );
            this.label6.TabIndex = 43;
            this.label6.Text = "Load Day:";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point( 8, 144 );
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size( 104, 23 );
            this.label5.TabIndex = 45;
            this.label5.Text = "Ship Day:";
            // 
            // txtShipmentName
            // 
            this.txtShipmentName.Location = new System.Drawing.Point( 120, 32 );
            this.txtShipmentName.Name = "txtShipmentName";
            this.txtShipmentName.Size = new System.Drawing.Size( 200, 20 );
            this.txtShipmentName.TabIndex = 40;
            this.txtShipmentName.Text = "";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point( 8, 32 );
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size( 104, 23 );
            this.label2.TabIndex = 39;
            this.label2.Text = "Shipment Name:";
            // 
            // cbxLoadDay
            // 
            this.cbxLoadDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxLoadDay.Location = new System.Drawing.Point( 120, 120 );
            this.cbxLoadDay.Name = "cbxLoadDay";
            this.cbxLoadDay.Size = new System.Drawing.Size( 200, 21 );
            this.cbxLoadDay.TabIndex = 68;
            this.cbxLoadDay.SelectionChangeCommitted += new System.EventHandler( this.cbxLoadDay_SelectionChangeCommitted );
            // 
            // cbxShipDay
            // 
            this.cbxShipDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShipDay.Location = new System.Drawing.Point( 120, 144 );
            this.cbxShipDay.Name = "cbxShipDay";
            this.cbxShipDay.Size = new System.Drawing.Size( 200, 21 );
            this.cbxShipDay.TabIndex = 69;
            this.cbxShipDay.SelectionChangeCommitted += new System.EventHandler( this.cbxShipDay_SelectionChangeCommitted );
            // 
            // cbxReturnDay
            // 
            this.cbxReturnDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxReturnDay.Location = new System.Drawing.Point( 120, 168 );
            this.cbxReturnDay.Name = "cbxReturnDay";
            this.cbxReturnDay.Size = new System.Drawing.Size( 200, 21 );
            this.cbxReturnDay.TabIndex = 70;
            this.cbxReturnDay.SelectionChangeCommitted += new System.EventHandler( this.cbxReturnDay_SelectionChangeCommitted );
            // 
            // txtShipmentNumber
            // 
            this.txtShipmentNumber.Location = new System.Drawing.Point( 120, 8 );
            this.txtShipmentNumber.Name = "txtShipmentNumber";
            this.txtShipmentNumber.ReadOnly = true;
            this.txtShipmentNumber.Size = new System.Drawing.Size( 200, 20 );
            this.txtShipmentNumber.TabIndex = 72;
            this.txtShipmentNumber.Text = "N/A";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point( 8, 8 );
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size( 104, 23 );
            this.label1.TabIndex = 71;
            this.label1.Text = "Shipment #:";
            // 
            // WeeklyShipmentDetails
            // 
            this.Controls.AddRange( new System.Windows.Forms.Control[] {  this.txtShipmentNumber,
                                                                          this.label1,
                                                                          this.cbxReturnDay,
                                                                          this.cbxShipDay,
                                                                          this.cbxLoadDay,
                                                                          this.label15,
                                                                          this.cbxWeightType,
                                                                          this.label14,
                                                                          this.txtNotes,
                                                                          this.label10,
                                                                          this.cbxShippingMethods,
                                                                          this.cbxShippingZones,
                                                                          this.label8,
                                                                          this.label7,
                                                                          this.label6,
                                                                          this.label5,
                                                                          this.txtShipmentName,
                                                                          this.label2} );
            this.Name = "WeeklyShipmentDetails";
            this.Size = new System.Drawing.Size( 648, 200 );
            this.ResumeLayout( false );

        }
		#endregion

		#region Initialization

		/// <summary>
		/// Initialize the control
		/// </summary>
		/// <param name="dataAccess">Reference to the data access layer</param>
		/// <param name="config">Application configuration</param>
		/// <param name="ws">Shipment</param>
		public void Initialize( ZALDETIA.SchedulerNET.BaseDataAccess dataAccess, 
			ZALDETIA.SchedulerNET.SchedulerConfiguration config, 
			WeeklyShipment ws)
		{
			m_oDataAccess = dataAccess;
			m_oConfig = config;
			m_oWeeklyShipment = ws;

			// Each list is cleared before filling, so calling Initialize again does not duplicate
			// items.
			InitializeControls();

		}

		private void InitializeControls()
		{
			// Zones and methods go into the combos as objects, which the later casts and ID
			// matches rely on.
			ShippingZoneList alShippingZones = m_oDataAccess.GetShippingZones();
			ShippingMethodList alShippingMethods = m_oDataAccess.GetShippingMethods();

			// DayOfWeek runs Sunday = 0 to Saturday = 6, so a combo index equals the day value;
			// the shipment stores days as these indexes.
			cbxLoadDay.Items.Clear();
			cbxShipDay.Items.Clear();
			cbxReturnDay.Items.Clear();
			foreach ( DayOfWeek eDayOfWeek in Enum.GetValues(typeof(DayOfWeek)) )
			{
				cbxLoadDay.Items.Add(eDayOfWeek);
				cbxShipDay.Items.Add(eDayOfWeek);
				cbxReturnDay.Items.Add(eDayOfWeek);
			}

			cbxWeightType.Items.Clear();
			// Weight types are added as name strings, so the selected index, not the item, carries
			// the value.
			foreach( WeightType eWT in Enum.GetValues(typeof(WeightType)) )
			{
				cbxWeightType.Items.Add(eWT.ToString());
			}


			cbxShippingZones.Items.Clear();
			foreach(ShippingZone oSZ in alShippingZones)
			{
				cbxShippingZones.Items.Add(oSZ);
			}

			cbxShippingMethods.Items.Clear();
			foreach(ShippingMethod oSM in alShippingMethods)
			{
				cbxShippingMethods.Items.Add(oSM);
			}

			if(m_oWeeklyShipment.LastUpdated == DateTime.MinValue)
			{
			// Load and ship days default to today, e.g. a Wednesday gives index 3.
			cbxLoadDay.SelectedIndex = (int)DateTime.Today.DayOfWeek;
			// Programmatic index changes do not raise SelectionChangeCommitted, so these day
			// defaults reach the shipment only through SaveInput.
			cbxShipDay.SelectedIndex = (int)DateTime.Today.DayOfWeek;
			// -1 leaves the return day unselected, and SaveInput stores that -1 as is.
			cbxReturnDay.SelectedIndex = -1;

			txtNotes.Text = "";
			// Setting -1 after items are added raises SelectedIndexChanged with no selected zone.
			cbxShippingZones.SelectedIndex = -1;
			// The method stays unselected and no TrailerNeeded is raised during setup.
			cbxShippingMethods.SelectedIndex = -1;
			// Setting this index raises SelectedIndexChanged, which writes the weight type into
			// the shipment and raises Dirty during setup.
			cbxWeightType.SelectedIndex = (int)WeightType.Gross;
			}
			else
			{
				// The stored zone and method are found in the lists by ID. Selecting the zone
				// renames the shipment, so the stored name is put back afterwards.
				string sName = m_oWeeklyShipment.Name;
				// Stored days must be -1 to 6 or the ComboBox setter throws; like the defaults,
				// these settings raise no committed handler.
				cbxLoadDay.SelectedIndex = m_oWeeklyShipment.LoadDay;
				cbxShipDay.SelectedIndex = m_oWeeklyShipment.ShipDay;
				cbxReturnDay.SelectedIndex = m_oWeeklyShipment.ReturnDay;
				// Setting the stored weight type writes the same value back, raising Dirty only
				// when the index actually changes.
				cbxWeightType.SelectedIndex = (int)m_oWeeklyShipment.WeightType;
				// The loop is skipped for a null zone and does not stop at a match, so with
				// duplicate IDs the last one is selected; with no match no zone is selected.
				for(int index = 0; m_oWeeklyShipment.ShippingZone != null && index < cbxShippingZones.Items.Count; index++)
				{
					if(((ShippingZone)cbxShippingZones.Items[index]).ShippingZoneID == m_oWeeklyShipment.ShippingZone.ShippingZoneID)
						cbxShippingZones.SelectedIndex = index;
				}
				// Selecting the method by index raises no SelectionChangeCommitted, so loading
				// never raises TrailerNeeded.
				for(int index = 0; m_oWeeklyShipment.ShippingMethod != null && index < cbxShippingMethods.Items.Count; index++)
				{
					if(((ShippingMethod)cbxShippingMethods.Items[index]).ShippingMethodID == m_oWeeklyShipment.ShippingMethod.ShippingMethodID)
						cbxShippingMethods.SelectedIndex = index;
				}
				m_oWeeklyShipment.Name = sName;
				txtShipmentName.Text = sName;
				txtNotes.Text = m_oWeeklyShipment.Notes;
			}
			// Shown in both branches; a new shipment shows its current number until SaveInput
			// draws one.
			txtShipmentNumber.Text = m_oWeeklyShipment.ShipmentNumber.ToString();
	
		}

		#endregion

		#region public Methods

		/// <summary>
		/// Save user input 
		/// </summary>
		/// <returns></returns>
		public bool SaveInput()
		{
			
			bool isSuccessful = false;
			if(ValidateInput())
			{
				// A LastUpdated of MinValue marks a shipment never saved, so only then is a new
				// shipment number drawn.
				if(m_oWeeklyShipment.LastUpdated == DateTime.MinValue)
				{
					m_oWeeklyShipment.ShipmentNumber = m_oDataAccess.GetNextShipmentNumber();
				}
				// The name comes from the text box, so it holds either a manual edit or the last
				// name rebuilt by a zone or load-day change.
				m_oWeeklyShipment.Name        = txtShipmentName.Text;
				// Zone and method are null when nothing is selected.
				m_oWeeklyShipment.ShippingZone = (ShippingZone)cbxShippingZones.SelectedItem;
				m_oWeeklyShipment.ShippingMethod = (ShippingMethod) cbxShippingMethods.SelectedItem;
				m_oWeeklyShipment.LoadDay = cbxLoadDay.SelectedIndex;
				m_oWeeklyShipment.ShipDay = cbxShipDay.SelectedIndex;
				m_oWeeklyShipment.ReturnDay = cbxReturnDay.SelectedIndex;
				// Weight type is stored by index, which assumes the WeightType values run 0, 1, 2
				// in declaration order.
				m_oWeeklyShipment.WeightType = (WeightType)cbxWeightType.SelectedIndex;
				m_oWeeklyShipment.Notes       = txtNotes.Text;

				isSuccessful = true;
			}

			return isSuccessful;
		}

		/// <summary>
		/// Always returns true, so SaveInput always saves and returns true.
		/// </summary>
		private bool ValidateInput()
		{
			bool isValid = true;
			return isValid;
		}

		
		#endregion

		#region UI Events

		/// <summary>
		/// Runs on programmatic changes as well as user ones; at index -1 the zone becomes null and
		/// the name is left alone, but Dirty is still raised.
		/// </summary>
		private void cbxShippingZones_SelectedIndexChanged(object sender, System.EventArgs e)
		{

			// update the shipment name when the zone was changed
			m_oWeeklyShipment.ShippingZone = (ShippingZone)cbxShippingZones.SelectedItem;
			// The shipment name is built as load day then zone, e.g. "Monday North"; a manual name
			// edit is overwritten here.
			if(m_oWeeklyShipment.ShippingZone != null)
			{
				m_oWeeklyShipment.Name = ((DayOfWeek)cbxLoadDay.SelectedIndex).ToString() + " " + m_oWeeklyShipment.ShippingZone.Name;
				txtShipmentName.Text=m_oWeeklyShipment.Name;
			}
			if(Dirty!=null)
				Dirty();
		}

		private void cbxShippingMethods_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			m_oWeeklyShipment.ShippingMethod = (ShippingMethod)cbxShippingMethods.SelectedItem;
			
			if(Dirty!=null)
				Dirty();

			// Subscribers learn whether the chosen method needs a trailer, so they can show or
			// hide trailer input.
			if (TrailerNeeded!=null)
				TrailerNeeded(sender, m_oWeeklyShipment.ShippingMethod.NeedTrailer,e);
		}

		private void cbxLoadDay_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			// The new load day is stored before the name is rebuilt from the shipment's zone,
			// which the zone handler keeps in step with the zone combo.
			m_oWeeklyShipment.LoadDay = cbxLoadDay.SelectedIndex;

			// update the shipment name when the load day was changed
			if(cbxShippingZones.SelectedIndex >= 0)	
			{
				m_oWeeklyShipment.Name = ((DayOfWeek)cbxLoadDay.SelectedIndex).ToString() + " " + m_oWeeklyShipment.ShippingZone.Name;
				txtShipmentName.Text=m_oWeeklyShipment.Name;
			}
			if(Dirty!=null)
				Dirty();
		}

		private void cbxShipDay_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			// Ship and return days only store the index; they never affect the name.
			m_oWeeklyShipment.ShipDay = cbxShipDay.SelectedIndex;
			if(Dirty!=null)
				Dirty();
		}

		private void cbxReturnDay_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			m_oWeeklyShipment.ReturnDay = cbxReturnDay.SelectedIndex;
			if(Dirty!=null)
				Dirty();
		}

		private void cbxWeightType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The index maps straight to WeightType as in SaveInput; this also runs when the index
			// is set during setup.
			m_oWeeklyShipment.WeightType = (WeightType)cbxWeightType.SelectedIndex;
			if(Dirty!=null)
				Dirty();
		}
		#endregion
	}
}
