/*
 * Collects component search criteria in a side panel and hands them to the host as a FilterList
 * through the ComponentSearch event, so the host runs the actual query. Each criterion pairs a
 * checkbox with an input, and the input is switched on and off with its box. btnSearch_Click
 * builds one Filter per ticked box in a fixed order: customer, sales order, shipment, part number,
 * ship date, invoiced. Pressing plain Enter in any text or numeric field calls the same click
 * handler. Initialize must run before a search, and GroupByShipmentState reports the group-by
 * checkbox separately from searching.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Side panel that collects component search criteria and raises ComponentSearch. The host runs
    /// the query. Only criteria whose checkbox is ticked are sent.
    /// </summary>
    public class ComponentsSearchControl : UserControl
    {
        #region component events
        /// <summary>
        /// Raised only from btnSearch_Click, which the Search button and the Enter key in each
        /// input field both reach.
        /// </summary>
        public event ComponentSearchEventHandler ComponentSearch;
        /// <summary>
        /// Raised from chkGroupByShipment_CheckedChanged with the new Checked value; its checkbox
        /// sits in groupBox2, which starts hidden.
        /// </summary>
        public event CheckStateChangeEventHandler GroupByShipmentState;
        #endregion

        #region Class Variables
        /// <summary>
        /// Each criterion is a checkbox plus its input: customer and sales order text, shipment
        /// number, part number text, two ship-date pickers, and three invoiced radio buttons.
        /// </summary>
        private CheckBox chkCustomerSearch;
        private TextBox txbCustomer;
        private TextBox txbSONumber;
        private CheckBox chkSONumberSearch;
        private CheckBox chkShipmentSearch;
        private GroupBox groupBox1;
        private Button btnSearch;
        private Label label1;
        private NumericUpDown numShipment;
        /// <summary>
        /// Hidden list of ConfiguratorTypes values; only its selection is read, as the type sent
        /// with each search.
        /// </summary>
        private ComboBox cbConfiguratorTypes;
        private GroupBox groupBox2;
        private CheckBox chkGroupByShipment;
        private CheckBox chkInvoiced;
        private RadioButton rbInvoicedYes;
        private RadioButton rbInvoicedNo;
        private RadioButton rbInvoicedAll;
        private Label to1;
        private DateTimePicker dtpShipDate1;
        private DateTimePicker dtpShipDate2;
        private CheckBox chkShipDate;
        private CheckBox chkPartNumber;
        private TextBox txbPartNumber;
        
        /// <summary>
        /// Designer container, released in Dispose.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion

        #region Constructor, Dispose
        public ComponentsSearchControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Releases the designer container only when disposing from code, then lets the base class
        /// release the control and its children.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Layout and Initialization
        /// <summary>
        /// Builds, positions and wires all child controls. The text boxes, numShipment and the date
        /// pickers start disabled to match their unticked checkboxes, and rbInvoicedAll starts
        /// checked, so a newly ticked Invoiced box defaults to All.
        /// </summary>
        private void InitializeComponent()
        {
            this.chkCustomerSearch = new CheckBox();
            this.txbCustomer = new TextBox();
            this.txbSONumber = new TextBox();
            this.chkSONumberSearch = new CheckBox();
            this.chkShipmentSearch = new CheckBox();
            this.groupBox1 = new GroupBox();
            this.chkPartNumber = new CheckBox();
            this.txbPartNumber = new TextBox();
            this.to1 = new Label();
            this.dtpShipDate1 = new DateTimePicker();
            this.dtpShipDate2 = new DateTimePicker();
            this.chkShipDate = new CheckBox();
            this.rbInvoicedAll = new RadioButton();
            this.rbInvoicedNo = new RadioButton();
            this.rbInvoicedYes = new RadioButton();
            this.chkInvoiced = new CheckBox();
            this.numShipment = new NumericUpDown();
            this.btnSearch = new Button();
            this.label1 = new Label();
            this.cbConfiguratorTypes = new ComboBox();
            this.groupBox2 = new GroupBox();
            this.chkGroupByShipment = new CheckBox();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numShipment)).BeginInit();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkCustomerSearch
            // 
            this.chkCustomerSearch.Location = new System.Drawing.Point(13, 18);
            this.chkCustomerSearch.Name = "chkCustomerSearch";
            this.chkCustomerSearch.Size = new System.Drawing.Size(136, 24);
            this.chkCustomerSearch.TabIndex = 0;
            this.chkCustomerSearch.Text = "Customer";
            this.chkCustomerSearch.CheckedChanged += new System.EventHandler(this.chkCustomerSearch_CheckedChanged);
            // 
            // txbCustomer
            // 
            this.txbCustomer.Enabled = false;
            this.txbCustomer.Location = new System.Drawing.Point(13, 42);
            this.txbCustomer.Name = "txbCustomer";
            this.txbCustomer.Size = new System.Drawing.Size(191, 20);
            this.txbCustomer.TabIndex = 1;
            this.txbCustomer.Text = "";
            this.txbCustomer.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txbCustomer_KeyDown);
            // 
            // txbSONumber
            // 
            this.txbSONumber.Enabled = false;
            this.txbSONumber.Location = new System.Drawing.Point(13, 94);
            this.txbSONumber.Name = "txbSONumber";
            this.txbSONumber.Size = new System.Drawing.Size(191, 20);
            this.txbSONumber.TabIndex = 3;
            this.txbSONumber.Text = "";
            this.txbSONumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txbSONumber_KeyDown);
            // 
            // chkSONumberSearch
            // 
            this.chkSONumberSearch.Location = new System.Drawing.Point(13, 70);
            this.chkSONumberSearch.Name = "chkSONumberSearch";
            this.chkSONumberSearch.Size = new System.Drawing.Size(136, 24);
            this.chkSONumberSearch.TabIndex = 2;
            this.chkSONumberSearch.Text = "Sales Order Number";
            this.chkSONumberSearch.CheckedChanged += new System.EventHandler(this.chkSONumberSearch_CheckedChanged);
            // 
            // chkShipmentSearch
            // 
            this.chkShipmentSearch.Location = new System.Drawing.Point(13, 124);
            this.chkShipmentSearch.Name = "chkShipmentSearch";
            this.chkShipmentSearch.Size = new System.Drawing.Size(136, 24);
            this.chkShipmentSearch.TabIndex = 4;
            this.chkShipmentSearch.Text = "Shipment Number";
            this.chkShipmentSearch.CheckedChanged += new System.EventHandler(this.chkShipmentSearch_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.chkPartNumber,
            this.txbPartNumber,
            this.to1,
            this.dtpShipDate1,
            this.dtpShipDate2,
            this.chkShipDate,
            this.rbInvoicedAll,
            this.rbInvoicedNo,
            this.rbInvoicedYes,
            this.chkInvoiced,
            this.numShipment,
            this.chkSONumberSearch,
            this.chkShipmentSearch,
            this.txbCustomer,
            this.txbSONumber,
            this.chkCustomerSearch});
            this.groupBox1.Location = new System.Drawing.Point(7, 86);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(213, 344);
            this.groupBox1.TabIndex = 6;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Search Options";
            // 
            // chkPartNumber
            // 
            this.chkPartNumber.Location = new System.Drawing.Point(13, 176);
            this.chkPartNumber.Name = "chkPartNumber";
            this.chkPartNumber.Size = new System.Drawing.Size(136, 24);
            this.chkPartNumber.TabIndex = 35;
            this.chkPartNumber.Text = "Part Number";
            this.chkPartNumber.CheckedChanged += new System.EventHandler(this.chkPartNumber_CheckedChanged);
            // 
            // txbPartNumber
            // 
            this.txbPartNumber.Enabled = false;
            this.txbPartNumber.Location = new System.Drawing.Point(13, 200);
            this.txbPartNumber.Name = "txbPartNumber";
            this.txbPartNumber.Size = new System.Drawing.Size(191, 20);
            this.txbPartNumber.TabIndex = 36;
            this.txbPartNumber.Text = "";
            this.txbPartNumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txbPartNumber_KeyDown);
            // 
            // to1
            // 
            this.to1.Enabled = false;
            this.to1.Location = new System.Drawing.Point(101, 252);
            this.to1.Name = "to1";
            this.to1.Size = new System.Drawing.Size(16, 23);
            this.to1.TabIndex = 34;
            this.to1.Text = "to";
            this.to1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // dtpShipDate1
            // 
            this.dtpShipDate1.Enabled = false;
            this.dtpShipDate1.Format = DateTimePickerFormat.Short;
            this.dtpShipDate1.Location = new System.Drawing.Point(13, 252);
            this.dtpShipDate1.Name = "dtpShipDate1";
            this.dtpShipDate1.Size = new System.Drawing.Size(88, 20);
            this.dtpShipDate1.TabIndex = 33;
            // 
            // dtpShipDate2
            // 
            this.dtpShipDate2.Enabled = false;
            this.dtpShipDate2.Format = DateTimePickerFormat.Short;
            this.dtpShipDate2.Location = new System.Drawing.Point(117, 252);
            this.dtpShipDate2.Name = "dtpShipDate2";
            this.dtpShipDate2.Size = new System.Drawing.Size(88, 20);
            this.dtpShipDate2.TabIndex = 32;
            // 
            // chkShipDate
            // 
            this.chkShipDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
            this.chkShipDate.Location = new System.Drawing.Point(13, 228);
            this.chkShipDate.Name = "chkShipDate";
            this.chkShipDate.Size = new System.Drawing.Size(180, 24);
            this.chkShipDate.TabIndex = 31;
            this.chkShipDate.Text = "Plan Ship Date";
            this.chkShipDate.CheckedChanged += new System.EventHandler(this.chkShipDate_CheckedChanged);
            // 
            // rbInvoicedAll
            // 
            this.rbInvoicedAll.Checked = true;
            this.rbInvoicedAll.Location = new System.Drawing.Point(109, 304);
            this.rbInvoicedAll.Name = "rbInvoicedAll";
            this.rbInvoicedAll.Size = new System.Drawing.Size(48, 24);
            this.rbInvoicedAll.TabIndex = 10;
            this.rbInvoicedAll.TabStop = true;
            this.rbInvoicedAll.Text = "All";
            this.rbInvoicedAll.CheckedChanged += new System.EventHandler(this.rbInvoicedAll_CheckedChanged);
            // 
            // rbInvoicedNo
            // 
            this.rbInvoicedNo.Location = new System.Drawing.Point(61, 304);
            this.rbInvoicedNo.Name = "rbInvoicedNo";
            this.rbInvoicedNo.Size = new System.Drawing.Size(48, 24);
            this.rbInvoicedNo.TabIndex = 9;
            this.rbInvoicedNo.Text = "No";
            this.rbInvoicedNo.CheckedChanged += new System.EventHandler(this.rbInvoicedNo_CheckedChanged);
            // 
            // rbInvoicedYes
            // 
            this.rbInvoicedYes.Location = new System.Drawing.Point(13, 304);
            this.rbInvoicedYes.Name = "rbInvoicedYes";
            this.rbInvoicedYes.Size = new System.Drawing.Size(48, 24);
            this.rbInvoicedYes.TabIndex = 8;
            this.rbInvoicedYes.Text = "Yes";
            this.rbInvoicedYes.CheckedChanged += new System.EventHandler(this.rbInvoicedYes_CheckedChanged);
            // 
            // chkInvoiced
            // 
            this.chkInvoiced.Location = new System.Drawing.Point(13, 280);
            this.chkInvoiced.Name = "chkInvoiced";
            this.chkInvoiced.Size = new System.Drawing.Size(192, 24);
            this.chkInvoiced.TabIndex = 7;
            this.chkInvoiced.Text = "Invoiced?";
            this.chkInvoiced.CheckedChanged += new System.EventHandler(this.chkInvoiced_CheckedChanged);
            // 
            // numShipment
            // 
            this.numShipment.Enabled = false;
            this.numShipment.Location = new System.Drawing.Point(13, 148);
            this.numShipment.Maximum = new decimal(new int[] {
            -1593835520,
            466537709,
            54210,
            0});
            this.numShipment.Name = "numShipment";
            this.numShipment.Size = new System.Drawing.Size(191, 20);
            this.numShipment.TabIndex = 6;
            this.numShipment.KeyDown += new System.Windows.Forms.KeyEventHandler(this.numShipment_KeyDown);
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new System.Drawing.Point(72, 32);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(80, 23);
            this.btnSearch.TabIndex = 7;
            this.btnSearch.Text = "Search";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(32, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(168, 23);
            this.label1.TabIndex = 8;
            this.label1.Text = "Search for Components:";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // cbConfiguratorTypes
            // 
            this.cbConfiguratorTypes.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbConfiguratorTypes.Location = new System.Drawing.Point(32, 58);
            this.cbConfiguratorTypes.Name = "cbConfiguratorTypes";
            this.cbConfiguratorTypes.Size = new System.Drawing.Size(168, 21);
            this.cbConfiguratorTypes.TabIndex = 9;
            this.cbConfiguratorTypes.Visible = false;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.chkGroupByShipment});
            this.groupBox2.Location = new System.Drawing.Point(7, 436);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(213, 68);
            this.groupBox2.TabIndex = 10;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Display Options";
            this.groupBox2.Visible = false;
            // 
            // chkGroupByShipment
            // 
            this.chkGroupByShipment.Location = new System.Drawing.Point(16, 24);
            this.chkGroupByShipment.Name = "chkGroupByShipment";
            this.chkGroupByShipment.Size = new System.Drawing.Size(136, 24);
            this.chkGroupByShipment.TabIndex = 0;
            this.chkGroupByShipment.Text = "Group by Shipment";
            this.chkGroupByShipment.CheckedChanged += new System.EventHandler(this.chkGroupByShipment_CheckedChanged);
            // 
            // ComponentsSearchControl
            // 
            this.AutoScroll = true;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.groupBox2,
            this.cbConfiguratorTypes,
            this.label1,
            this.btnSearch,
            this.groupBox1});
            this.Name = "ComponentsSearchControl";
            this.Size = new System.Drawing.Size(228, 520);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numShipment)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Fills the configurator type list. It must run before the first search, because
        /// btnSearch_Click reads the selection.
        /// </summary>
        public void Initialize (ComponentDataAccess da)
        {
            InitializeComboBox();
        }

        private void InitializeComboBox()
        {
            // Clearing first lets Initialize run again without duplicating entries.
            cbConfiguratorTypes.Items.Clear();
            // Enum.GetValues returns the values sorted by their underlying numbers, which sets the
            // list order.
            foreach (ConfiguratorTypes tempType in Enum.GetValues(typeof(ConfiguratorTypes)))
            {
                // Items are boxed enum values, so btnSearch_Click can cast SelectedItem straight
                // back to ConfiguratorTypes.
                cbConfiguratorTypes.Items.Add(tempType);
                // ShippedXP becomes the selection once the loop reaches it. Without that value in
                // the enum, nothing is selected.
                if (tempType == ConfiguratorTypes.ShippedXP)
                    cbConfiguratorTypes.SelectedItem = tempType;
            }
        }
        #endregion

        #region Events
        private void chkCustomerSearch_CheckedChanged(object sender, System.EventArgs e)
        {
            // Each field is editable only while its checkbox is ticked. Focus moves to the field
            // on ticking.
            txbCustomer.Enabled = chkCustomerSearch.Checked;
            // Focus moves only on ticking; unticking leaves focus on the checkbox.
            if (txbCustomer.Enabled)
                txbCustomer.Focus();
        }

        /// <summary>
        /// Same enable-and-focus pattern as the customer checkbox, for the sales order text box.
        /// </summary>
        private void chkSONumberSearch_CheckedChanged(object sender, System.EventArgs e)
        {
            txbSONumber.Enabled = chkSONumberSearch.Checked;
            if (txbSONumber.Enabled)
                txbSONumber.Focus();
        }

        /// <summary>
        /// Disabling does not clear numShipment, so an earlier number is still there when the box
        /// is ticked again.
        /// </summary>
        private void chkShipmentSearch_CheckedChanged(object sender, System.EventArgs e)
        {
            numShipment.Enabled = chkShipmentSearch.Checked;
            if (numShipment.Enabled)
                numShipment.Focus();
        }

        private void btnSearch_Click(object sender, System.EventArgs e)
        {
            // With no subscriber, a click does nothing and no filters are built.
            if (ComponentSearch != null)
            {
                // If no checkbox is ticked, an empty FilterList is still raised. The host decides
                // what an unfiltered search means.
                FilterList filters = new FilterList();

                // Unticked boxes add nothing, even if their input still holds text. For example,
                // ticking Customer and Invoiced with No selected yields two filters: Customer
                // first, then Invoiced with InvoicedFilterStatus.No.
                if (chkCustomerSearch.Checked)
                {
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.Customer;
                    // Customer text goes through the quotes-allowed helper. Sales order and part
                    // number use the no-quotes helper.
                    tempFilter.Value = SQLHelper.MakeSQLStatementSafeQuotesAllowed(txbCustomer.Text);
                    filters.Add(tempFilter);
                }

                if (chkSONumberSearch.Checked)
                {
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.WOSalesOrderNumber;
                    tempFilter.Value = SQLHelper.MakeSQLStatementSafeNoQuotes(txbSONumber.Text);
                    filters.Add(tempFilter);
                }

                if (chkShipmentSearch.Checked)
                {
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.ShipmentNumber;
                    // numShipment allows values beyond Int32, so the whole number is kept as a
                    // decimal. The filter value is sent as the decimal digits of that integer.
                    tempFilter.Value = decimal.Round(numShipment.Value).ToString();
                    filters.Add(tempFilter);
                }

				if (chkPartNumber.Checked)
				{
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.PartNumber;
                    tempFilter.Value = SQLHelper.MakeSQLStatementSafeNoQuotes(txbPartNumber.Text.ToString());
                    filters.Add(tempFilter);
				}

                if (chkShipDate.Checked)
                {
                    // Index 0 is the first picker and index 1 the second. Both values keep
                    // whatever time of day the pickers hold.
                    DateTime[] dates = new DateTime[2];
                    dates[0] = dtpShipDate1.Value;
                    dates[1] = dtpShipDate2.Value;
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.ShipDate;
                    // Here Value holds a two-element DateTime array. The text filters hold strings
                    // and Invoiced holds an InvoicedFilterStatus, so Type tells which shape Value
                    // has.
                    tempFilter.Value = dates;
                    filters.Add(tempFilter);
                }

                if (chkInvoiced.Checked)
                {
                    Filter tempFilter = new Filter();
                    tempFilter.Type = FilterType.Invoiced;
                    // If neither Yes nor No is checked, the filter falls back to All. An Invoiced
                    // filter therefore always carries a status.
                    if (rbInvoicedYes.Checked)
                        tempFilter.Value = InvoicedFilterStatus.Yes;
                    else if (rbInvoicedNo.Checked)
                        tempFilter.Value = InvoicedFilterStatus.No;
                    else
                        tempFilter.Value = InvoicedFilterStatus.All;
                    filters.Add(tempFilter);
                }
                
                // The combo box is hidden, so this is always the value InitializeComboBox
                // selected. If Initialize has not run, SelectedItem is null and unboxing it
                // throws. Initialize must therefore be called before any search.
                ConfiguratorTypes configuratorType = (ConfiguratorTypes)cbConfiguratorTypes.SelectedItem;
                // The sender and EventArgs received here pass through unchanged, so a search
                // started by Enter reaches the host with the input field as sender and a
                // KeyEventArgs.
                ComponentSearch (sender, configuratorType, filters, e);
            }
        }
        #endregion
        #region Events
        private void chkGroupByShipment_CheckedChanged (object sender, EventArgs e)
        {
            // Raised on every change of the checkbox, independent of any search.
            if (this.GroupByShipmentState != null)
                this.GroupByShipmentState (sender, chkGroupByShipment.Checked, e);
        }
        #endregion

        private void chkInvoiced_CheckedChanged(object sender, System.EventArgs e)
        {
            // Enabling follows the checkbox, and focus moves to All whenever the options are
            // turned on.
            rbInvoicedAll.Enabled = chkInvoiced.Checked;
            rbInvoicedYes.Enabled = chkInvoiced.Checked;
            rbInvoicedNo.Enabled = chkInvoiced.Checked;
            if (rbInvoicedAll.Enabled)
                rbInvoicedAll.Focus();
        }

        /// <summary>
        /// Each radio handler clears the other two when it becomes checked. This keeps exactly one
        /// invoiced option set.
        /// </summary>
        private void rbInvoicedYes_CheckedChanged(object sender, System.EventArgs e)
        {
            // Unchecking the other two re-enters their handlers, which then do nothing because
            // their own buttons are no longer checked.
            if (rbInvoicedYes.Checked)
            {
                rbInvoicedNo.Checked = false;
                rbInvoicedAll.Checked = false;
            }
        }

        private void rbInvoicedNo_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rbInvoicedNo.Checked)
            {
                rbInvoicedYes.Checked = false;
                rbInvoicedAll.Checked = false;
            }
        }

        private void rbInvoicedAll_CheckedChanged(object sender, System.EventArgs e)
        {
            if (rbInvoicedAll.Checked)
            {
                rbInvoicedYes.Checked = false;
                rbInvoicedNo.Checked = false;
            }
        }

        /// <summary>
        /// Both pickers switch together, and focus goes to the first picker when they are enabled.
        /// </summary>
        private void chkShipDate_CheckedChanged(object sender, System.EventArgs e)
        {
            dtpShipDate1.Enabled = chkShipDate.Checked;
            dtpShipDate2.Enabled = chkShipDate.Checked;
            if (dtpShipDate1.Enabled)
                dtpShipDate1.Focus();
        }

		/// <summary>
		/// Same enable-and-focus pattern as the other text criteria, for the part number box.
		/// </summary>
		private void chkPartNumber_CheckedChanged(object sender, System.EventArgs e)
		{
            txbPartNumber.Enabled = chkPartNumber.Checked;
			if (txbPartNumber.Enabled)
				txbPartNumber.Focus();
		}
        private void txbCustomer_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // KeyData includes modifiers, so only a plain Enter triggers a search, not Shift+Enter
            // or Ctrl+Enter. The sender passed on is the text box, not the button.
            if (e.KeyData == Keys.Enter)
                btnSearch_Click(sender, e);
        }

        /// <summary>
        /// Same plain-Enter rule as the customer box; the sales order text box is passed on as
        /// sender.
        /// </summary>
        private void txbSONumber_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Enter)
                btnSearch_Click(sender, e);
        }

        private void numShipment_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // The sender passed on is numShipment, not the Search button.
            if (e.KeyData == Keys.Enter)
                btnSearch_Click(sender, e);
        }

        /// <summary>
        /// Same plain-Enter rule; the part number text box is passed on as sender.
        /// </summary>
        private void txbPartNumber_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Enter)
                btnSearch_Click(sender, e);
        }
    }

    #region delegates
    /// <summary>
    /// Carries the configurator type and the ticked filters from the search panel to the host.
    /// </summary>
    public delegate void ComponentSearchEventHandler (object sender, ConfiguratorTypes type, 
                            FilterList filters, EventArgs e);
    /// <summary>
    /// Signature for a handler that receives an XML string along with the sender and event args.
    /// </summary>
    public delegate void PrintLabelEventHandler (object sender, string sXML, EventArgs e);
    /// <summary>
    /// checkState is the new Checked value of the group-by checkbox.
    /// </summary>
    public delegate void CheckStateChangeEventHandler (object sender, bool checkState, EventArgs e);
    #endregion
}
