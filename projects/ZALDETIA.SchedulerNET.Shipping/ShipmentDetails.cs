/*
 * Shows one Shipment in a set of controls for editing and writes the edited values back into that
 * same object. The host calls Initialize first. It stores the shipment, data access and
 * configuration, loads the zone and method lists, fills the combo boxes and then copies the
 * shipment into the controls. SaveInput later copies the controls back into the shipment, checks
 * the name and numbers a shipment that was never saved. User actions raise events the host
 * subscribes to, and RefreshControl or RefreshWeightCalculations redisplay the totals after the
 * shipment's work orders change.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

using ZALDETIA.SchedulerNET;

#endregion

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for ShipmentDetails.
	/// </summary>
	public class ShipmentDetails : System.Windows.Forms.UserControl
	{
		private clsApplicationObject	m_clsAppObject;
		private BaseDataAccess			m_oDataAccess;
		private SchedulerConfiguration	m_oConfig;
		private Shipment				m_oShipment;
		/// <summary>
		/// Holds the last selection returned by the work order dialog, which is handed to
		/// AddWorkOrders.
		/// </summary>
		private WorkOrderList			m_alWOrkOrders;
		/// <summary>
		/// Zones and methods are loaded once in Initialize; the combo boxes are built from them,
		/// and SaveInput looks up IDs in them by the selected name.
		/// </summary>
		private ShippingZoneList		m_alShippingZones;
		private ShippingMethodList		m_alShippingMethods;
		/// <summary>
		/// Decides whether LoadInput copies the shipment's values into the controls or resets the
		/// controls to new-shipment defaults.
		/// </summary>
		private bool					m_bIsEdit;

		/// <summary>
		/// Raised with no arguments by user edits and by LoadInput, including for programmatic
		/// selection changes that fire the change handlers.
		/// </summary>
		public event ShippingEventHandler	Dirty;
		/// <summary>
		/// Each override event receives the zone, method or tracking number text to apply.
		/// </summary>
		public event ShippingEventHandler2	OverrideShipZone;
		public event ShippingEventHandler2	OverrideShipMethod;
		public event ShippingEventHandler2	OverrideTrackingNumber;
		public event ShippingEventHandler3	AddWorkOrders;
		/// <summary>
		/// Receives the sender, the selected method's NeedTrailer flag and the event args, which
		/// are null when raised from LoadInput.
		/// </summary>
		public event ShippingTrailerEventHandler TrailerNeeded;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.TextBox txtShipmentNumber;
		private System.Windows.Forms.TextBox txtShipmentName;
		private System.Windows.Forms.ComboBox cbxStatus;
		private System.Windows.Forms.DateTimePicker dtShipDate;
		private System.Windows.Forms.DateTimePicker dtLoadDate;
		private System.Windows.Forms.TextBox txtCreationDate;
		private System.Windows.Forms.TextBox txtTrackingNumber;
		private System.Windows.Forms.ComboBox cbxShippingZones;
		private System.Windows.Forms.ComboBox cbxShippingMethods;
		private System.Windows.Forms.TextBox txtNotes;
		private System.Windows.Forms.CheckBox ckxFinishPlanning;
		private System.Windows.Forms.TextBox txtTotWOCount;
		private System.Windows.Forms.TextBox txtWOWeight;
		private System.Windows.Forms.TextBox txtTotWOCapacity;
		private System.Windows.Forms.ComboBox cbxWeightType;
		private System.Windows.Forms.Button btnSelectWO;
		private System.Windows.Forms.Button btnOverrideWOShipZone;
		private System.Windows.Forms.Button btnOverrideWOShipMethod;
		private System.Windows.Forms.Button btnOverrideTrackingNumber;
		private System.Windows.Forms.DateTimePicker dtReturnDate;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.ErrorProvider errorProvider1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        public string NewShippingMethod
        {
            get
            {
                // The method combo holds ShippingMethod objects, so this returns their trimmed
                // ToString text, or an empty string when nothing is selected.
                if (cbxShippingMethods.SelectedItem != null)
                    return cbxShippingMethods.SelectedItem.ToString().Trim();
                else
                    return string.Empty;
            }
        }

        public string NewShippingZone
        {
            get
            {
                if (cbxShippingZones.SelectedItem != null)
                    return cbxShippingZones.SelectedItem.ToString().Trim();
                else
                    return string.Empty;
            }
        }

        public string NewTrackingNumber
        {
            get { return txtTrackingNumber.Text.Trim(); }
        }

        public int NewShipmentNumber
        {
            // Reads m_oShipment, so it needs Initialize first; after SaveInput on an unsaved
            // shipment it returns the number from UpdateNextShipmentNumber.
            get { return m_oShipment.ShipmentNumber; }
        }

		public ShipmentDetails()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		public void Initialize(clsApplicationObject ClsAppObject, Shipment shipment, bool isEdit, BaseDataAccess dataAccess, SchedulerConfiguration config)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess  = dataAccess;
			m_oConfig      = config;
			m_oShipment    = shipment;
			m_bIsEdit	   = isEdit;

			// Both lists must be loaded before InitializeControls fills the combos, and LoadInput
			// must follow so that its selections can match existing items.
			m_alShippingZones		= m_oDataAccess.GetShippingZones();
			m_alShippingMethods		= m_oDataAccess.GetShippingMethods();

			InitializeControls();
			LoadInput();
		}

		public void RefreshControl(Shipment shipment)
		{
			// Only the reference and the totals are updated; the other controls keep showing
			// values loaded from the previous shipment.
			m_oShipment = shipment;
			RefreshWeightCalculations();
		}


		/// <summary>
		/// Call this function from the main form's save all to save the shipment information
		/// entered by the user.
		/// </summary>
		/// <returns></returns>
		public bool SaveInput()
		{
			// Stays false unless validation passes and every field has been copied into the
			// shipment.
			bool bSuccess = false;

			if (ValidateInput())
			{
				#region Check Shipment Name existence
				// A blank or whitespace-only name shows a message, clears the box, focuses it if
				// enabled and returns false before the shipment is changed.
				if (txtShipmentName.Text.Trim().Length == 0)
				{
					ZALDETIABox.Show("Please enter a valid Shipment name to continue ! ", "Error");
					txtShipmentName.Text = "";
					if (txtShipmentName.Enabled == true)
					{
						txtShipmentName.Focus();
					}
					return false;
				}

				if (m_oConfig.AllowDuplicateShippingName == false)
				{
					// The database check runs only when the name changed, ignoring case, or the
					// shipment was never saved. For example, renaming an existing "Route A" to
					// "route a" skips the check.
					if (m_oShipment.Name.ToLower() != txtShipmentName.Text.ToLower() || m_oShipment.LastUpdated == System.DateTime.MinValue)
					{
						if (m_oDataAccess.CheckShipmentName(txtShipmentName.Text) == true)
						{
							ZALDETIABox.Show(" Shipment Name  \"" + txtShipmentName.Text + "\" already exists in database !", "Error");
							return false;
						}
					}
				}
				// The name is stored untrimmed, as typed.
				m_oShipment.Name = txtShipmentName.Text;

				if (m_oShipment.LastUpdated == DateTime.MinValue)
				{
					// A new shipment gets its number here, after the name checks pass.
					m_oShipment.ShipmentNumber = m_oDataAccess.UpdateNextShipmentNumber();
				}


				#endregion
				// The index maps to a status only because InitializeControls adds the names in
				// Enum.GetValues order, and the cast matches when the enum values run 0, 1, 2 and
				// so on.
				m_oShipment.Status				= (ShipmentStatus)cbxStatus.SelectedIndex;
				// An unchecked date picker clears the shipment's stored date to DateTime.MinValue,
				// which LoadInput treats as a date that was never set.
				if (dtLoadDate.Checked == true)
				{
					m_oShipment.LoadDate		= dtLoadDate.Value;
				}
				else
				{
					m_oShipment.LoadDate		= DateTime.MinValue;
				}
				if (dtShipDate.Checked == true)
				{
					m_oShipment.ShipDate		= dtShipDate.Value;
				}
				else
				{
					m_oShipment.ShipDate		= DateTime.MinValue;
				}
				if (dtReturnDate.Checked == true)
				{
					m_oShipment.ReturnDate		= dtReturnDate.Value;
				}
				else
				{
					m_oShipment.ReturnDate		= DateTime.MinValue;
				}
				m_oShipment.Notes				= txtNotes.Text;
				// With no zone selected, the shipment keeps its previous zone name and ID.
				if (cbxShippingZones.SelectedItem != null)
				{
					m_oShipment.ShippingZone		= cbxShippingZones.SelectedItem.ToString();
					// The ID is found by matching the selected name in the loaded zone list and is
					// stored as a string.
					m_oShipment.ShippingZoneID      = System.Convert.ToString(MyUtilities.FindSelectedShipZone(m_alShippingZones, m_oShipment.ShippingZone).ShippingZoneID);
				}
				if (cbxShippingMethods.SelectedItem != null)
				{
					m_oShipment.ShippingMethod		= cbxShippingMethods.SelectedItem.ToString();
					// The lookup uses the ToString text of the selected ShippingMethod item.
					m_oShipment.ShippingMethodID    = MyUtilities.FindSelectedShipMethod(m_alShippingMethods, m_oShipment.ShippingMethod).ShippingMethodID;
				}
				m_oShipment.TrackingNumber		= txtTrackingNumber.Text;
				m_oShipment.WeightType			= (WeightType)cbxWeightType.SelectedIndex;
				m_oShipment.IsFinishPlanning	= ckxFinishPlanning.Checked;

				bSuccess = true;
			} // if (ValidateInput())

			return bSuccess;
		}

		/// <summary>
		///     Function to reset all the combo boxes (add in values) and refresh values. 
		/// </summary>
		/// 
		private void InitializeControls()
		{
			//Initialize shipment status combo box
			cbxStatus.Items.Clear();
			// Enum names are added in GetValues order, so item i stands for the i-th value;
			// SaveInput and LoadInput rely on this.
			foreach (ShipmentStatus eStatus in Enum.GetValues(typeof(ShipmentStatus)))
			{
				cbxStatus.Items.Add(eStatus.ToString());
			}

			//Other combo boxes
			cbxWeightType.Items.Clear();
			foreach (WeightType eType in Enum.GetValues(typeof(WeightType)))
			{
				cbxWeightType.Items.Add(eType.ToString());
			}

			cbxShippingZones.Items.Clear();
			// The zone combo holds plain name strings, which LoadInput selects by equality with
			// the shipment's zone name.
			for (int i = 0; i < m_alShippingZones.Count; i++)
			{
				ShippingZone zone = m_alShippingZones[i];
				cbxShippingZones.Items.Add(zone.Name);
			}

			cbxShippingMethods.Items.Clear();
			for (int i = 0; i < m_alShippingMethods.Count; i++)
			{
				ShippingMethod method = m_alShippingMethods[i];
				// The method combo holds the ShippingMethod objects themselves, so LoadInput and
				// the change handler can cast SelectedItem back to read Name and NeedTrailer.
				cbxShippingMethods.Items.Add(method);
			}
		}

		
		/// <summary>
		/// Update the totals of this shipment.
		/// </summary>
		public void RefreshWeightCalculations()
		{
			// RefreshControl can pass a null shipment, which leaves the displayed totals
			// unchanged.
			if (m_oShipment == null)
			{
				return;
			}
			txtTotWOCount.Text = m_oShipment.TotalWOCount.ToString();
			txtTotWOCapacity.Text = m_oShipment.TrailerCapacity.ToString();

			// Must run before ActualTrailerCapacity is read below, or the displayed weight would
			// not be recomputed.
			m_oShipment.SetActualTrailerCapacity();
			txtWOWeight.Text = m_oShipment.ActualTrailerCapacity.ToString();
			// The error is cleared and then set only when the load exceeds the capacity; for
			// example, 12000 against 10000 shows it. When the flag is off, an earlier error is
			// neither set nor cleared.
			if (m_oConfig.ShipmentOverCapacity == true)
			{
				errorProvider1.SetError(txtWOWeight, "");
				if (m_oShipment.ActualTrailerCapacity > m_oShipment.TrailerCapacity)
				{
					errorProvider1.SetError(txtWOWeight, "Overload Capacity !");

				}
			}

		}


		/// <summary>
		/// Function to load in all the relevent input to be used in this form.
		/// </summary>
		private void LoadInput()
		{
			if (m_oShipment == null)
			{
				return;
			}
			txtShipmentNumber.Text = m_oShipment.ShipmentNumber.ToString();
			txtCreationDate.Text   = m_oShipment.CreationDate.ToLongDateString();

			// Totals are shown for both new and edited shipments, before the branch.
			RefreshWeightCalculations();

			if (m_bIsEdit == true)
			{
				txtShipmentName.Text = m_oShipment.Name;
				cbxStatus.SelectedIndex = (int)(m_oShipment.Status);
				// Since Shipment status will determine if any changes will be applied to the database,
				//		don't allow user access for now
				cbxStatus.Enabled = false;

				// A DateTime.MinValue date leaves its picker unchecked and raises Dirty, so Dirty
				// is raised once for each of the three missing dates.
				if (m_oShipment.LoadDate != DateTime.MinValue)
				{
					dtLoadDate.Value = m_oShipment.LoadDate;
					dtLoadDate.Checked = true;
				}
				else
				{
					if (Dirty != null)
					{
						Dirty();
					}
				}

				if (m_oShipment.ShipDate != DateTime.MinValue)
				{
					dtShipDate.Value = m_oShipment.ShipDate;
					dtShipDate.Checked = true;
				}
				else
				{
					if (Dirty != null)
					{
						Dirty();
					}
				}
				if (m_oShipment.ReturnDate != DateTime.MinValue)
				{
					dtReturnDate.Value = m_oShipment.ReturnDate;
					dtReturnDate.Checked = true;
				}
				else
				{
					if (Dirty != null)
					{
						Dirty();
					}
				}
				txtNotes.Text			= m_oShipment.Notes;
				// When the selection changes, the zone change handler runs and raises Dirty.
				cbxShippingZones.SelectedItem	= m_oShipment.ShippingZone;

				//Reset shipping method and update grid sort-level needTrailer
				for (int index = 0; index < cbxShippingMethods.Items.Count; index++)
				{
					ShippingMethod meth = (ShippingMethod)cbxShippingMethods.Items[index];
					if (meth.Name == m_oShipment.ShippingMethod)
					{
						cbxShippingMethods.SelectedIndex = index;
						if (TrailerNeeded != null)
						{
							TrailerNeeded(this, meth.NeedTrailer, null);
						}
						break;
					}
				}

				txtTrackingNumber.Text	= m_oShipment.TrackingNumber;
				// Uses the same index-to-enum mapping as the status combo.
				cbxWeightType.SelectedIndex = (int)(m_oShipment.WeightType);
				// A change in the checked state runs ckxFinishPlanning_CheckedChanged, which
				// raises Dirty.
				ckxFinishPlanning.Checked = m_oShipment.IsFinishPlanning;
			}

			else
			{
				// Defaults for a new shipment: the first status, unchecked dates, no zone or
				// method, and the second WeightType entry.
				txtShipmentName.Text			= "Unassigned";
				cbxStatus.SelectedIndex			= 0;
				dtLoadDate.Checked				= false;
				dtShipDate.Checked				= false;
				dtReturnDate.Checked			= false;
				txtNotes.Text					= "";
				cbxShippingZones.SelectedIndex	= -1;
				// Moving to -1 runs the method handler, which raises Dirty but skips TrailerNeeded
				// because SelectedItem is null.
				cbxShippingMethods.SelectedIndex = -1;
				txtTrackingNumber.Text			= "";
				cbxWeightType.SelectedIndex		= 1;
				ckxFinishPlanning.Checked		= false;
			}
		}


		/// <summary>
		/// Function to validate the data inputted into this form.
		/// </summary>
		/// <returns></returns>
		private bool ValidateInput()
		{
			bool bSuccess = true;

			return bSuccess;
		}

		#region Windows Form Designer generated code

		#region InitializeComponent
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.txtShipmentNumber = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.txtShipmentName = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.cbxStatus = new System.Windows.Forms.ComboBox();
			this.dtShipDate = new System.Windows.Forms.DateTimePicker();
			this.dtLoadDate = new System.Windows.Forms.DateTimePicker();
			this.txtCreationDate = new System.Windows.Forms.TextBox();
			this.txtTrackingNumber = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.cbxShippingZones = new System.Windows.Forms.ComboBox();
			this.cbxShippingMethods = new System.Windows.Forms.ComboBox();
			this.txtNotes = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.ckxFinishPlanning = new System.Windows.Forms.CheckBox();
			this.txtTotWOCount = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.txtWOWeight = new System.Windows.Forms.TextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.txtTotWOCapacity = new System.Windows.Forms.TextBox();
			this.label13 = new System.Windows.Forms.Label();
			this.label14 = new System.Windows.Forms.Label();
			this.cbxWeightType = new System.Windows.Forms.ComboBox();
			this.btnSelectWO = new System.Windows.Forms.Button();
			this.btnOverrideWOShipZone = new System.Windows.Forms.Button();
			this.btnOverrideWOShipMethod = new System.Windows.Forms.Button();
			this.btnOverrideTrackingNumber = new System.Windows.Forms.Button();
			this.dtReturnDate = new System.Windows.Forms.DateTimePicker();
			this.label15 = new System.Windows.Forms.Label();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider();
			this.SuspendLayout();
			// 
			// txtShipmentNumber
			// 
			this.txtShipmentNumber.Location = new System.Drawing.Point(120, 16);
			this.txtShipmentNumber.Name = "txtShipmentNumber";
			this.txtShipmentNumber.ReadOnly = true;
			this.txtShipmentNumber.Size = new System.Drawing.Size(200, 20);
			this.txtShipmentNumber.TabIndex = 1;
			this.txtShipmentNumber.Text = "N/A";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "Shipment #:";
			// 
			// txtShipmentName
			// 
			this.txtShipmentName.Location = new System.Drawing.Point(120, 64);
			this.txtShipmentName.Name = "txtShipmentName";
			this.txtShipmentName.Size = new System.Drawing.Size(200, 20);
			this.txtShipmentName.TabIndex = 5;
			this.txtShipmentName.Text = "";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 64);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(104, 23);
			this.label2.TabIndex = 4;
			this.label2.Text = "Shipment Name:";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 88);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(104, 23);
			this.label3.TabIndex = 6;
			this.label3.Text = "Status";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(8, 40);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(104, 23);
			this.label4.TabIndex = 2;
			this.label4.Text = "Creation Date:";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 136);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(104, 23);
			this.label5.TabIndex = 10;
			this.label5.Text = "Ship Date:";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(8, 112);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(104, 23);
			this.label6.TabIndex = 8;
			this.label6.Text = "Load Date:";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(8, 184);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(104, 23);
			this.label7.TabIndex = 16;
			this.label7.Text = "Shipping Zone:";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(8, 208);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(104, 23);
			this.label8.TabIndex = 19;
			this.label8.Text = "Shipment Method:";
			// 
			// cbxStatus
			// 
			this.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxStatus.Enabled = false;
			this.cbxStatus.Location = new System.Drawing.Point(120, 88);
			this.cbxStatus.Name = "cbxStatus";
			this.cbxStatus.Size = new System.Drawing.Size(200, 21);
			this.cbxStatus.TabIndex = 7;
			// 
			// dtShipDate
			// 
			this.dtShipDate.Checked = false;
			this.dtShipDate.Location = new System.Drawing.Point(120, 136);
			this.dtShipDate.Name = "dtShipDate";
			this.dtShipDate.ShowCheckBox = true;
			this.dtShipDate.TabIndex = 11;
			// 
			// dtLoadDate
			// 
			this.dtLoadDate.Checked = false;
			this.dtLoadDate.Location = new System.Drawing.Point(120, 112);
			this.dtLoadDate.Name = "dtLoadDate";
			this.dtLoadDate.ShowCheckBox = true;
			this.dtLoadDate.TabIndex = 9;
			// 
			// txtCreationDate
			// 
			this.txtCreationDate.Location = new System.Drawing.Point(120, 40);
			this.txtCreationDate.Name = "txtCreationDate";
			this.txtCreationDate.ReadOnly = true;
			this.txtCreationDate.Size = new System.Drawing.Size(200, 20);
			this.txtCreationDate.TabIndex = 3;
			this.txtCreationDate.Text = "N/A";
			// 
			// txtTrackingNumber
			// 
			this.txtTrackingNumber.Location = new System.Drawing.Point(120, 232);
			this.txtTrackingNumber.Name = "txtTrackingNumber";
			this.txtTrackingNumber.Size = new System.Drawing.Size(200, 20);
			this.txtTrackingNumber.TabIndex = 23;
			this.txtTrackingNumber.Text = "";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(8, 232);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(104, 23);
			this.label9.TabIndex = 22;
			this.label9.Text = "Tracking #:";
			// 
			// cbxShippingZones
			// 
			this.cbxShippingZones.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxShippingZones.Location = new System.Drawing.Point(120, 184);
			this.cbxShippingZones.Name = "cbxShippingZones";
			this.cbxShippingZones.Size = new System.Drawing.Size(200, 21);
			this.cbxShippingZones.TabIndex = 17;
			this.cbxShippingZones.SelectedIndexChanged += new System.EventHandler(this.cbxShippingZones_SelectedIndexChanged);
			// 
			// cbxShippingMethods
			// 
			this.cbxShippingMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxShippingMethods.Location = new System.Drawing.Point(120, 208);
			this.cbxShippingMethods.Name = "cbxShippingMethods";
			this.cbxShippingMethods.Size = new System.Drawing.Size(200, 21);
			this.cbxShippingMethods.TabIndex = 20;
			this.cbxShippingMethods.SelectedIndexChanged += new System.EventHandler(this.cbxShippingMethods_SelectedIndexChanged);
			// 
			// txtNotes
			// 
			this.txtNotes.Location = new System.Drawing.Point(448, 112);
			this.txtNotes.Multiline = true;
			this.txtNotes.Name = "txtNotes";
			this.txtNotes.Size = new System.Drawing.Size(192, 64);
			this.txtNotes.TabIndex = 15;
			this.txtNotes.Text = "";
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(336, 112);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(104, 23);
			this.label10.TabIndex = 14;
			this.label10.Text = "Notes:";
			// 
			// ckxFinishPlanning
			// 
			this.ckxFinishPlanning.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.ckxFinishPlanning.Location = new System.Drawing.Point(512, 192);
			this.ckxFinishPlanning.Name = "ckxFinishPlanning";
			this.ckxFinishPlanning.Size = new System.Drawing.Size(128, 24);
			this.ckxFinishPlanning.TabIndex = 33;
			this.ckxFinishPlanning.Text = "Has Finish Planning";
			this.ckxFinishPlanning.CheckedChanged += new System.EventHandler(this.ckxFinishPlanning_CheckedChanged);
			// 
			// txtTotWOCount
			// 
			this.txtTotWOCount.Location = new System.Drawing.Point(448, 16);
			this.txtTotWOCount.Name = "txtTotWOCount";
			this.txtTotWOCount.ReadOnly = true;
			this.txtTotWOCount.Size = new System.Drawing.Size(192, 20);
			this.txtTotWOCount.TabIndex = 26;
			this.txtTotWOCount.Text = "N/A";
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(336, 16);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(104, 23);
			this.label11.TabIndex = 25;
			this.label11.Text = "Total WO Count";
			// 
			// txtWOWeight
			// 
			this.txtWOWeight.Location = new System.Drawing.Point(448, 64);
			this.txtWOWeight.Name = "txtWOWeight";
			this.txtWOWeight.ReadOnly = true;
			this.txtWOWeight.Size = new System.Drawing.Size(192, 20);
			this.txtWOWeight.TabIndex = 30;
			this.txtWOWeight.Text = "N/A";
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(336, 64);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(104, 23);
			this.label12.TabIndex = 29;
			this.label12.Text = "Total WO Weight:";
			// 
			// txtTotWOCapacity
			// 
			this.txtTotWOCapacity.Location = new System.Drawing.Point(448, 40);
			this.txtTotWOCapacity.Name = "txtTotWOCapacity";
			this.txtTotWOCapacity.ReadOnly = true;
			this.txtTotWOCapacity.Size = new System.Drawing.Size(192, 20);
			this.txtTotWOCapacity.TabIndex = 28;
			this.txtTotWOCapacity.Text = "N/A";
			// 
			// label13
			// 
			this.label13.Location = new System.Drawing.Point(336, 40);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(104, 23);
			this.label13.TabIndex = 27;
			this.label13.Text = "Total WO Capacity:";
			// 
			// label14
			// 
			this.label14.Location = new System.Drawing.Point(336, 88);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(104, 23);
			this.label14.TabIndex = 31;
			this.label14.Text = "Weight Type:";
			// 
			// cbxWeightType
			// 
			this.cbxWeightType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxWeightType.Location = new System.Drawing.Point(448, 88);
			this.cbxWeightType.Name = "cbxWeightType";
			this.cbxWeightType.Size = new System.Drawing.Size(192, 21);
			this.cbxWeightType.TabIndex = 32;
			// 
			// btnSelectWO
			// 
			this.btnSelectWO.Location = new System.Drawing.Point(552, 232);
			this.btnSelectWO.Name = "btnSelectWO";
			this.btnSelectWO.Size = new System.Drawing.Size(88, 23);
			this.btnSelectWO.TabIndex = 34;
			this.btnSelectWO.Text = "Select WOs...";
			this.btnSelectWO.Click += new System.EventHandler(this.btnSelectWO_Click);
			// 
			// btnOverrideWOShipZone
			// 
			this.btnOverrideWOShipZone.Location = new System.Drawing.Point(328, 184);
			this.btnOverrideWOShipZone.Name = "btnOverrideWOShipZone";
			this.btnOverrideWOShipZone.Size = new System.Drawing.Size(88, 23);
			this.btnOverrideWOShipZone.TabIndex = 18;
			this.btnOverrideWOShipZone.Text = "Override WOs";
			this.btnOverrideWOShipZone.Click += new System.EventHandler(this.btnOverrideWOShipZone_Click);
			// 
			// btnOverrideWOShipMethod
			// 
			this.btnOverrideWOShipMethod.Location = new System.Drawing.Point(328, 208);
			this.btnOverrideWOShipMethod.Name = "btnOverrideWOShipMethod";
			this.btnOverrideWOShipMethod.Size = new System.Drawing.Size(88, 23);
			this.btnOverrideWOShipMethod.TabIndex = 21;
			this.btnOverrideWOShipMethod.Text = "Override WOs";
			this.btnOverrideWOShipMethod.Click += new System.EventHandler(this.btnOverrideWOShipMethod_Click);
			// 
			// btnOverrideTrackingNumber
			// 
			this.btnOverrideTrackingNumber.Location = new System.Drawing.Point(328, 232);
			this.btnOverrideTrackingNumber.Name = "btnOverrideTrackingNumber";
			this.btnOverrideTrackingNumber.Size = new System.Drawing.Size(88, 23);
			this.btnOverrideTrackingNumber.TabIndex = 24;
			this.btnOverrideTrackingNumber.Text = "Override WOs";
			this.btnOverrideTrackingNumber.Click += new System.EventHandler(this.btnOverrideTrackingNumber_Click);
			// 
			// dtReturnDate
			// 
			this.dtReturnDate.Checked = false;
			this.dtReturnDate.Location = new System.Drawing.Point(120, 160);
			this.dtReturnDate.Name = "dtReturnDate";
			this.dtReturnDate.ShowCheckBox = true;
			this.dtReturnDate.TabIndex = 13;
			// 
			// label15
			// 
			this.label15.Location = new System.Drawing.Point(8, 160);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(104, 17);
			this.label15.TabIndex = 12;
			this.label15.Text = "Return Date:";
			// 
			// errorProvider1
			// 
			this.errorProvider1.DataMember = null;
			// 
			// ShipmentDetails
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.dtReturnDate,
                                                                          this.label15,
                                                                          this.btnOverrideTrackingNumber,
                                                                          this.btnOverrideWOShipMethod,
                                                                          this.btnOverrideWOShipZone,
                                                                          this.btnSelectWO,
                                                                          this.cbxWeightType,
                                                                          this.label14,
                                                                          this.txtTotWOCapacity,
                                                                          this.label13,
                                                                          this.txtWOWeight,
                                                                          this.label12,
                                                                          this.txtTotWOCount,
                                                                          this.label11,
                                                                          this.ckxFinishPlanning,
                                                                          this.txtNotes,
                                                                          this.label10,
                                                                          this.cbxShippingMethods,
                                                                          this.cbxShippingZones,
                                                                          this.txtTrackingNumber,
                                                                          this.label9,
                                                                          this.txtCreationDate,
                                                                          this.dtLoadDate,
                                                                          this.dtShipDate,
                                                                          this.cbxStatus,
                                                                          this.label8,
                                                                          this.label7,
                                                                          this.label6,
                                                                          this.label5,
                                                                          this.label4,
                                                                          this.label3,
                                                                          this.txtShipmentName,
                                                                          this.label2,
                                                                          this.txtShipmentNumber,
                                                                          this.label1});
			this.Name = "ShipmentDetails";
			this.Size = new System.Drawing.Size(648, 264);
			this.ResumeLayout(false);

		}
		#endregion

		#region event handler for btnSelectWO click
		/// <summary>
		/// Bring up a pop-up window to let the user select 
		/// work orders to be included in this shipment.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void btnSelectWO_Click(object sender, System.EventArgs e)
		{
			// The IDs of every work order and the line item ID of every group already in the
			// shipment are passed to the dialog, so it can gray them out.
			ArrayList alSelectedWOs = new ArrayList();
			ArrayList alSelectedLines = new ArrayList();
			#region Collect all the currently selected WOs to gray-out in the selection form
			//Collect all the currently selected WOs to gray-out in the selection form
			for (int i = 0; i < m_oShipment.WorkOrderGroups.Count; i++)
			{
				WorkOrderGroup group = m_oShipment.WorkOrderGroups[i];
				for (int j = 0; j < group.WorkOrders.Count; j++)
				{
					WorkOrder wo = group.WorkOrders[j];
					alSelectedWOs.Add(wo.WorkOrderID);
				}
				alSelectedLines.Add(group.LineItemID);
			}
			#endregion

			SelectWorkOrders sw = new SelectWorkOrders();
			sw.Initialize(m_clsAppObject, m_oDataAccess, m_oConfig, alSelectedWOs, alSelectedLines);
			sw.ShowDialog(this);
			// Only an OK result passes the selection to the host. The refresh reads m_oShipment,
			// so the totals change only if the host's handler updated that shipment.
			if (sw.DialogResult == DialogResult.OK)
			{
				m_alWOrkOrders = sw.GetSelectedWOs();
				if (AddWorkOrders != null)
				{
					AddWorkOrders(this.m_alWOrkOrders);
				}
				RefreshWeightCalculations();
			}
			// The dialog is closed and disposed whether or not the user confirmed.
			sw.Close();
			sw.Dispose();
			sw = null;
		}
		#endregion

        #region event handler for combo box selected item changed
		/// <summary>
		/// This is the event handler for when the shipping zone has been changed in the combo box.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void cbxShippingZones_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Any zone selection change, including those made in LoadInput, marks the host dirty.
			if (Dirty != null)
			{
				Dirty();
			}
		}

		/// <summary>
		///  This is the event handler for when the shipping method has been changed in the combo box.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void cbxShippingMethods_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Dirty is raised first, then TrailerNeeded for the newly selected method.
			if (Dirty != null)
			{
				Dirty();
			}
			//Update sort-level status in grid is necessary
			if (TrailerNeeded != null)
			{
				// SelectedItem is null when the index moves to -1, for example after LoadInput
				// clears the method on a new shipment, so TrailerNeeded is raised only when a
				// method is selected.
				ShippingMethod currMethod = (ShippingMethod)cbxShippingMethods.SelectedItem;
				if (currMethod != null)
				{
					TrailerNeeded(sender, currMethod.NeedTrailer, e);
				}
			}
		}
		#endregion

		#region event handler for buttons to override WOs opitions
		/// <summary>
		/// Update all of the assigned work orders with this shipment's shipping zone.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void btnOverrideWOShipZone_Click(object sender, System.EventArgs e)
		{
			// The override is sent only when a zone is selected, but Dirty is raised on every
			// click.
			if (OverrideShipZone != null &&	cbxShippingZones.SelectedItem != null)
			{
				OverrideShipZone(cbxShippingZones.SelectedItem.ToString());
			}

			if (Dirty != null)
			{
				Dirty();
			}
		}

		/// <summary>
		/// Update all of the assigned work orders with this shipment's shipping method.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void btnOverrideWOShipMethod_Click(object sender, System.EventArgs e)
		{
			// The selected ShippingMethod's ToString text is passed, matching NewShippingMethod
			// but without trimming.
			if (OverrideShipMethod != null &&
				cbxShippingMethods.SelectedItem != null)
			{
				OverrideShipMethod(cbxShippingMethods.SelectedItem.ToString());
			}

			if (Dirty != null)
			{
				Dirty();
			}
		}

		/// <summary>
		/// Update all of the assigned work orders with this shipment's tracking number.
		/// </summary>
		/// <param name="sender">Not important</param>
		/// <param name="e">Not important</param>
		private void btnOverrideTrackingNumber_Click(object sender, System.EventArgs e)
		{
			// TextBox.Text returns an empty string rather than null, so the override is raised
			// whenever subscribed, even with an empty tracking number.
			if (OverrideTrackingNumber != null &&
				txtTrackingNumber.Text != null)
			{
				OverrideTrackingNumber(txtTrackingNumber.Text);
			}

			if (Dirty != null)
			{
				Dirty();
			}
		}
		#endregion

		/// <summary>
		/// Runs for programmatic changes as well, such as LoadInput restoring the stored flag.
		/// </summary>
		private void ckxFinishPlanning_CheckedChanged(object sender, System.EventArgs e)
		{
			if (Dirty != null)
			{
				Dirty();
			}
		}
	}
	#endregion
}
