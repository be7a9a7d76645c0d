/*
 * Shows a fixed-size dialog for one order line where the user picks how much of the line's
 * quantity the current invoice covers and can optionally edit the installation charges still to be
 * invoiced. The constructor fills the read-only labels and builds the choice list from the line's
 * completed work orders. Initialize then either hides the charge rows or reformats them. On
 * Accept, the chosen quantity and charge are written back onto the same order object, and every
 * completed work order's Invoiced flag is cleared and then set again to cover the new quantity
 * before the dialog returns OK. The caller reads the edited order through LineItemOrder.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Invoicing;

namespace ZALDETIA.SchedulerNET.Invoicing
{
	/// <summary>
	/// Summary description for formChangeInvoiceQuantity.
	/// </summary>
	public class formChangeInvoiceQuantity : System.Windows.Forms.Form
	{
		private HelpProvider hpHelpProvider;
		/// <summary>
		/// F1 or the title-bar help button opens the topic below inside this compiled help file.
		/// </summary>
		private const string HELP_FILE_NAME = "CalnoVio.chm"; 
		private const string HELP_FILE_TOPIC = "CalnoVio/Invoicing_Module/Change_Current_Invoice_Quantity_Form.htm";
		private System.Windows.Forms.Button bCancel;
		private System.Windows.Forms.Button bAccept;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label7;
		/// <summary>
		/// Because the style is DropDownList, the user can only pick the computed entries, so
		/// Accept never has to parse typed text for the quantity.
		/// </summary>
		private System.Windows.Forms.ComboBox cbCurrentQuantityInvoiced;
		private System.Windows.Forms.Label lblTotalQuantity;
		private System.Windows.Forms.Label lblQuantityShipped;
		private System.Windows.Forms.Label lblQuantityInvoiced;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label lblQuantityInInvoice;
		private System.Windows.Forms.Label lblItemName;
		private System.Windows.Forms.Label lblQuantityCanceled;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label lbInstallationChargesInInvoiceVal;
		private System.Windows.Forms.Label lblInstallationChargesInInvoice;
		private System.Windows.Forms.Label lblInstallationChargesToBeInvoiced;
		private System.Windows.Forms.Label lblInvoicedInstallationCharges;
		private System.Windows.Forms.Label lblInvoicedInstallationChargesVal;
		/// <summary>
		/// This is free text, so Accept parses it with Decimal.TryParse and will not close on a
		/// value that does not parse.
		/// </summary>
		private System.Windows.Forms.TextBox txtInstallationChargesToBeInvoiced;
		/// <summary>
		/// This is the order that is shown and edited: Accept changes its quantity, its charge and
		/// its work order flags in place rather than returning new values.
		/// </summary>
		private LIOrder m_oLineItemOrder;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;


		/// <summary>
		/// The order must not be null, since the labels and quantity list are filled from it before
		/// the constructor returns.
		/// </summary>
		public formChangeInvoiceQuantity(LIOrder order)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			hpHelpProvider = new HelpProvider();
			// The help button shows in the title bar only because InitializeComponent also turns
			// off the maximize and minimize boxes.
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			// Because the navigator is Topic, this keyword is opened as a topic inside the file
			// set as HelpNamespace.
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
			//initialize lineitemorder
			m_oLineItemOrder = order;
			// This call must follow the assignment above, because it reads every label value and
			// work order from the stored order.
			InitializeControls();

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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.bCancel = new System.Windows.Forms.Button();
			this.bAccept = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.lblTotalQuantity = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.lblQuantityShipped = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.lblQuantityInvoiced = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.cbCurrentQuantityInvoiced = new System.Windows.Forms.ComboBox();
			this.label8 = new System.Windows.Forms.Label();
			this.lblQuantityInInvoice = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.lblItemName = new System.Windows.Forms.Label();
			this.lblQuantityCanceled = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.lbInstallationChargesInInvoiceVal = new System.Windows.Forms.Label();
			this.lblInstallationChargesInInvoice = new System.Windows.Forms.Label();
			this.lblInstallationChargesToBeInvoiced = new System.Windows.Forms.Label();
			this.lblInvoicedInstallationCharges = new System.Windows.Forms.Label();
			this.lblInvoicedInstallationChargesVal = new System.Windows.Forms.Label();
			this.txtInstallationChargesToBeInvoiced = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// bCancel
			// 
			this.bCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.bCancel.Location = new System.Drawing.Point(311, 303);
			this.bCancel.Name = "bCancel";
			this.bCancel.Size = new System.Drawing.Size(75, 23);
			this.bCancel.TabIndex = 1;
			this.bCancel.Text = "Cancel";
			// 
			// bAccept
			// 
			this.bAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.bAccept.Location = new System.Drawing.Point(230, 303);
			this.bAccept.Name = "bAccept";
			this.bAccept.Size = new System.Drawing.Size(75, 23);
			this.bAccept.TabIndex = 2;
			this.bAccept.Text = "Accept";
			this.bAccept.Click += new System.EventHandler(this.bAccept_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 44);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(144, 23);
			this.label1.TabIndex = 3;
			this.label1.Text = "Total Quantity:";
			// 
			// lblTotalQuantity
			// 
			this.lblTotalQuantity.Location = new System.Drawing.Point(249, 44);
			this.lblTotalQuantity.Name = "lblTotalQuantity";
			this.lblTotalQuantity.Size = new System.Drawing.Size(100, 23);
			this.lblTotalQuantity.TabIndex = 4;
			this.lblTotalQuantity.Text = "0";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 72);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(144, 23);
			this.label3.TabIndex = 5;
			this.label3.Text = "Quantity Shipped:";
			// 
			// lblQuantityShipped
			// 
			this.lblQuantityShipped.Location = new System.Drawing.Point(249, 72);
			this.lblQuantityShipped.Name = "lblQuantityShipped";
			this.lblQuantityShipped.Size = new System.Drawing.Size(100, 23);
			this.lblQuantityShipped.TabIndex = 6;
			this.lblQuantityShipped.Text = "0";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 128);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(144, 23);
			this.label5.TabIndex = 7;
			this.label5.Text = "Quantity Invoiced:";
			// 
			// lblQuantityInvoiced
			// 
			this.lblQuantityInvoiced.Location = new System.Drawing.Point(249, 128);
			this.lblQuantityInvoiced.Name = "lblQuantityInvoiced";
			this.lblQuantityInvoiced.Size = new System.Drawing.Size(100, 23);
			this.lblQuantityInvoiced.TabIndex = 8;
			this.lblQuantityInvoiced.Text = "0";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(16, 184);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(144, 23);
			this.label7.TabIndex = 9;
			this.label7.Text = "Quantity to be Invoiced:";
			// 
			// cbCurrentQuantityInvoiced
			// 
			this.cbCurrentQuantityInvoiced.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbCurrentQuantityInvoiced.Location = new System.Drawing.Point(249, 181);
			this.cbCurrentQuantityInvoiced.Name = "cbCurrentQuantityInvoiced";
			this.cbCurrentQuantityInvoiced.Size = new System.Drawing.Size(137, 21);
			this.cbCurrentQuantityInvoiced.TabIndex = 10;
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(16, 156);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(144, 23);
			this.label8.TabIndex = 11;
			this.label8.Text = "Quantity In Invoice:";
			// 
			// lblQuantityInInvoice
			// 
			this.lblQuantityInInvoice.Location = new System.Drawing.Point(249, 155);
			this.lblQuantityInInvoice.Name = "lblQuantityInInvoice";
			this.lblQuantityInInvoice.Size = new System.Drawing.Size(100, 23);
			this.lblQuantityInInvoice.TabIndex = 12;
			this.lblQuantityInInvoice.Text = "0";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 14);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(144, 23);
			this.label2.TabIndex = 13;
			this.label2.Text = "Item Name:";
			// 
			// lblItemName
			// 
			this.lblItemName.Location = new System.Drawing.Point(249, 14);
			this.lblItemName.Name = "lblItemName";
			this.lblItemName.Size = new System.Drawing.Size(100, 23);
			this.lblItemName.TabIndex = 14;
			this.lblItemName.Text = "0";
			// 
			// lblQuantityCanceled
			// 
			this.lblQuantityCanceled.Location = new System.Drawing.Point(249, 100);
			this.lblQuantityCanceled.Name = "lblQuantityCanceled";
			this.lblQuantityCanceled.Size = new System.Drawing.Size(100, 23);
			this.lblQuantityCanceled.TabIndex = 16;
			this.lblQuantityCanceled.Text = "0";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 100);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(144, 23);
			this.label6.TabIndex = 15;
			this.label6.Text = "Quantity Canceled:";
			// 
			// lbInstallationChargesInInvoiceVal
			// 
			this.lbInstallationChargesInInvoiceVal.Location = new System.Drawing.Point(249, 238);
			this.lbInstallationChargesInInvoiceVal.Name = "lbInstallationChargesInInvoiceVal";
			this.lbInstallationChargesInInvoiceVal.Size = new System.Drawing.Size(90, 23);
			this.lbInstallationChargesInInvoiceVal.TabIndex = 20;
			this.lbInstallationChargesInInvoiceVal.Text = "0";
			// 
			// lblInstallationChargesInInvoice
			// 
			this.lblInstallationChargesInInvoice.Location = new System.Drawing.Point(16, 238);
			this.lblInstallationChargesInInvoice.Name = "lblInstallationChargesInInvoice";
			this.lblInstallationChargesInInvoice.Size = new System.Drawing.Size(178, 17);
			this.lblInstallationChargesInInvoice.TabIndex = 19;
			this.lblInstallationChargesInInvoice.Text = "Installation Charges in Invoice:";
			// 
			// lblInstallationChargesToBeInvoiced
			// 
			this.lblInstallationChargesToBeInvoiced.Location = new System.Drawing.Point(16, 267);
			this.lblInstallationChargesToBeInvoiced.Name = "lblInstallationChargesToBeInvoiced";
			this.lblInstallationChargesToBeInvoiced.Size = new System.Drawing.Size(212, 17);
			this.lblInstallationChargesToBeInvoiced.TabIndex = 21;
			this.lblInstallationChargesToBeInvoiced.Text = "Installation Charges to be Invoiced:";
			// 
			// lblInvoicedInstallationCharges
			// 
			this.lblInvoicedInstallationCharges.Location = new System.Drawing.Point(16, 211);
			this.lblInvoicedInstallationCharges.Name = "lblInvoicedInstallationCharges";
			this.lblInvoicedInstallationCharges.Size = new System.Drawing.Size(178, 17);
			this.lblInvoicedInstallationCharges.TabIndex = 17;
			this.lblInvoicedInstallationCharges.Text = "Invoiced Installation Charges:";
			// 
			// lblInvoicedInstallationChargesVal
			// 
			this.lblInvoicedInstallationChargesVal.Location = new System.Drawing.Point(249, 211);
			this.lblInvoicedInstallationChargesVal.Name = "lblInvoicedInstallationChargesVal";
			this.lblInvoicedInstallationChargesVal.Size = new System.Drawing.Size(94, 23);
			this.lblInvoicedInstallationChargesVal.TabIndex = 18;
			this.lblInvoicedInstallationChargesVal.Text = "0";
			// 
			// txtInstallationChargesToBeInvoiced
			// 
			this.txtInstallationChargesToBeInvoiced.Location = new System.Drawing.Point(249, 264);
			this.txtInstallationChargesToBeInvoiced.Name = "txtInstallationChargesToBeInvoiced";
			this.txtInstallationChargesToBeInvoiced.Size = new System.Drawing.Size(137, 20);
			this.txtInstallationChargesToBeInvoiced.TabIndex = 23;
			// 
			// formChangeInvoiceQuantity
			// 
			this.AcceptButton = this.bAccept;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.bCancel;
			this.ClientSize = new System.Drawing.Size(402, 338);
			this.Controls.Add(this.txtInstallationChargesToBeInvoiced);
			this.Controls.Add(this.lblInstallationChargesToBeInvoiced);
			this.Controls.Add(this.lbInstallationChargesInInvoiceVal);
			this.Controls.Add(this.lblInstallationChargesInInvoice);
			this.Controls.Add(this.lblInvoicedInstallationChargesVal);
			this.Controls.Add(this.lblInvoicedInstallationCharges);
			this.Controls.Add(this.lblQuantityCanceled);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.lblItemName);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.lblQuantityInInvoice);
			this.Controls.Add(this.label8);
			this.Controls.Add(this.cbCurrentQuantityInvoiced);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.lblQuantityInvoiced);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.lblQuantityShipped);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.lblTotalQuantity);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.bAccept);
			this.Controls.Add(this.bCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "formChangeInvoiceQuantity";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Change Current Invoice Quantity";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Call after construction. When shown, the charge fields are rewritten with "N"
		/// formatting, which Decimal.TryParse in bAccept_Click reads back because group separators
		/// are allowed. When hidden, Accept leaves InstallChargesToBeInvoiced unchanged.
		/// </summary>
		public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config, bool ShowInstallationCharges)
		{
            if(!ShowInstallationCharges)
            {
                this.lblInstallationChargesInInvoice.Visible = false;
                this.lblInstallationChargesToBeInvoiced.Visible = false;
                this.lblInvoicedInstallationCharges.Visible = false;
                this.lblInvoicedInstallationChargesVal.Visible = false;
                this.lbInstallationChargesInInvoiceVal.Visible = false;
                this.txtInstallationChargesToBeInvoiced.Visible = false;
                // Shrinking the dialog drops the hidden charge rows, and since both buttons are
                // anchored bottom-right, they move up with the bottom edge instead of being cut
                // off.
                this.Height = 275;                
            }
            else
            {
                // This replaces the plain ToString text set in InitializeControls with grouped
                // decimal text, so under an English culture 1234.5 shows as 1,234.50.
                this.lbInstallationChargesInInvoiceVal.Text = m_oLineItemOrder.InstallChargesInThisInvoice.ToString("N");
                this.lblInvoicedInstallationChargesVal.Text = m_oLineItemOrder.InvoicedInstallCharges.ToString("N");
                this.txtInstallationChargesToBeInvoiced.Text = m_oLineItemOrder.InstallChargesToBeInvoiced.ToString("N");
            }           
		}

		/// <summary>
		/// Setting this does not refresh the controls, which still show the order passed to the
		/// constructor.
		/// </summary>
		public LIOrder LineItemOrder
		{
			get
			{
				return m_oLineItemOrder;
			}
			set
			{
				m_oLineItemOrder = value;
			}
		}

		private void InitializeControls()
		{
			//initialize label
			lblItemName.Text = m_oLineItemOrder.LineItemMasterNumber.ToString()+"-"+m_oLineItemOrder.LineNumber.ToString();
			lblTotalQuantity.Text = m_oLineItemOrder.Quantity.ToString();
			lblQuantityShipped.Text = m_oLineItemOrder.QuantityShipped.ToString();
			lblQuantityCanceled.Text = m_oLineItemOrder.QuantityCanceled.ToString();
			lblQuantityInvoiced.Text = m_oLineItemOrder.QuantityInvoiced.ToString();
			lblQuantityInInvoice.Text = m_oLineItemOrder.QuantityInThisInvoice.ToString();
			// The charges get plain ToString text here first, and Initialize later overwrites or
			// hides them, so without that call they stay unformatted.
			lbInstallationChargesInInvoiceVal.Text = m_oLineItemOrder.InstallChargesInThisInvoice.ToString();
			lblInvoicedInstallationChargesVal.Text = m_oLineItemOrder.InvoicedInstallCharges.ToString();
			txtInstallationChargesToBeInvoiced.Text = m_oLineItemOrder.InstallChargesToBeInvoiced.ToString();

			//initialize combo box
			if(m_oLineItemOrder.WorkOrders.Count > 0)
			{
				// The list always starts with 0. Each completed work order then adds the running
				// total, or its own quantity for Configurable_WIP. For example, completed 5 then 3
				// gives 0, 5, 8, or 0, 5, 3 for Configurable_WIP.
				List<double> workOrderQuantity =  new List<double>();
                double _quantityInWorkOrder = 0;
				// The leading 0 lets the user invoice none of the line.
				workOrderQuantity.Add(_quantityInWorkOrder);
				for(int i = 0;i< m_oLineItemOrder.WorkOrders.Count;i++)
				{
					if(m_oLineItemOrder.WorkOrders[i].Status == WorkOrderInfoEnum.Completed)
					{
						// The running sum grows for both configurator types, but for
						// Configurable_WIP it is only used after the loop to add the total.
						_quantityInWorkOrder = _quantityInWorkOrder + m_oLineItemOrder.WorkOrders[i].WorkOrderQuantity;
						if(m_oLineItemOrder.ConfiguratorType != ConfiguratorTypes.Configurable_WIP)
						{
							workOrderQuantity.Add(_quantityInWorkOrder);
						}
						else
						{
							workOrderQuantity.Add(m_oLineItemOrder.WorkOrders[i].WorkOrderQuantity);
						}

					}
				}

                //special handling for the CWO
                if(m_oLineItemOrder.ConfiguratorType == ConfiguratorTypes.Configurable_WIP && _quantityInWorkOrder>0 && workOrderQuantity.IndexOf(_quantityInWorkOrder) == -1)
                {
                    // The Configurable_WIP total is added only when no single work order equals
                    // it, so 0, 5, 3 becomes 0, 3, 5, 8 after sorting. Equal work order quantities
                    // still appear twice.
                    workOrderQuantity.Add(_quantityInWorkOrder);
                }

				// Sorting is ascending, so the drop-down lists the smallest quantity first
				// whatever the order of the work orders.
				workOrderQuantity.Sort();
				for(int i = 0 ; i < workOrderQuantity.Count;i++)
				{
                    cbCurrentQuantityInvoiced.Items.Add(workOrderQuantity[i]);
				}
			}
			else
			{
				// Without work orders, the full line quantity is the only choice.
				cbCurrentQuantityInvoiced.Items.Add(m_oLineItemOrder.Quantity);
			}
			// Preselects the entry exactly equal to CurrentQuantityInvoiced. If none matches,
			// nothing is selected.
			for(int i = 0;	i< cbCurrentQuantityInvoiced.Items.Count;i++)
			{
                double _quantityCurrentInvoiced = -1;
				try
				{
					// The match uses exact double equality on the item's text converted back to a
					// number, and an entry that fails to convert is skipped by the empty catch.
					_quantityCurrentInvoiced = Convert.ToDouble(cbCurrentQuantityInvoiced.Items[i].ToString());
                    if(m_oLineItemOrder.CurrentQuantityInvoiced == _quantityCurrentInvoiced)
					{
						cbCurrentQuantityInvoiced.SelectedIndex = i;
						break;
					}
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Only completed work orders are cleared; the others keep their Invoiced flag.
		/// </summary>
		private void ResetValue()
		{
			// This runs just before Accept marks the work orders again, so flags set by an earlier
			// acceptance do not carry over.
			for(int i = 0;i< m_oLineItemOrder.WorkOrders.Count;i++)
			{
				if(m_oLineItemOrder.WorkOrders[i].Status == WorkOrderInfoEnum.Completed)
				{
					m_oLineItemOrder.WorkOrders[i].Invoiced = false;
				}
			}  
		}

		private void bAccept_Click(object sender, System.EventArgs e)
		{
			try
			{
                double _newValue = Convert.ToDouble(cbCurrentQuantityInvoiced.SelectedItem);
                if(txtInstallationChargesToBeInvoiced.Visible)
                {
                    decimal uninstallCharges = 0;
                    // The charge is parsed before any field of the order is written, so an invalid
                    // charge leaves the order unchanged and the dialog open.
                    if (!Decimal.TryParse(txtInstallationChargesToBeInvoiced.Text, out uninstallCharges))
                    {
                        MessageBox.Show("Please enter a valid number for the installation charge.", "Invalid Number", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        return;
                    }
                    m_oLineItemOrder.InstallChargesToBeInvoiced = uninstallCharges;
                }
				m_oLineItemOrder.CurrentQuantityInvoiced = _newValue;
				//Set Value
				ResetValue();
				// The flags were just cleared, so they reflect only the new quantity. Completed
				// orders are consumed in list order: choosing 8 from 5
				// and 3 leaves 3, then 0, marking both.
				for(int i = 0;i< m_oLineItemOrder.WorkOrders.Count;	i++)
				{
					WorkOrderInfoForInvoicing _workOrderInfo = m_oLineItemOrder.WorkOrders[i];
					if(_workOrderInfo.Status == WorkOrderInfoEnum.Completed)
					{
						// The loop stops once the remainder reaches 0 or below, leaving later
						// completed orders unmarked: choosing 5 from 5 and 3 marks only the first.
						if(_newValue <= 0)
						{
							break;
						}
						// For Configurable_WIP, a work order is marked when the remainder equals
						// its quantity. It is also marked when the remainder equals shipped less
						// invoiced less canceled, which marks every completed one. For example,
						// choosing 3 from 5 and 3 marks only the second.
						if(m_oLineItemOrder.ConfiguratorType != ConfiguratorTypes.Configurable_WIP)
						{
							// Non-WIP choices are running totals in this same list order, so each
							// choice is used up by exactly a leading run of completed orders.
							_newValue = _newValue - _workOrderInfo.WorkOrderQuantity;
							_workOrderInfo.Invoiced = true;
						}
						else if(_newValue == _workOrderInfo.WorkOrderQuantity)
						{
							_newValue = _newValue - _workOrderInfo.WorkOrderQuantity;
							_workOrderInfo.Invoiced = true;
						}
						else if(_newValue == m_oLineItemOrder.QuantityShipped - m_oLineItemOrder.QuantityInvoiced - m_oLineItemOrder.QuantityCanceled)
						{
							_workOrderInfo.Invoiced = true;
						}
					}
				}
				// DialogResult is set only at the end of the try, and the Accept button has no
				// DialogResult of its own, so an early return or a caught exception leaves the
				// dialog open.
				this.DialogResult = DialogResult.OK;
			}
			catch
			{	
			}
		}
	}
}
