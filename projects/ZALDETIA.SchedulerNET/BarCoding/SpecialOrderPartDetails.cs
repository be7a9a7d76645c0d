/*
 * Shows one purchase order in a barcode-receiving panel and records its parts as received. A
 * caller first passes in data access and configuration through Initialize, then gives an order to
 * SetDetails, which fills the header labels, the sub-location list and the parts list, or hides
 * the panel when the order is null or closed. Parts that share a nonzero group ID are merged into
 * one list row whose tagged part object holds the group totals. Receive All fills each open row's
 * receiving quantity with what remains, and Confirm or a scan then sends every part of the order
 * to the data layer as received.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.BarCoding
{
	public class SpecialOrderPartDetails : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Set only by Initialize; UpdateDetails and ScanPurchaseOrderAsReceived read it, so
		/// Initialize must run before any order is set.
		/// </summary>
		private BaseDataAccess m_oDA;
		private SchedulerConfiguration	m_oConfig;

		/// <summary>
		/// The order on display, shared by every fill, receive and clear step below; null means
		/// nothing is shown.
		/// </summary>
		private PurchaseOrderInfo m_oPurchaseOrder;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label lblPurchaseOrderNumber;
		private System.Windows.Forms.Label lblBranchCity;
		private System.Windows.Forms.Label lblBranchAddress1;
		private System.Windows.Forms.Label lblBranchAddress2;
		private System.Windows.Forms.Label lblBranchName;
		private System.Windows.Forms.Label lblVendorName;
		private System.Windows.Forms.Label lblPurchaseDate;
		private System.Windows.Forms.ListView lvPurchasedParts;
		private System.Windows.Forms.ColumnHeader chPartNumber;
		private System.Windows.Forms.ColumnHeader chVendorPartNumber;
		private System.Windows.Forms.ColumnHeader chDescription;
		private System.Windows.Forms.ColumnHeader chQuantity;
		private System.Windows.Forms.ColumnHeader chReceivedQuantity;
		private System.Windows.Forms.ColumnHeader chReceivingQuantity;
		private System.Windows.Forms.Button btnConfirm;
		private System.Windows.Forms.Label lblBranchState;
		private System.Windows.Forms.Label lblBranchZipCode;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ColumnHeader chLocation;
		private System.Windows.Forms.Button btnReceiveAll;
		private System.Windows.Forms.ColumnHeader chStatus;
        private System.Windows.Forms.ComboBox cboSubLocations;
        private System.Windows.Forms.Label lblSubLocation;
		private System.ComponentModel.Container components = null;


        /// <summary>
        /// Raised after receiving quantities are filled in, so the host can take focus back.
        /// </summary>
        public event OnGrabFocusHandler GrabFocus;

        public SpecialOrderPartDetails()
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
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cboSubLocations = new System.Windows.Forms.ComboBox();
            this.lblSubLocation = new System.Windows.Forms.Label();
            this.btnReceiveAll = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.lblBranchZipCode = new System.Windows.Forms.Label();
            this.lblBranchState = new System.Windows.Forms.Label();
            this.btnConfirm = new System.Windows.Forms.Button();
            this.lvPurchasedParts = new System.Windows.Forms.ListView();
            this.chPartNumber = new System.Windows.Forms.ColumnHeader();
            this.chVendorPartNumber = new System.Windows.Forms.ColumnHeader();
            this.chDescription = new System.Windows.Forms.ColumnHeader();
            this.chLocation = new System.Windows.Forms.ColumnHeader();
            this.chQuantity = new System.Windows.Forms.ColumnHeader();
            this.chReceivedQuantity = new System.Windows.Forms.ColumnHeader();
            this.chReceivingQuantity = new System.Windows.Forms.ColumnHeader();
            this.chStatus = new System.Windows.Forms.ColumnHeader();
            this.lblPurchaseOrderNumber = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.lblBranchCity = new System.Windows.Forms.Label();
            this.lblBranchAddress1 = new System.Windows.Forms.Label();
            this.lblBranchAddress2 = new System.Windows.Forms.Label();
            this.lblBranchName = new System.Windows.Forms.Label();
            this.lblVendorName = new System.Windows.Forms.Label();
            this.lblPurchaseDate = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.cboSubLocations);
            this.groupBox1.Controls.Add(this.lblSubLocation);
            this.groupBox1.Controls.Add(this.btnReceiveAll);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.lblBranchZipCode);
            this.groupBox1.Controls.Add(this.lblBranchState);
            this.groupBox1.Controls.Add(this.btnConfirm);
            this.groupBox1.Controls.Add(this.lvPurchasedParts);
            this.groupBox1.Controls.Add(this.lblPurchaseOrderNumber);
            this.groupBox1.Controls.Add(this.label11);
            this.groupBox1.Controls.Add(this.lblBranchCity);
            this.groupBox1.Controls.Add(this.lblBranchAddress1);
            this.groupBox1.Controls.Add(this.lblBranchAddress2);
            this.groupBox1.Controls.Add(this.lblBranchName);
            this.groupBox1.Controls.Add(this.lblVendorName);
            this.groupBox1.Controls.Add(this.lblPurchaseDate);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(700, 447);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Details";
            // 
            // cboSubLocations
            // 
            this.cboSubLocations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSubLocations.FormattingEnabled = true;
            this.cboSubLocations.Location = new System.Drawing.Point(120, 184);
            this.cboSubLocations.Name = "cboSubLocations";
            this.cboSubLocations.Size = new System.Drawing.Size(429, 21);
            this.cboSubLocations.TabIndex = 34;
            // 
            // lblSubLocation
            // 
            this.lblSubLocation.Location = new System.Drawing.Point(8, 184);
            this.lblSubLocation.Name = "lblSubLocation";
            this.lblSubLocation.Size = new System.Drawing.Size(96, 20);
            this.lblSubLocation.TabIndex = 33;
            this.lblSubLocation.Text = "Sub Location:";            
            // 
            // btnReceiveAll
            // 
            this.btnReceiveAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnReceiveAll.Location = new System.Drawing.Point(535, 415);
            this.btnReceiveAll.Name = "btnReceiveAll";
            this.btnReceiveAll.Size = new System.Drawing.Size(75, 23);
            this.btnReceiveAll.TabIndex = 32;
            this.btnReceiveAll.Text = "&Receive All";
            this.btnReceiveAll.Click += new System.EventHandler(this.btnReceiveAll_Click);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(8, 214);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(100, 20);
            this.label3.TabIndex = 31;
            this.label3.Text = "Purchased Parts:";
            // 
            // lblBranchZipCode
            // 
            this.lblBranchZipCode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchZipCode.Location = new System.Drawing.Point(344, 144);
            this.lblBranchZipCode.Name = "lblBranchZipCode";
            this.lblBranchZipCode.Size = new System.Drawing.Size(344, 23);
            this.lblBranchZipCode.TabIndex = 30;
            // 
            // lblBranchState
            // 
            this.lblBranchState.Location = new System.Drawing.Point(240, 144);
            this.lblBranchState.Name = "lblBranchState";
            this.lblBranchState.Size = new System.Drawing.Size(100, 23);
            this.lblBranchState.TabIndex = 29;
            // 
            // btnConfirm
            // 
            this.btnConfirm.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnConfirm.Location = new System.Drawing.Point(617, 415);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new System.Drawing.Size(75, 23);
            this.btnConfirm.TabIndex = 28;
            this.btnConfirm.Text = "&Confirm";
            this.btnConfirm.Click += new System.EventHandler(this.btnConfirm_Click);

			// 
			// lvPurchasedParts
			// 
			this.lvPurchasedParts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lvPurchasedParts.BackColor = System.Drawing.SystemColors.Control;
			this.lvPurchasedParts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
                                                                                                this.chPartNumber,
                                                                                                this.chVendorPartNumber,
                                                                                                this.chDescription,
                                                                                                this.chLocation,
                                                                                                this.chQuantity,
                                                                                                this.chReceivedQuantity,
                                                                                                this.chReceivingQuantity,
                                                                                                this.chStatus});
			this.lvPurchasedParts.FullRowSelect = true;
			this.lvPurchasedParts.HideSelection = false;
			this.lvPurchasedParts.Location = new System.Drawing.Point(8, 234);
			this.lvPurchasedParts.MultiSelect = false;
			this.lvPurchasedParts.Name = "lvPurchasedParts";
			this.lvPurchasedParts.Size = new System.Drawing.Size(684, 168);
			this.lvPurchasedParts.TabIndex = 26;
			this.lvPurchasedParts.UseCompatibleStateImageBehavior = false;
			this.lvPurchasedParts.View = System.Windows.Forms.View.Details;
			// 
			// chPartNumber
			// 
			this.chPartNumber.Text = "Part Number";
			this.chPartNumber.Width = 80;
			// 
			// chVendorPartNumber
			// 
			this.chVendorPartNumber.Text = "Vendor Part";
			this.chVendorPartNumber.Width = 80;
			// 
			// chDescription
			// 
			this.chDescription.Text = "Description";
			this.chDescription.Width = 200;
			// 
			// chLocation
			// 
			this.chLocation.Text = "Location";
			// 
			// chQuantity
			// 
			this.chQuantity.Text = "Total Qty";
			// 
			// chReceivedQuantity
			// 
			this.chReceivedQuantity.Text = "Received";
			// 
			// chReceivingQuantity
			// 
			this.chReceivingQuantity.Text = "Receiving";
			// 
			// chStatus
			// 
			this.chStatus.Text = "Status";
			this.chStatus.Width = 80;
			// 
			// lblPurchaseOrderNumber
			// 
			this.lblPurchaseOrderNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblPurchaseOrderNumber.Location = new System.Drawing.Point(120, 24);
			this.lblPurchaseOrderNumber.Name = "lblPurchaseOrderNumber";
			this.lblPurchaseOrderNumber.Size = new System.Drawing.Size(564, 20);
			this.lblPurchaseOrderNumber.TabIndex = 18;
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(8, 24);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(96, 20);
			this.label11.TabIndex = 17;
			this.label11.Text = "PO #:";
			// 
			// lblBranchCity
			// 
			this.lblBranchCity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblBranchCity.Location = new System.Drawing.Point(120, 144);
			this.lblBranchCity.Name = "lblBranchCity";
			this.lblBranchCity.Size = new System.Drawing.Size(332, 20);
			this.lblBranchCity.TabIndex = 13;
			// 
			// lblBranchAddress1
			// 
			this.lblBranchAddress1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblBranchAddress1.Location = new System.Drawing.Point(120, 104);
			this.lblBranchAddress1.Name = "lblBranchAddress1";
			this.lblBranchAddress1.Size = new System.Drawing.Size(564, 20);
			this.lblBranchAddress1.TabIndex = 12;
			// 
			// lblBranchAddress2
			// 
			this.lblBranchAddress2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblBranchAddress2.Location = new System.Drawing.Point(120, 124);
			this.lblBranchAddress2.Name = "lblBranchAddress2";
			this.lblBranchAddress2.Size = new System.Drawing.Size(564, 20);
			this.lblBranchAddress2.TabIndex = 11;
			// 
			// lblBranchName
			// 
			this.lblBranchName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblBranchName.Location = new System.Drawing.Point(120, 84);
			this.lblBranchName.Name = "lblBranchName";
			this.lblBranchName.Size = new System.Drawing.Size(564, 20);
			this.lblBranchName.TabIndex = 10;
			// 
			// lblVendorName
			// 
			this.lblVendorName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblVendorName.Location = new System.Drawing.Point(120, 64);
			this.lblVendorName.Name = "lblVendorName";
			this.lblVendorName.Size = new System.Drawing.Size(564, 20);
			this.lblVendorName.TabIndex = 9;
			// 
			// lblPurchaseDate
			// 
			this.lblPurchaseDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.lblPurchaseDate.Location = new System.Drawing.Point(120, 44);
			this.lblPurchaseDate.Name = "lblPurchaseDate";
			this.lblPurchaseDate.Size = new System.Drawing.Size(564, 20);
			this.lblPurchaseDate.TabIndex = 8;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 84);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(96, 20);
			this.label5.TabIndex = 4;
			this.label5.Text = "Shipping Address:";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 44);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(96, 20);
			this.label2.TabIndex = 1;
			this.label2.Text = "Purchase Date:";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 64);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(96, 20);
			this.label1.TabIndex = 0;
			this.label1.Text = "Vendor Name:";
			// 
			// SpecialOrderPartDetails
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.groupBox1);
			this.Name = "SpecialOrderPartDetails";
			this.Size = new System.Drawing.Size(700, 447);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// When the configuration closes orders on scan, the manual receive controls and the
		/// sub-location picker are hidden. A hidden picker also stops UpdateDetails from loading
		/// sub-locations.
		/// </summary>
		public void Initialize(BaseDataAccess da, SchedulerConfiguration config)
		{
			m_oDA = da;
			m_oConfig = config;

			btnReceiveAll.Visible = !m_oConfig.AlwaysClosePOOnScan;
			btnConfirm.Visible = !m_oConfig.AlwaysClosePOOnScan;
            cboSubLocations.Visible = !m_oConfig.AlwaysClosePOOnScan;
            lblSubLocation.Visible = !m_oConfig.AlwaysClosePOOnScan;
		}

        /// <summary>
        /// The blank entry always sits at index 0, which ScanPurchaseOrderAsReceived reads as no
        /// sub-location. No item is selected afterwards, so SelectedIndex stays at -1 until the
        /// user picks one.
        /// </summary>
        private void AddSubLocations(System.Collections.Generic.List<SubLocation> subLocations)
        {
            cboSubLocations.Items.Clear();

            cboSubLocations.Items.Add(SubLocation.GetBlankEntry());

            foreach (SubLocation subLocation in subLocations)
            {
                cboSubLocations.Items.Add(subLocation);
            }
        }

		public void HideShowDetails(bool Visible)
		{
			groupBox1.Visible = Visible;
			// Repaints at once rather than waiting for the next paint message.
			this.Refresh();
		}

		/// <summary>
		/// Passing null, or an order whose status is Closed, hides and blanks the panel.
		/// </summary>
		public void SetDetails(PurchaseOrderInfo po)
		{
			m_oPurchaseOrder = po;
			UpdateDetails();
		}

		private void UpdateDetails()
		{
			if(m_oPurchaseOrder != null && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Closed)
			{
				HideShowDetails(true);
				SetPurchaseOrderDetails();
				btnReceiveAll.Enabled = true;
				// Confirm stays disabled until Receive All or a scan has filled in quantities to
				// receive.
				btnConfirm.Enabled = false;
			}
			else
			{
				HideShowDetails(false);
				ClearPurchaseOrderDetails();
			}

            // The combo sits inside groupBox1, so its Visible reads false once a closed order has
            // hidden the group. Sub-locations are therefore loaded only for an open order when the
            // picker is not turned off by configuration.
            if (cboSubLocations.Visible && m_oPurchaseOrder != null)
            {
                AddSubLocations(m_oDA.GetSubLocationsSorted(m_oPurchaseOrder.BranchID));
            }
			
			SetPurchasedPartsListView();
		}

		private void SetPurchaseOrderDetails()
		{
			lblPurchaseOrderNumber.Text = m_oPurchaseOrder.PurchaseOrderNumber;
			lblPurchaseDate.Text = m_oPurchaseOrder.PurchaseDate.ToShortDateString();
			lblVendorName.Text = m_oPurchaseOrder.VendorName;
			lblBranchName.Text = m_oPurchaseOrder.BranchName;
			lblBranchAddress1.Text = m_oPurchaseOrder.BranchAddress1;
			lblBranchAddress2.Text = m_oPurchaseOrder.BranchAddress2;
			lblBranchCity.Text = m_oPurchaseOrder.BranchCity;
			lblBranchState.Text = m_oPurchaseOrder.BranchState;
			lblBranchZipCode.Text = m_oPurchaseOrder.BranchZipCode;

			// Receive All needs parts to act on, so it is disabled when the order has no part
			// list.
			if(m_oPurchaseOrder.PurchasedParts == null)
			{
				btnReceiveAll.Enabled = false;
				return;
			}
			else
				btnReceiveAll.Enabled = true;
		}

		private void SetPurchasedPartsListView()
		{
			lvPurchasedParts.Items.Clear();

			if(m_oPurchaseOrder != null && m_oPurchaseOrder.PurchasedParts != null)
			{
				double OutstandingQuantity = 0.0;
				int LastPPGID = 0;
				
				for(int i = 0; i < m_oPurchaseOrder.PurchasedParts.Count; i++)
				{
					PurchasedPartInfo pp = m_oPurchaseOrder.PurchasedParts[i];

					// Every load resets each part's pending status and its old received quantity,
					// so earlier edits do not carry over.
					pp.NewStatus = pp.Status;
					pp.OldReceivedQuantity = -1.0;
					
					ListViewItem item = new ListViewItem();
					FillListViewItem(item, pp, LastPPGID);
					// Each ungrouped part and each part that begins a group gets a row, as
					// FillListViewItem fills it. Later parts of the same group are folded into the
					// last row by FillListViewItem instead.
					if(pp.PurchasedPartsGroupsID!= LastPPGID || pp.PurchasedPartsGroupsID == 0)
						lvPurchasedParts.Items.Add(item);
					// This running total is not read after the loop.
					OutstandingQuantity +=  pp.Quantity - pp.ReceivedQuantity;
					LastPPGID = m_oPurchaseOrder.PurchasedParts[i].PurchasedPartsGroupsID;
					
				}

			}		
		}
		
		/// <summary>
		/// The condition below matches the caller's: it is true for every ungrouped part (group 0)
		/// and for the first part of each group. In that case the passed item is filled. Otherwise
		/// the passed item is left unused, and the last row already in the list is updated instead.
		/// </summary>
		private void FillListViewItem(ListViewItem item, PurchasedPartInfo pp, int LastPPGID)
		{
			double NewQuantity = 0.00;

			item.SubItems.Clear();

			if ((pp.PurchasedPartsGroupsID != LastPPGID) ||
				((pp.PurchasedPartsGroupsID == 0) && (LastPPGID == 0)))
			{
				if (pp.IsStock)
					item.Text = pp.ItemMasterCode;
				else
					item.Text = pp.PartCode;

				// SubItems[0] is the item text, so the cells added here land at indexes 1 to 7.
				// Indexes 4, 5 and 6 are Total Qty, Received and Receiving.
				item.SubItems.Add(pp.VendorPartNumber);
				item.SubItems.Add(pp.Description);
				item.SubItems.Add(pp.PartSequenceLocation);
				item.SubItems.Add(pp.Quantity.ToString() + " " + pp.PurchaseUoM);
				item.SubItems.Add(pp.ReceivedQuantity.ToString() + " " + pp.PurchaseUoM);
				item.SubItems.Add(pp.ReceivingQuantity.ToString() + " " + pp.PurchaseUoM);
				item.SubItems.Add(pp.NewStatus.ToString());
				item.Tag = pp;
			}
			else
			{
				int LVIndex = 0;

				LVIndex = lvPurchasedParts.Items.Count - 1;  //Update the last item instead of adding new line for constsituted part

				// Takes the number before the first space of the existing cell text, then adds
				// this part's quantity. For example, "2 EA" and a part quantity of 3 give "5 EA".
				// The same total is written into the row's tagged part, which is the group's first
				// part.
				NewQuantity = Convert.ToDouble(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[4].Text).Remove(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[4].Text).IndexOf(" "))) + pp.Quantity;
				lvPurchasedParts.Items[LVIndex].SubItems[4].Text = NewQuantity.ToString() + " " + pp.PurchaseUoM.ToString();
				((PurchasedPartInfo)lvPurchasedParts.Items[LVIndex].Tag).Quantity = NewQuantity;

				NewQuantity = Convert.ToDouble(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[5].Text).Remove(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[5].Text).IndexOf(" "))) + pp.ReceivedQuantity;
				lvPurchasedParts.Items[LVIndex].SubItems[5].Text = NewQuantity.ToString() + " " + pp.PurchaseUoM.ToString();
				((PurchasedPartInfo)lvPurchasedParts.Items[LVIndex].Tag).ReceivedQuantity = NewQuantity;
				
				NewQuantity = Convert.ToDouble(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[6].Text).Remove(Convert.ToString(lvPurchasedParts.Items[LVIndex].SubItems[6].Text).IndexOf(" "))) + pp.ReceivingQuantity;
				lvPurchasedParts.Items[LVIndex].SubItems[6].Text = NewQuantity.ToString() + " " + pp.PurchaseUoM.ToString();
				((PurchasedPartInfo)lvPurchasedParts.Items[LVIndex].Tag).ReceivingQuantity = NewQuantity;

				// One partially received member marks the whole merged row as partially received.
				if (pp.Status == PurchasedPartStatusEnum.PartiallyReceived)
					((PurchasedPartInfo)lvPurchasedParts.Items[LVIndex].Tag).Status = PurchasedPartStatusEnum.PartiallyReceived;
			}
		}
		private void ClearPurchaseOrderDetails()
		{
			lblPurchaseOrderNumber.Text = string.Empty;
			lblPurchaseDate.Text = string.Empty;
			lblVendorName.Text= string.Empty;
			lblBranchName.Text = string.Empty;
			lblBranchAddress1.Text= string.Empty;
			lblBranchAddress2.Text = string.Empty;
			lblBranchCity.Text = string.Empty;
			lblBranchState.Text = string.Empty;
			lblBranchZipCode.Text = string.Empty;
            cboSubLocations.Items.Clear();
            // Re-enabled here because ScanPurchaseOrderAsReceived disables the picker after
            // receiving.
            cboSubLocations.Enabled = true;
		}

		/// <summary>
		/// Works on list rows, not on raw parts. Each row's tag holds group totals, so a row with
		/// Total Qty 5 and Received 2 gets a receiving quantity of 3.
		/// </summary>
		private void SetReceivingQuantityToMaximum()
		{
			btnConfirm.Enabled = false;
			int LastPPGID = 0;

			for(int i = 0; i < lvPurchasedParts.Items.Count; i++)
			{
				PurchasedPartInfo pp = (PurchasedPartInfo)lvPurchasedParts.Items[i].Tag;

				// Rows already received or closed are skipped and keep their receiving quantity.
				if(pp.Status != PurchasedPartStatusEnum.Received && pp.Status != PurchasedPartStatusEnum.Closed)
				{
					pp.ReceivingQuantity = pp.Quantity - pp.ReceivedQuantity;
					UpdateListViewItem(pp, i, LastPPGID);

					// Confirm is enabled only if at least one row has a nonzero quantity left to
					// receive.
					if(pp.ReceivingQuantity != 0)
						btnConfirm.Enabled = true;

					// The row's own group, since merged groups give fewer rows than parts.
					LastPPGID = pp.PurchasedPartsGroupsID;
				}
			}
			OnGrabFocus();
		}

		/// <summary>
		/// The else branch overwrites the Receiving cell with the new quantity and the purchase
		/// unit.
		/// </summary>
		private void UpdateListViewItem(PurchasedPartInfo pp, int lvIndex, int LastPPGID)
		{
			// When the group matches the previous row, the cell text is read back as a whole
			// integer before adding. Ungrouped parts (group 0) each keep their own row.
			if(pp.PurchasedPartsGroupsID == LastPPGID && LastPPGID != 0)
				lvPurchasedParts.Items[lvIndex].SubItems[6].Text = 
					Convert.ToString(Convert.ToInt32(lvPurchasedParts.Items[lvIndex].SubItems[6].Text) + 
					pp.ReceivedQuantity + pp.ReceivingQuantity) + " " + pp.PurchaseUoM;
			else
				lvPurchasedParts.Items[lvIndex].SubItems[6].Text = 
					Convert.ToString(pp.ReceivingQuantity) + " " + pp.PurchaseUoM;
		}

		public void ScanPurchaseOrderAsReceived()
		{
			// When purchase order is received through scanning, set the receiving quantity equal to the 
			// maximum quantity remaining.
			SetReceivingQuantityToMaximum();

            // An index of 0 (the blank entry) or -1 (no selection) sends a null sub-location.
            int? subLocationId = null;
            if (cboSubLocations.SelectedIndex > 0) // Non blank entry
            {
                subLocationId = ((SubLocation)cboSubLocations.SelectedItem).ID;
            }

            // Every part of the order is passed, not every row, each with its group ID, its
            // current receiving quantity and its status. The receiving quantities set just above
            // are stored on the row-tagged parts.
            foreach (PurchasedPartInfo pp in m_oPurchaseOrder.PurchasedParts)
            {
                m_oDA.ReceivePurchasedPartGroup(pp.PurchasedPartsGroupsID, pp.ReceivingQuantity, pp.Status,
                    m_oPurchaseOrder.PurchaseOrderID, m_oPurchaseOrder.BranchID, subLocationId);
            }
		
			// The beep setting comes from the data access object's configuration, not from the one
			// given to Initialize.
			if(m_oDA.SchedulerConfiguration.ErrorBeep)
				Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Ok);

			// All receive controls are disabled until SetDetails loads an order again, since
			// ClearPurchaseOrderDetails re-enables the picker.
			btnConfirm.Enabled = false;
			btnReceiveAll.Enabled = false;
			cboSubLocations.Enabled = false;
		}
		private void btnConfirm_Click(object sender, System.EventArgs e)
		{
			ScanPurchaseOrderAsReceived();
		}

		private void btnReceiveAll_Click(object sender, System.EventArgs e)
		{
			// When purchase order is received through a button click, set the receiving quantity to the
			// maximum and disable the Receive All button
			SetReceivingQuantityToMaximum();
			// Confirm stays available so the filled quantities can still be committed.
			btnReceiveAll.Enabled = false;
		}
		protected void OnGrabFocus()
		{
			// The check skips raising the event when no handler is attached.
			if (GrabFocus !=null) this.GrabFocus();
		}
	}
}
