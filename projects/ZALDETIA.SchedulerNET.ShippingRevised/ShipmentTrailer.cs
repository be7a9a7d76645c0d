/*
 * A panel for choosing a shipment's trailer in one of two modes. With "None" (index 0) the user
 * types a trailer type and capacity. With "Existing Trailers" (index 1) the user picks a truck in
 * the SelectTrailers dialog and its details are shown read-only. Initialize, and later
 * RefreshControl, load the display from the shipment's TruckObj or from its TrailerType and
 * TrailerCapacity. SaveInput runs ValidateInput and then writes either the picked truck or the
 * typed values back to the shipment, returning false when input is rejected. m_oTruck holds the
 * picked truck between choosing and saving. Dirty fires on nearly every change, and RefreshData
 * fires when the capacity text becomes a real value.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// Summary description for ShipmentTrailer.
    /// </summary>
    public class ShipmentTrailer : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Passed to the SelectTrailers dialog so it can load the list of trailers.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private Shipment m_oShipment;
        /// <summary>
        /// Truck picked in the dialog or loaded from the shipment; null in "None" mode. SaveInput
        /// copies it to the shipment only when index 1 is selected.
        /// </summary>
        private Truck m_oTruck;
        private bool m_bIsEdit;
        private bool m_bIsTrailerNeeded;

        #region Declarations
        private System.Windows.Forms.Label lblOptions;
        private System.Windows.Forms.Label lblName;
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
        private System.Windows.Forms.TextBox txtAreaCapacity;
        private System.Windows.Forms.Label lblArea;
        private System.Windows.Forms.Label lblBranch;
        private System.Windows.Forms.TextBox txtBranch;
        #endregion
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Fires when data within the control has been changed
        /// </summary>
        public event ShippingEventHandler Dirty;
        /// <summary>
        /// Fires when the user has entered a trailer capacity
        /// </summary>
        public event ShippingEventHandler RefreshData;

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
            this.lblOptions = new System.Windows.Forms.Label();
            this.cbxSelectTrailer = new System.Windows.Forms.ComboBox();
            this.lblName = new System.Windows.Forms.Label();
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
            this.txtAreaCapacity = new System.Windows.Forms.TextBox();
            this.lblArea = new System.Windows.Forms.Label();
            this.lblBranch = new System.Windows.Forms.Label();
            this.txtBranch = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // lblOptions
            // 
            this.lblOptions.Location = new System.Drawing.Point(16, 16);
            this.lblOptions.Name = "lblOptions";
            this.lblOptions.Size = new System.Drawing.Size(104, 23);
            this.lblOptions.TabIndex = 0;
            this.lblOptions.Text = "Select trailer from:";
            // 
            // cbxSelectTrailer
            // 
            this.cbxSelectTrailer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSelectTrailer.Items.AddRange(new object[] {
            "None",
            "Existing Trailers"});
            this.cbxSelectTrailer.Location = new System.Drawing.Point(156, 16);
            this.cbxSelectTrailer.Name = "cbxSelectTrailer";
            this.cbxSelectTrailer.Size = new System.Drawing.Size(128, 21);
            this.cbxSelectTrailer.TabIndex = 1;
            this.cbxSelectTrailer.SelectedIndexChanged += new System.EventHandler(this.cbxSelectTrailer_SelectedIndexChanged);
            // 
            // lblName
            // 
            this.lblName.Location = new System.Drawing.Point(16, 40);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(104, 23);
            this.lblName.TabIndex = 3;
            this.lblName.Text = "Name:";
            // 
            // txtTrailerName
            // 
            this.txtTrailerName.Location = new System.Drawing.Point(156, 40);
            this.txtTrailerName.Name = "txtTrailerName";
            this.txtTrailerName.ReadOnly = true;
            this.txtTrailerName.Size = new System.Drawing.Size(128, 20);
            this.txtTrailerName.TabIndex = 4;
            this.txtTrailerName.Text = "N/A";
            // 
            // btnChooseTrailer
            // 
            this.btnChooseTrailer.Enabled = false;
            this.btnChooseTrailer.Location = new System.Drawing.Point(292, 16);
            this.btnChooseTrailer.Name = "btnChooseTrailer";
            this.btnChooseTrailer.Size = new System.Drawing.Size(88, 23);
            this.btnChooseTrailer.TabIndex = 2;
            this.btnChooseTrailer.Text = "Choose Trailer";
            this.btnChooseTrailer.Click += new System.EventHandler(this.btnChooseTrailer_Click);
            // 
            // txtTrailerVIN
            // 
            this.txtTrailerVIN.Location = new System.Drawing.Point(156, 64);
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
            this.label3.Text = "VIN #:";
            // 
            // txtTrailerPlateNum
            // 
            this.txtTrailerPlateNum.Location = new System.Drawing.Point(156, 88);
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
            this.label4.Text = "Plate #:";
            // 
            // txtType
            // 
            this.txtType.Location = new System.Drawing.Point(156, 160);
            this.txtType.Name = "txtType";
            this.txtType.ReadOnly = true;
            this.txtType.Size = new System.Drawing.Size(128, 20);
            this.txtType.TabIndex = 12;
            this.txtType.Text = "N/A";
            this.txtType.TextChanged += new System.EventHandler(this.txtType_TextChanged);
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(16, 160);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(104, 23);
            this.label6.TabIndex = 11;
            this.label6.Text = "Type:";
            // 
            // txtCapacity
            // 
            this.txtCapacity.Location = new System.Drawing.Point(156, 184);
            this.txtCapacity.Name = "txtCapacity";
            this.txtCapacity.ReadOnly = true;
            this.txtCapacity.Size = new System.Drawing.Size(128, 20);
            this.txtCapacity.TabIndex = 14;
            this.txtCapacity.Text = "N/A";
            this.txtCapacity.TextChanged += new System.EventHandler(this.txtCapacity_TextChanged);
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(16, 184);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(104, 23);
            this.label5.TabIndex = 13;
            this.label5.Text = "Capacity (lb/kg):";
            // 
            // txtTrailerSize
            // 
            this.txtTrailerSize.Location = new System.Drawing.Point(156, 112);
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
            this.label7.Text = "Size:";
            // 
            // txtAreaCapacity
            // 
            this.txtAreaCapacity.Location = new System.Drawing.Point(156, 136);
            this.txtAreaCapacity.Name = "txtAreaCapacity";
            this.txtAreaCapacity.ReadOnly = true;
            this.txtAreaCapacity.Size = new System.Drawing.Size(128, 20);
            this.txtAreaCapacity.TabIndex = 16;
            this.txtAreaCapacity.Text = "N/A";
            // 
            // lblArea
            // 
            this.lblArea.Location = new System.Drawing.Point(16, 136);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(136, 23);
            this.lblArea.TabIndex = 15;
            this.lblArea.Text = "Area capacity (sq ft/sq m):";
            // 
            // lblBranch
            // 
            this.lblBranch.Location = new System.Drawing.Point(16, 210);
            this.lblBranch.Name = "lblBranch";
            this.lblBranch.Size = new System.Drawing.Size(104, 23);
            this.lblBranch.TabIndex = 17;
            this.lblBranch.Text = "Shipping Branch:";
            // 
            // txtBranch
            // 
            this.txtBranch.Location = new System.Drawing.Point(156, 207);
            this.txtBranch.Name = "txtBranch";
            this.txtBranch.ReadOnly = true;
            this.txtBranch.Size = new System.Drawing.Size(128, 20);
            this.txtBranch.TabIndex = 18;
            this.txtBranch.Text = "N/A";
            // 
            // ShipmentTrailer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtBranch);
            this.Controls.Add(this.lblBranch);
            this.Controls.Add(this.txtAreaCapacity);
            this.Controls.Add(this.lblArea);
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
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.cbxSelectTrailer);
            this.Controls.Add(this.lblOptions);
            this.Name = "ShipmentTrailer";
            this.Size = new System.Drawing.Size(408, 268);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Prepares the control with any pertinent information for a shipment
        /// </summary>
        /// <param name="dataAccess">data access object</param>
        public void Initialize(Shipment shipment, bool isEdit, BaseDataAccess dataAccess)
        {
            m_oDataAccess = dataAccess;
            m_oShipment = shipment;
            // Cleared so a truck from a previous shipment does not carry over; in edit mode
            // LoadInput(false) then reloads it from the shipment.
            m_oTruck = null;
            m_bIsEdit = isEdit;
            if (m_bIsEdit)
            {
                LoadInput(false);
            }
            else
            {
                //CASE : NEW
                //  Initialize user input settings

                //    Ensure blank trailer is checked on
                m_bIsTrailerNeeded = true;
                // When the index was not already 0, this raises SelectedIndexChanged, which makes
                // type and capacity editable, sets capacity to "0" and fires Dirty.
                cbxSelectTrailer.SelectedIndex = 0;
            }
        }

        public void RefreshControl(Shipment shipment)
        {
            m_oShipment = shipment;
            // Passing false takes the truck from the shipment, discarding any truck picked in the
            // dialog but not yet saved.
            LoadInput(false);
        }

        /// <summary>
        /// Parses the user's input into either Truck object(extracted from DB)
        /// or trailer object(new).  Only one should be non-NULL.  Sets it to
        /// shipment object so that Shipment Controller can use
        /// the informaition.
        /// </summary>
        public bool SaveInput()
        {
            bool bIsValid = false;

            // ValidateInput shows its own warning on failure and may reset the capacity text to
            // "0".
            if(ValidateInput())
            {
                // Typed values are used, and TruckObj is cleared so the shipment holds only one
                // source of trailer data.
                if(cbxSelectTrailer.SelectedIndex == 0) //Not using existing trailer template
                {
                    try
                    {
                        m_oShipment.TrailerType = txtType.Text;
                        // ValidateInput parsed this as a double, so a value inside double range
                        // but outside float range can still fail here; the OverflowException catch
                        // covers it.
                        m_oShipment.TrailerCapacity = float.Parse(txtCapacity.Text);
                        m_oShipment.TruckObj = null;
                        bIsValid = true;
                    }
                    catch(FormatException)
                    {
                        ZALDETIABox.Show("Capacity is not in valid format.", "Invalid Format", MessageBoxButtons.OK);
                        bIsValid = false;
                    }
                    catch(OverflowException)
                    {
                        ZALDETIABox.Show("Capacity is out of range.", "Invalid Format", MessageBoxButtons.OK);
                        bIsValid = false;
                    }
                }
                else if(cbxSelectTrailer.SelectedIndex == 1) //Using existing trailer
                {
                    if(m_oTruck != null)    //Trailer has been selected
                    {
                        m_oShipment.TruckObj = m_oTruck;
                        // Capacity and type are copied from the truck so the shipment's trailer
                        // fields match the chosen truck.
                        m_oShipment.TrailerCapacity = m_oTruck.Capacity;
                        m_oShipment.TrailerType = m_oTruck.Type;
                        bIsValid = true;
                    }
                    else                    //Truck not selected
                    {
                        ZALDETIABox.Show("Please select an existing truck to continue...", "Warning");
                        bIsValid = false;
                    }
                }
            }

            // If no item is selected (index -1), validation can pass but neither branch runs, so
            // false comes back without a message.
            return bIsValid;
        }

        public void SetIsTrailerNeeded(bool isNeeded)
        {
            m_bIsTrailerNeeded = isNeeded;
        }

        #region Input
        /// <summary>
        /// Loads the truck's/trailer's information (whether target DB or local copy)
        /// </summary>
        /// <param name="isLocal">Indicates where to retrieve trailer information</param>
        private void LoadInput(bool isLocal)
        {
            //Load the shipment object if the trailer has not been
            //  "choosen" (i.e. Adding/Editing a shipment for the first time

            if (m_oShipment == null)
            {
                // With no shipment, only Dirty is raised and the fields keep their current text.
                if (Dirty != null)
                {
                    Dirty();
                }
                return;
            }
            else
            {
                // When isLocal is true, m_oTruck was just set from the dialog and must not be
                // replaced by the truck saved on the shipment.
                if (!isLocal)
                {
                    m_oTruck = m_oShipment.TruckObj;
                }
            }

            if (m_oTruck != null)
            {
                // A change of index raises SelectedIndexChanged, which resets every field to
                // "N/A". The assignments below must therefore come after it so the truck's data
                // wins.
                cbxSelectTrailer.SelectedIndex = 1;
                txtTrailerName.Text = m_oTruck.Name;
                txtTrailerVIN.Text = m_oTruck.VinNumber;
                txtTrailerPlateNum.Text = m_oTruck.PlateNumber;
                txtTrailerSize.Text = m_oTruck.Size;
                txtType.Text = m_oTruck.Type;
                // The capacity keeps its zero integer part ("0.##"), so 0 shows as 0, which
                // ValidateInput parses; the ".##" area capacity shows 0 as an empty string.
                txtCapacity.Text = m_oTruck.Capacity.ToString("0.##");
                txtAreaCapacity.Text = m_oTruck.AreaCapacity.ToString(".##");
                txtBranch.Text = m_oTruck.BranchName;
            }
            else
            {
                // A change of index here runs the index 0 handler, which blanks the type and sets
                // capacity to "0". The shipment's own values below then overwrite those.
                cbxSelectTrailer.SelectedIndex = 0;
                txtTrailerName.Text = "N/A";
                txtTrailerVIN.Text = "N/A";
                txtTrailerPlateNum.Text = "N/A";
                txtTrailerSize.Text = "N/A";
                txtAreaCapacity.Text = "N/A";
                // Empty text means the shipment has no trailer type yet, so the control is flagged
                // dirty.
                txtType.Text = m_oShipment.TrailerType;
                if(txtType.Text == string.Empty)
                {
                    if(Dirty != null)
                        Dirty();
                }
                // A zero capacity shows as 0 (".##" gave an empty string, which ValidateInput
                // rejected as unparsable).
                txtCapacity.Text = m_oShipment.TrailerCapacity.ToString("0.##");
                txtBranch.Text = "N/A";
            }
        }

        #endregion

        #region Validation
        /// <summary>
        /// Validates all user input on the trailer panel
        /// </summary>
        /// <returns>Bool indicating whether or not input is valid</returns>
        private bool ValidateInput()
        {
            bool bIsValid = false;
            // Existing-trailer mode is valid only once a truck has been picked; the capacity check
            // below is skipped if none has.
            if(cbxSelectTrailer.SelectedIndex == 1) //Need to check that a blank trailer is selected
            {
                if(m_oTruck != null)
                {
                    bIsValid = true;
                }
                else
                {
                    ZALDETIABox.Show("Please select an exisiting truck to continue...", "Warning");
                    bIsValid = false;
                }
            }
            else                                    //Not necessary to check truck
            {
                bIsValid = true;
            }

            //continue validation if necessary
            if(bIsValid)
            {
                try
                {
                    // Parsed with the current culture. For index 1 this is the truck's capacity
                    // written by LoadInput. Negative or unparsable text shows a warning and resets
                    // the text to "0"; for example, "-5" and "abc" both end with "0" and a false
                    // result.
                    double dCapacity = double.Parse(txtCapacity.Text);
                    if(dCapacity < 0d)
                    {
                        ZALDETIABox.Show("Please enter a valid trailer capacity (decimal number) to continue...", "Warning");
                        bIsValid = false;
                        txtCapacity.Text = "0";
                    }
                }
                catch
                {
                    ZALDETIABox.Show("Please enter a valid trailer capacity (decimal number) to continue...", "Warning");
                    bIsValid = false;
                    txtCapacity.Text = "0";
                }
            }

            return bIsValid;
        }
        #endregion

        #region UI
        #region Events
        private void btnChooseTrailer_Click(object sender, System.EventArgs e)
        {
            // The dialog must get the data access object before ShowDialog so it can load its
            // trailer list.
            SelectTrailers selectTrailersForm = new SelectTrailers();
            selectTrailersForm.Initialize(m_oDataAccess);   //Need this to load list of trailers to access DB
            selectTrailersForm.ShowDialog(this);
            // Only OK replaces m_oTruck, so cancelling keeps the earlier choice. LoadInput(true)
            // then shows the new truck without rereading the shipment.
            if(selectTrailersForm.DialogResult == DialogResult.OK)
            {
                m_oTruck = selectTrailersForm.SelectedTruck;
                LoadInput(true);
                if(Dirty != null)
                {
                    Dirty();    //Fire dirty event
                }
            }
            // Disposed explicitly because a modally shown form is only hidden when it closes.
            selectTrailersForm.Dispose();
        }

        private void cbxSelectTrailer_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // In "None" mode only type and capacity are editable, and any picked truck is
            // forgotten. Capacity starts at "0" so ValidateInput accepts it. Each Text assignment
            // also runs the TextChanged handlers, which raise Dirty again.
            if(cbxSelectTrailer.SelectedIndex == 0)     //Create singular trailer
            {
                //Enable input fields
                txtTrailerName.ReadOnly = true;
                txtTrailerVIN.ReadOnly = true;
                txtTrailerPlateNum.ReadOnly = true;
                txtTrailerSize.ReadOnly = true;
                txtType.ReadOnly = false;
                txtCapacity.ReadOnly = false;
                btnChooseTrailer.Enabled = false;
                m_oTruck = null;
                txtTrailerName.Text = "N/A";
                txtTrailerVIN.Text = "N/A";
                txtTrailerPlateNum.Text = "N/A";
                txtTrailerSize.Text = "N/A";
                txtAreaCapacity.Text = "N/A";
                txtType.Text = "";
                txtCapacity.Text = "0";
                txtBranch.Text = "N/A";
                if (Dirty != null)
                {
                    Dirty();
                }
            }
            else if(cbxSelectTrailer.SelectedIndex == 1)//Existing trailer
            {
                //Disable input fields
                txtTrailerName.ReadOnly = true;
                txtTrailerVIN.ReadOnly = true;
                txtTrailerPlateNum.ReadOnly = true;
                txtTrailerSize.ReadOnly = true;
                txtType.ReadOnly = true;
                txtCapacity.ReadOnly = true;
                // In existing-trailer mode every field is locked and the Choose Trailer button is
                // the only way in. The "N/A" capacity is not parsed while no truck is picked,
                // because ValidateInput stops at the truck check first.
                btnChooseTrailer.Enabled = true;
                txtTrailerName.Text = "N/A";
                txtTrailerVIN.Text = "N/A";
                txtTrailerPlateNum.Text = "N/A";
                txtTrailerSize.Text = "N/A";
                txtType.Text = "N/A";
                txtCapacity.Text = "N/A";
                txtAreaCapacity.Text = "N/A";
                txtBranch.Text = "N/A";
                if (Dirty != null)
                {
                    Dirty();
                }
            }
        }

        private void txtCapacity_TextChanged(object sender, System.EventArgs e)
        {
            if(Dirty != null)
            {
                Dirty();
            }
            // Blank, "N/A" and "0" (after trimming) are the reset and placeholder texts, so they
            // do not raise RefreshData. Other text, such as "12.5", "0.0" or "00", does.
            if ((txtCapacity.Text.Trim() != "") &&
                (txtCapacity.Text.Trim() != "N/A") &&
                (txtCapacity.Text.Trim() != "0") &&
                (RefreshData != null))
            {
                RefreshData();
            }

        }

        private void txtType_TextChanged(object sender, System.EventArgs e)
        {
            // Typing a trailer type marks the panel as changed.
            if(Dirty != null)
            {
                Dirty();
            }
        }
        #endregion
        #endregion
    }
}
