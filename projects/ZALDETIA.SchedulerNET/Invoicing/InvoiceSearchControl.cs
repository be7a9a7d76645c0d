/*
 * Provides a search panel for sales orders. The upper strip holds a filter-type drop-down with
 * Search and Advanced buttons; the lower panel, shown only while Advanced is checked, holds text
 * fields, a ship-date range, two invoice radio groups and a billable drop-down. Initialize fills
 * both drop-downs, and DoSearch reads the controls and raises searchEvent with the collected
 * criteria. The Load handler records the lower panel's designed height so AdjustHeight can resize
 * the control whenever Advanced toggles, and Enter in any text box runs the same search as the
 * button.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.Invoicing
{
	public partial class InvoiceSearchControl : UserControl
	{
		#region Events
		/// <summary>
		/// DoSearch does nothing while this is null; a subscriber receives the filter type, six
		/// text criteria, the invoice retrieve mode, the date range and the billable choice.
		/// </summary>
		public SearchEventHandler searchEvent;
		#endregion


		#region Public Property
		// determine MinWidth
		public int MinWidth
		{
			// Takes the larger of MinimumSize.Width and the Advanced button's right edge; with the
			// designed layout that edge is 235 + 77 = 312, so a MinimumSize width of 0 yields 312.
			get
			{
				int iFormElementWidth = chkAdvancedSearch.Location.X + chkAdvancedSearch.Width;
				if (MinimumSize.Width > iFormElementWidth)
				{
					return MinimumSize.Width;
				}
				else
				{
					return iFormElementWidth;
				}
			}
		}
		#endregion

		#region Constructor
		public InvoiceSearchControl()
		{
			InitializeComponent();
		}
		#endregion


		#region Public Method(s)
		/// <summary>
		/// The printed-invoice row starts hidden because the "All" have-invoice radio starts
		/// checked. The billable panel is shown to match the filter type InitializeComboBox
		/// selects. Items are appended, so each call adds the drop-down entries again.
		/// </summary>
		public void Initialize(BaseDataAccess dataAccess, SchedulerConfiguration config)
		{
			lblPrintedInvoice.Visible = false;
			rbPrintedInvoiceYes.Visible = false;
			rbPrintedInvoiceNo.Visible = false;
			rbPrintedInvoiceAll.Visible = false;

			InitializeComboBox();
			pnlBillable.Visible = true;
			LoadBillableTypes();
		}
		#endregion

		#region Private Method(s)
		private void InitializeComboBox()
		{
			// Adds every enum value in declaration order; selecting FilterSalesOrderWithInvoice
			// raises cbSearchChoices_SelectedIndexChanged.
			foreach (SearchSalesOrderFilterType type in Enum.GetValues(typeof(SearchSalesOrderFilterType)))
			{
				cbSearchChoices.Items.Add(type);

				if (type == SearchSalesOrderFilterType.FilterSalesOrderWithInvoice)
				{
					cbSearchChoices.SelectedItem = type;
				}
			}
		}

		private void LoadBillableTypes()
		{
			// DoSearch reads only Status[0] of the selected entry, and index 0 must stay "All"
			// because btnClear_Click resets to that index.
			List<StatusSearch> results = new List<StatusSearch>();

			// All includes both Completely and Partially Billable
			StatusSearch filter = new StatusSearch("All");
			filter.Status.Add((int)SalesOrderBillableType.All);
			results.Add(filter);

			// Partially Billable 
			filter = new StatusSearch("Partially Billable");
			filter.Status.Add((int)SalesOrderBillableType.PartiallyBillable);
			results.Add(filter);

			// Completely Billable
			filter = new StatusSearch("Completely Billable");
			filter.Status.Add((int)SalesOrderBillableType.CompletelyBillable);
			results.Add(filter);

			foreach (StatusSearch ss in results)
			{
				cbxBillable.Items.Add(ss);
			}

			cbxBillable.SelectedIndex = 0;
		}

		private void btnSearch_Click(object sender, EventArgs e)
		{
			DoSearch();
		}

		/// <summary>
		/// Without Advanced checked only the filter type varies: six empty strings, RetrieveAll,
		/// MinValue to MaxValue and billable All are sent, an unbounded search.
		/// </summary>
		public void DoSearch()
		{
			if (searchEvent != null)
			{
				SearchSalesOrderFilterType pType = (SearchSalesOrderFilterType)cbSearchChoices.SelectedItem;
				RetrieveSalesOrderType pRetrieve = RetrieveSalesOrderType.RetrieveAll;
				// store startrange,endrange
				DateTime pStartRange = DateTime.MinValue; //  clear if shipdate is unchecked
				DateTime pEndRange = DateTime.MaxValue;
				SalesOrderBillableType pBillable = SalesOrderBillableType.All;

				// Subscribers rely on this order: 0 sales order, 1 purchase order, 2 client ID, 3
				// client name, 4 bill name, 5 shipment number. Names pass through unchanged;
				// client ID uses the quotes-allowed helper, the other three the no-quotes one.
				string[] pSOComponents = new string[] { "", "", "", "", "", "" };

				bool pIsSearchable = true;
				if (chkAdvancedSearch.Checked == true)
				{
					pSOComponents[0] = SQLHelper.MakeSQLStatementSafeNoQuotes(tbSONumber.Text);
					pSOComponents[1] = SQLHelper.MakeSQLStatementSafeNoQuotes(tbPONumber.Text);
					pSOComponents[2] = SQLHelper.MakeSQLStatementSafeQuotesAllowed(tbClientID.Text);
					pSOComponents[3] = tbClientName.Text;
					pSOComponents[4] = tbBillName.Text;
					pSOComponents[5] = SQLHelper.MakeSQLStatementSafeNoQuotes(txtShipmentNumber.Text);

					if (chkShipDateSearch.Checked == true)
					{
						pStartRange = dtpStartRange.Value;
						pEndRange = dtpEndRange.Value;

						// Equal values pass; only a start later than the end warns and suppresses
						// the event, for example start on the 5th and end on the 4th gives
						// CompareTo 1.
						if (pStartRange.CompareTo(pEndRange) > 0)
                        {
							MessageBox.Show("Please select an end date that comes after the start date before searching.", "Invoice",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            pIsSearchable = false;
                        }

					}

					// The printed choice counts only under Have invoice Yes: Yes plus Yes gives
					// RetrieveOnlyPrinted, Yes plus All gives RetrieveOnlyWithInvoice, No gives
					// RetrieveOnlyWithoutInvoice, and All keeps RetrieveAll.
					if (rbHaveInvoiceYes.Checked == true)
					{
						if (rbPrintedInvoiceYes.Checked)
						{
							pRetrieve = RetrieveSalesOrderType.RetrieveOnlyPrinted;
						}
						else if (rbPrintedInvoiceNo.Checked)
						{
							pRetrieve = RetrieveSalesOrderType.RetrieveOnlyNonPrinted;
						}
						else
						{
							pRetrieve = RetrieveSalesOrderType.RetrieveOnlyWithInvoice;
						}
					}
					else if (rbHaveInvoiceNo.Checked == true)
					{
						pRetrieve = RetrieveSalesOrderType.RetrieveOnlyWithoutInvoice;
					}

                    // The panel is visible only for FilterSalesOrderWithInvoice, so other filter
                    // types always send All.
                    if (pnlBillable.Visible)
                    {
                        pBillable = (SalesOrderBillableType)((StatusSearch)cbxBillable.SelectedItem).Status[0];
                    }
				}

				if (pIsSearchable)
				{
					// The wait cursor covers the synchronous subscriber call.
					Cursor = Cursors.WaitCursor;
				
					searchEvent(this, pType, pSOComponents, pRetrieve, pStartRange, pEndRange, pBillable, new EventArgs());
					Cursor = Cursors.Default;
				}
			}
		}
		#endregion

		#region Radio button checked change event handlers
		/// <summary>
		/// Each radio, once checked, clears the other two in its group. Yes reveals the
		/// printed-invoice row; No and All hide it, and DoSearch ignores the hidden radios' state.
		/// </summary>
		private void rbHaveInvoiceYes_CheckedChanged(object sender, EventArgs e)
		{
			if (rbHaveInvoiceYes.Checked == true)
			{
				lblPrintedInvoice.Visible = true;
				rbPrintedInvoiceYes.Visible = true;
				rbPrintedInvoiceNo.Visible = true;
				rbPrintedInvoiceAll.Visible = true;

				rbHaveInvoiceNo.Checked = false;
				rbHaveInvoiceAll.Checked = false;
			}
		}

		private void rbHaveInvoiceNo_CheckedChanged(object sender, EventArgs e)
		{
			if (rbHaveInvoiceNo.Checked == true)
			{
				lblPrintedInvoice.Visible = false;

				rbPrintedInvoiceYes.Visible = false;
				rbPrintedInvoiceNo.Visible = false;
				rbPrintedInvoiceAll.Visible = false;

				rbHaveInvoiceYes.Checked = false;
				rbHaveInvoiceAll.Checked = false;
			}
		}

		private void rbHaveInvoiceAll_CheckedChanged(object sender, EventArgs e)
		{
			if (rbHaveInvoiceAll.Checked == true)
			{
				lblPrintedInvoice.Visible = false;

				rbPrintedInvoiceYes.Visible = false;
				rbPrintedInvoiceNo.Visible = false;
				rbPrintedInvoiceAll.Visible = false;

				rbHaveInvoiceYes.Checked = false;
				rbHaveInvoiceNo.Checked = false;
			}
		}

		private void rbPrintedInvoiceYes_CheckedChanged(object sender, EventArgs e)
		{
			if (rbPrintedInvoiceYes.Checked == true)
			{
				rbPrintedInvoiceNo.Checked = false;
				rbPrintedInvoiceAll.Checked = false;
			}
		}

		private void rbPrintedInvoiceNo_CheckedChanged(object sender, EventArgs e)
		{
			if (rbPrintedInvoiceNo.Checked == true)
			{
				rbPrintedInvoiceYes.Checked = false;
				rbPrintedInvoiceAll.Checked = false;
			}
		}

		private void rbPrintedInvoiceAll_CheckedChanged(object sender, EventArgs e)
		{
			if (rbPrintedInvoiceAll.Checked == true)
			{
				rbPrintedInvoiceYes.Checked = false;
				rbPrintedInvoiceNo.Checked = false;
			}
		}
		#endregion
		#region Enter key press event handlers

		/// <summary>
		/// DoSearch reads the pickers only while this checkbox is checked.
		/// </summary>
		private void chkShipDateSearch_CheckedChanged(object sender, EventArgs e)
		{
			dtpStartRange.Enabled = chkShipDateSearch.Checked;
            dtpEndRange.Enabled = chkShipDateSearch.Checked;
		}

		private void chkAdvancedSearch_CheckedChanged(object sender, EventArgs e)
		{
			AdjustHeight();
		}

		/// <summary>
		/// With the designed sizes, the upper panel is 73 high and the lower 337, giving 73 + 337 =
		/// 410 expanded or 73 collapsed. Before Load, m_panelLowerHeight is still 0.
		/// </summary>
		private void AdjustHeight()
		{
			panel_lower.Visible = chkAdvancedSearch.Checked;

			if (chkAdvancedSearch.Checked == true)
			{
				Height = panel_upper.Height + m_panelLowerHeight;
			}
			else
			{
				Height = panel_upper.Height;
			}
		}

		/// <summary>
		/// '\r' is the Enter key; routing through the button handler keeps both paths identical.
		/// </summary>
		private void textBox_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')
			{
				btnSearch_Click(sender, e);
			}
		}
		#endregion

		/// <summary>
		/// Keeps the billable panel visible only for the filter type it applies to.
		/// </summary>
		private void cbSearchChoices_SelectedIndexChanged(object sender, EventArgs e)
		{
			SearchSalesOrderFilterType pType = (SearchSalesOrderFilterType)cbSearchChoices.SelectedItem;
			if (pType == SearchSalesOrderFilterType.FilterSalesOrderWithInvoice)
			{
				pnlBillable.Visible = true;
			}
			else
			{
				pnlBillable.Visible = false;
			}
		}

        /// <summary>
        /// Checking rbHaveInvoiceAll fires its handler, which hides the printed-invoice row again.
        /// The date pickers both reset to today.
        /// </summary>
        private void btnClear_Click(object sender, EventArgs e)
        {
            tbSONumber.Text = string.Empty;
            tbPONumber.Text = string.Empty;
            tbClientID.Text = string.Empty;
            tbClientName.Text = string.Empty;
            tbBillName.Text = string.Empty;
            txtShipmentNumber.Text = string.Empty;
            chkShipDateSearch.Checked = false;
            rbHaveInvoiceAll.Checked = true;
            rbPrintedInvoiceAll.Checked = true;
            cbxBillable.SelectedIndex = 0;
            dtpStartRange.Value = DateTime.Today;
            dtpEndRange.Value = DateTime.Today;
        }

        private void InvoiceSearchControl_Load(object sender, EventArgs e)
        {
            //Set values that could not be initialize in InitializeComponent method
            m_panelLowerHeight = panel_lower.Height;
            // The height is read before AdjustHeight first runs, while panel_lower still has its
            // designed size.
            AdjustHeight();
        }
	}
}
