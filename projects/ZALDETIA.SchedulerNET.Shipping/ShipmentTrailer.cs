/*
 * Edits the trailer part of a shipment, either as a typed-in trailer type and capacity (combo
 * index 0, shown as None) or as an existing truck picked in the SelectTrailers dialog (index 1).
 * Initialize and RefreshControl load the shipment through LoadInput, where setting the combo index
 * runs the selection handler, which resets the boxes before LoadInput overwrites them. m_oTruck
 * holds the current truck choice between the dialog and SaveInput, which writes it or the typed
 * values back into the shipment. Selection changes and type or capacity text changes raise Dirty,
 * and a meaningful capacity also raises RefreshData.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for ShipmentTrailer.
	/// </summary>
	public class ShipmentTrailer : UserControl
	{
		#region Class Level Member Variables

		/// <summary>Data access</summary>
		private BaseDataAccess m_oDataAccess;

		/// <summary>Shipment object being displayed.</summary>
		private Shipment m_oShipment;

		/// <summary>Truck object being displayed.</summary>
		private Truck m_oTruck;

		/// <summary>Indicates whether we are editing or not.</summary>
		private bool m_bIsEdit;

		/// <summary>Indicates whether a trailer is needed or not.</summary>
		private bool m_bIsTrailerNeeded;

		/// <summary>Dirty event.</summary>
		public event ShippingEventHandler Dirty;

		/// <summary>RefreshData event.</summary>
		public event ShippingEventHandler RefreshData;
		
		#endregion

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TextBox txtTrailerName;
		private System.Windows.Forms.TextBox txtTrailerVIN;
		private System.Windows.Forms.TextBox txtTrailerPlateNum;
		private System.Windows.Forms.TextBox txtType;
		private System.Windows.Forms.Button btnChooseTrailer;
		private System.Windows.Forms.ComboBox cbxSelectTrailer;
		private System.Windows.Forms.TextBox txtCapacity;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.TextBox txtTrailerSize;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Only lays out the controls; Initialize must supply the shipment and data access before
		/// the choose button or a trailer save can use them.
		/// </summary>
		public ShipmentTrailer()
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
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Web Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.cbxSelectTrailer = new System.Windows.Forms.ComboBox();
			this.label2 = new System.Windows.Forms.Label();
			this.txtTrailerName = new System.Windows.Forms.TextBox();
			this.btnChooseTrailer = new System.Windows.Forms.Button();
			this.txtTrailerVIN = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.txtTrailerPlateNum = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.txtType = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.txtCapacity = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.txtTrailerSize = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(104, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "Select Trailer From:";
			// 
			// cbxSelectTrailer
			// 
			this.cbxSelectTrailer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxSelectTrailer.Items.AddRange(new object[] {
																  "None",
																  "Existing Trailers"});
			this.cbxSelectTrailer.Location = new System.Drawing.Point(128, 16);
			this.cbxSelectTrailer.Name = "cbxSelectTrailer";
			this.cbxSelectTrailer.Size = new System.Drawing.Size(128, 21);
			this.cbxSelectTrailer.TabIndex = 1;
			this.cbxSelectTrailer.SelectedIndexChanged += new System.EventHandler(this.cbxSelectTrailer_SelectedIndexChanged);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 40);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(104, 23);
			this.label2.TabIndex = 3;
			this.label2.Text = "Trailer Name:";
			// 
			// txtTrailerName
			// 
			this.txtTrailerName.Location = new System.Drawing.Point(128, 40);
			this.txtTrailerName.Name = "txtTrailerName";
			this.txtTrailerName.ReadOnly = true;
			this.txtTrailerName.Size = new System.Drawing.Size(128, 20);
			this.txtTrailerName.TabIndex = 4;
			this.txtTrailerName.Text = "N/A";
			// 
			// btnChooseTrailer
			// 
			this.btnChooseTrailer.Enabled = false;
			this.btnChooseTrailer.Location = new System.Drawing.Point(264, 16);
			this.btnChooseTrailer.Name = "btnChooseTrailer";
			this.btnChooseTrailer.Size = new System.Drawing.Size(88, 23);
			this.btnChooseTrailer.TabIndex = 2;
			this.btnChooseTrailer.Text = "Choose Trailer";
			this.btnChooseTrailer.Click += new System.EventHandler(this.btnChooseTrailer_Click);
			// 
			// txtTrailerVIN
			// 
			this.txtTrailerVIN.Location = new System.Drawing.Point(128, 64);
			this.txtTrailerVIN.Name = "txtTrailerVIN";
			this.txtTrailerVIN.ReadOnly = true;
			this.txtTrailerVIN.Size = new System.Drawing.Size(128, 20);
			this.txtTrailerVIN.TabIndex = 6;
			this.txtTrailerVIN.Text = "N/A";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 64);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(104, 23);
			this.label3.TabIndex = 5;
			this.label3.Text = "Trailer VIN #:";
			// 
			// txtTrailerPlateNum
			// 
			this.txtTrailerPlateNum.Location = new System.Drawing.Point(128, 88);
			this.txtTrailerPlateNum.Name = "txtTrailerPlateNum";
			this.txtTrailerPlateNum.ReadOnly = true;
			this.txtTrailerPlateNum.Size = new System.Drawing.Size(128, 20);
			this.txtTrailerPlateNum.TabIndex = 8;
			this.txtTrailerPlateNum.Text = "N/A";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 88);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(104, 23);
			this.label4.TabIndex = 7;
			this.label4.Text = "Trailer Plate #:";
			// 
			// txtType
			// 
			this.txtType.Location = new System.Drawing.Point(128, 136);
			this.txtType.Name = "txtType";
			this.txtType.ReadOnly = true;
			this.txtType.Size = new System.Drawing.Size(128, 20);
			this.txtType.TabIndex = 12;
			this.txtType.Text = "N/A";
			this.txtType.TextChanged += new System.EventHandler(this.txtType_TextChanged);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 136);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(104, 23);
			this.label6.TabIndex = 11;
			this.label6.Text = "Trailer Type:";
			// 
			// txtCapacity
			// 
			this.txtCapacity.Location = new System.Drawing.Point(128, 160);
			this.txtCapacity.Name = "txtCapacity";
			this.txtCapacity.ReadOnly = true;
			this.txtCapacity.Size = new System.Drawing.Size(128, 20);
			this.txtCapacity.TabIndex = 14;
			this.txtCapacity.Text = "N/A";
			this.txtCapacity.TextChanged += new System.EventHandler(this.txtCapacity_TextChanged);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 160);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(104, 23);
			this.label5.TabIndex = 13;
			this.label5.Text = "Trailer Capacity:";
			// 
			// txtTrailerSize
			// 
			this.txtTrailerSize.Location = new System.Drawing.Point(128, 112);
			this.txtTrailerSize.Name = "txtTrailerSize";
			this.txtTrailerSize.ReadOnly = true;
			this.txtTrailerSize.Size = new System.Drawing.Size(128, 20);
			this.txtTrailerSize.TabIndex = 10;
			this.txtTrailerSize.Text = "N/A";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(16, 112);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(104, 23);
			this.label7.TabIndex = 9;
			this.label7.Text = "Trailer Size:";
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(264, 160);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(32, 23);
			this.label8.TabIndex = 15;
			this.label8.Text = "lb/kg";
			// 
			// ShipmentTrailer
			// 
			this.Controls.Add(this.label8);
			this.Controls.Add(this.txtTrailerSize);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.txtCapacity);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.txtType);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.txtTrailerPlateNum);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.txtTrailerVIN);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.btnChooseTrailer);
			this.Controls.Add(this.txtTrailerName);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.cbxSelectTrailer);
			this.Controls.Add(this.label1);
			this.Name = "ShipmentTrailer";
			this.Size = new System.Drawing.Size(408, 200);
			this.ResumeLayout(false);

		}
		#endregion

		#region Class Public Methods

		/// <summary>
		/// Initializes the control.
		/// </summary>
		/// <param name="shipment"></param>
		/// <param name="isEdit"></param>
		public void Initialize(Shipment shipment, bool isEdit, BaseDataAccess dataAccess)
		{
			// Data access is kept only to hand to the SelectTrailers dialog opened by the choose
			// button.
			m_oDataAccess = dataAccess;
			m_oShipment = shipment;
			m_oTruck = null;
			m_bIsEdit = isEdit;

			// Editing shows the stored trailer; m_bIsTrailerNeeded is left as it was, so callers
			// set it through SetIsTrailerNeeded.
			if(m_bIsEdit)
				this.LoadInput(false);
			else
			{
				m_bIsTrailerNeeded = true;
				// When the index actually changes, its handler clears the truck and leaves an
				// empty type and capacity 0 in editable boxes.
				this.cbxSelectTrailer.SelectedIndex = 0;
			}
		}

		/// <summary>
		/// Refreshes the control's information.
		/// </summary>
		/// <param name="shipment"></param>
		public void RefreshControl(Shipment shipment)
		{
			// Reloading with isLocal false takes the truck from the shipment, discarding a dialog
			// choice not yet saved.
			m_oShipment = shipment;
			this.LoadInput(false);
		}

		/// <summary>
		/// Saves the control's information to the current shipment object.
		/// </summary>
		/// <returns></returns>
		public bool SaveInput()
		{
			bool isSaved = false;

			// When no trailer is needed nothing is written to the shipment and the save still
			// counts as successful.
			if(m_bIsTrailerNeeded)
			{
				//Validate the input...
				if(this.ValidateInput())
				{
					//Save input...
					if(this.cbxSelectTrailer.SelectedIndex == 0)
					{
						//Creating a new trailer...
						try
						{
							// The capacity text already passed Double.Parse in ValidateInput, but
							// it is parsed again here as a float, so format and overflow errors
							// are still caught and reported.
							m_oShipment.TrailerType = this.txtType.Text;
							m_oShipment.TrailerCapacity = float.Parse(this.txtCapacity.Text);
							// The shipment is detached from any truck so the typed type and
							// capacity stand alone.
							m_oShipment.TruckObj = null;
							isSaved = true;
						}
						catch(FormatException)
						{
							TormeVex.ZALDETIABox.Show("Capacity is not in valid format.", "Invalid Format", MessageBoxButtons.OK);
							isSaved = false;
						}
						catch(OverflowException)
						{
							TormeVex.ZALDETIABox.Show("Capacity is out of range.", "Invalid Format", MessageBoxButtons.OK);
							isSaved = false;
						}
					}
					else if(this.cbxSelectTrailer.SelectedIndex == 1)
					{
						//Using an existing truck...
						if(m_oTruck != null)
						{
							// The truck's capacity and type are copied into the shipment so both
							// fields match the chosen truck.
							m_oShipment.TruckObj = m_oTruck;
							m_oShipment.TrailerCapacity = m_oTruck.Capacity;
							m_oShipment.TrailerType = m_oTruck.Type;
							isSaved = true;
						}
						else
						{
							ZALDETIABox.Show("Please select an existing truck to continue...", "Warning");
							isSaved = false;
						}
					}												
				}
			}
			else
			{
				isSaved = true;
			}

			// False when validation or parsing fails, or when the combo index is neither 0 nor 1,
			// which writes nothing.
			return isSaved;
		}

		/// <summary>
		/// Indicates whether we need a trailer or not.
		/// </summary>
		/// <param name="isNeeded"></param>
		public void SetIsTrailerNeeded(bool isNeeded)
		{
			m_bIsTrailerNeeded = isNeeded;
		}

		#endregion

		#region Class Private Methods

		/// <summary>
		/// Loads the trailer info.
		/// </summary>
		/// <param name="isLocal"></param>
		private void LoadInput(bool isLocal)
		{
			//Check that we have a shipment...
			if(m_oShipment == null)
			{
				// With no shipment the control is flagged dirty and the boxes keep their current
				// contents.
				if(Dirty != null)
					Dirty();

				return;
			}

			//Set the truck object...
			if(!isLocal) //Won't overwrite user's choice of the new truck...
				m_oTruck = m_oShipment.TruckObj;

			//Load data...
			if(m_oTruck != null)
			{
				//Use an existing truck...
				this.cbxSelectTrailer.SelectedIndex = 1;
				// The combo index was set first because its handler resets these boxes to N/A, and
				// these truck values overwrite that; if the index was already 1 the handler does
				// not run and read-only states stay as they were.
				this.txtTrailerName.Text = m_oTruck.Name;				
				this.txtTrailerVIN.Text = m_oTruck.VinNumber;
				this.txtTrailerPlateNum.Text = m_oTruck.PlateNumber;
				this.txtTrailerSize.Text = m_oTruck.Size;
				this.txtType.Text = m_oTruck.Type;
				// Changing the capacity text raises its TextChanged handler, so Dirty and, for a
				// non-zero value, RefreshData follow from loading.
				this.txtCapacity.Text = m_oTruck.Capacity.ToString();
			}
			else 
			{				
				//No truck, use a trailer...
				this.cbxSelectTrailer.SelectedIndex = 0;
				// Selecting index 0 ran the handler, which also cleared m_oTruck; the stored type
				// and capacity then replace the empty type and 0 it wrote.
				this.txtTrailerName.Text = "N/A";				
				this.txtTrailerVIN.Text = "N/A";
				this.txtTrailerPlateNum.Text = "N/A";
				this.txtTrailerSize.Text = "N/A";
				this.txtType.Text = m_oShipment.TrailerType;
				if(this.txtType.Text == String.Empty)
				{
					if(Dirty != null)
						Dirty();
				}
				this.txtCapacity.Text = m_oShipment.TrailerCapacity.ToString();
			}
		}

		/// <summary>
		/// Validates the input.
		/// </summary>
		/// <returns></returns>
		private bool ValidateInput()
		{
			// Index 1 requires a chosen truck; index 0 or no selection passes this first check.
			bool isValid = false;

			//Verify that a trailer or truck is selected...									
			if(this.cbxSelectTrailer.SelectedIndex == 1)
			{
				if(m_oTruck != null)
					isValid = true;
				else
				{
					ZALDETIABox.Show("Please select an exisiting truck to continue...", "Warning");					
					isValid = false;
				}
			}
			else
				isValid = true;

			//Check the capacity is a valid double...
			if(isValid)
			{
				try
				{
					// The parsed value is discarded; only whether the text parses as a double
					// matters. At index 1 this is the truck capacity written by LoadInput.
					Double.Parse(this.txtCapacity.Text);
				}
				catch
				{
					ZALDETIABox.Show("Please enter a valid trailer capacity (decimal number) to continue...", "Warning");
					isValid = false;
				}
			}
			
			return isValid;
		}
		#endregion

		#region Event Handlers

		/// <summary>
		/// Fires the BtnChooseTrailer.Click Event.
		/// </summary>
		private void btnChooseTrailer_Click(object sender, System.EventArgs e)
		{
			SelectTrailers oTrailerForm = new SelectTrailers();
			oTrailerForm.Initialize(m_oDataAccess);
			oTrailerForm.ShowDialog(this);
			// On OK, LoadInput runs with isLocal true so the picked truck is shown instead of
			// being replaced by the shipment's truck.
			if(oTrailerForm.DialogResult == DialogResult.OK)
			{
				//Set the truck object...
				m_oTruck = oTrailerForm.SelectedTruck;

				//Refresh the display...
				this.LoadInput(true);

				//Raise the dirty event...
				if(Dirty != null)
					Dirty();
			}
			// Disposed on both paths because a form shown with ShowDialog is not disposed when it
			// closes.
			oTrailerForm.Dispose();
		}

		/// <summary>
		/// Fires the cbxSelectTrailer.SelectedIndexChanged Event.
		/// </summary>
		private void cbxSelectTrailer_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			//Check whether we are using an existing trailer or creating a new one...
			if(this.cbxSelectTrailer.SelectedIndex == 0)
			{
				//Creating a new trailer...
				this.txtTrailerName.ReadOnly = true;			
				this.txtTrailerVIN.ReadOnly = true;
				this.txtTrailerPlateNum.ReadOnly = true;
				this.txtTrailerSize.ReadOnly = true;
				// Only type and capacity are editable for a typed trailer, and the choose button
				// is disabled.
				this.txtType.ReadOnly = false;
				this.txtCapacity.ReadOnly = false;
				this.btnChooseTrailer.Enabled = false;

				m_oTruck = null;

				this.txtTrailerName.Text = "N/A";			
				this.txtTrailerVIN.Text = "N/A";
				this.txtTrailerPlateNum.Text = "N/A";
				this.txtTrailerSize.Text = "N/A";
				this.txtType.Text = "";
				// Capacity 0 raises Dirty through its TextChanged handler but not RefreshData,
				// which skips 0.
				this.txtCapacity.Text = "0";
				if(this.Dirty != null)
					this.Dirty();
			}
			else if(this.cbxSelectTrailer.SelectedIndex == 1)
			{
				//Using an existing trailer...
				this.txtTrailerName.ReadOnly = true;			
				this.txtTrailerVIN.ReadOnly = true;
				this.txtTrailerPlateNum.ReadOnly = true;
				this.txtTrailerSize.ReadOnly = true;
				this.txtType.ReadOnly = true;
				this.txtCapacity.ReadOnly = true;
				// The choose button becomes the only way to fill the boxes; m_oTruck is not
				// cleared here.
				this.btnChooseTrailer.Enabled = true;

				this.txtTrailerName.Text = "N/A";			
				this.txtTrailerVIN.Text = "N/A";
				this.txtTrailerPlateNum.Text = "N/A";
				this.txtTrailerSize.Text = "N/A";
				this.txtType.Text = "N/A";
				this.txtCapacity.Text = "N/A";
				if(this.Dirty != null)
					this.Dirty();
			}
		}

		/// <summary>
		/// Fires the textBox.TextChanged Event.
		/// </summary>
		private void txtCapacity_TextChanged(object sender, System.EventArgs e)
		{
			//Raise the dirty event...
			if(this.Dirty != null)
				this.Dirty();

			//If any data, execute the refresh event...
			if(txtCapacity.Text.Trim() != "" && txtCapacity.Text.Trim() != "N/A" && txtCapacity.Text.Trim() != "0")
			{
				// Fires only when the trimmed text is not empty, N/A or 0; for example "0.0" still
				// fires it, while " 0 " does not.
				if(RefreshData != null)
					RefreshData();
			}
		}

		/// <summary>
		/// Fires the textBox.TextChanged Event.
		/// </summary>
		private void txtType_TextChanged(object sender, System.EventArgs e)
		{
			//Raise the dirty event...
			if(this.Dirty != null)
				this.Dirty();
		}
		#endregion
	}
}
