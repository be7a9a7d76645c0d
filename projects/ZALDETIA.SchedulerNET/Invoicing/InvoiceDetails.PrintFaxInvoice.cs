/*
 * Handles the invoice screen's printing, faxing, saving, totals and line-item editing for the
 * sales order being invoiced. Printing and faxing share one path: the invoice is loaded in full,
 * written out as XML, handed to InvoiceReportingLogic as the report data source, marked as
 * printed, and then passed to a ReportChooser whose events are wired to that logic. The total-due
 * box is rebuilt from the other amount boxes by RecalculateGrandTotal, which most TextChanged
 * handlers call once their text parses. Much of the code works on the shared fields
 * m_oCurrentInvoice, m_oSalesOrder and m_oReports, so the order in which they are set matters. A
 * separate path saves invoices for many sales orders at once through a working table keyed by a
 * new queue GUID.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIABox = TormeVex.ZALDETIABox;
using Invoice = TormeVex.Invoicing.Invoice;
using InvoiceList = TormeVex.Invoicing.InvoiceList;
using LIOrder = TormeVex.Invoicing.LIOrder;
using TerminalServer = TormeVex.TerminalServer.TerminalServer;
using CreditMemoItem = TormeVex.Invoicing.CreditMemoItem;
using IActiveReport = TormeVex.IActiveReport;

namespace ZALDETIA.SchedulerNET.Invoicing
{
	/// <summary>
	/// Summary description for InvoiceDetails.
	/// </summary>
	public partial class InvoiceDetails : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// isFax picks the fax variant of the chooser and of the failure message; printNow skips
        /// the chooser dialog and prints or faxes at once. Two invoice objects are used: the
        /// freshly loaded full invoice supplies the XML and client ID, while m_oCurrentInvoice
        /// supplies the file names and is the one marked as printed.
        /// </summary>
        private void PrintFaxInvoice(bool isFax, bool printNow)
        {
            m_oReports.Clear();
            Invoice invoice = m_oDataAccess.GetFullInvoice(m_oCurrentInvoice.InvoiceID);

            // In per-client mode the report IDs linked to the client are looked up one by one and
            // IDs with no report are dropped. Otherwise m_oReports is replaced by the user's
            // invoice reports with the default invoice reports appended.
            if (m_oSchedulerConfig.PrintInvoiceReportByClient)
            {
                List<int> oClientReports = m_oDataAccess.GetClientToMPInvoiceReports(invoice.ClientID);

                foreach (int iReport in oClientReports)
                {
                    IActiveReport oReport = m_oDataAccess.GetSchedulerActiveReport(iReport.ToString(), false);

                    if (oReport != null)
                    {
                        m_oReports.Add(oReport);
                    }
                }
            }
            else
            {
                m_oReports = m_oDataAccess.GetAllScheduleActiveReports(false, m_oAppObject.User, SchedulerActiveReportTypes.Invoice);
                m_oReports.AddRange(m_oDataAccess.GetAllScheduleDefaultActiveReports(m_oAppObject.User, SchedulerActiveReportTypes.Invoice));
            }

            // The logic object is built from the report list chosen above, so that list must be
            // complete before this line.
            InvoiceReportingLogic oInvoiceReportingLogic = new InvoiceReportingLogic(m_oReports,
                false, m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice, m_oDataAccess);

            string sXML = invoice.GenerateXML();

            string sFilePath = string.Empty;

            // A terminal session with the shared app folder setting writes the XML to the
            // configured terminal server directory. Any other case writes it next to the running
            // assembly. Either way the name is the invoice ID, so printing the same invoice again
            // overwrites the earlier file.
            if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
            {
                sFilePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + m_oCurrentInvoice.InvoiceID.ToString() + ".xml";
            }
            else
            {
                // Forward slashes are turned into backslashes first so that LastIndexOf("\\")
                // finds the last folder separator and Substring keeps only the folder part of the
                // assembly path.
                string sFileName = typeof(InvoiceDetails).Assembly.Location.Replace('/', '\\');
                sFilePath = sFileName.Substring(0, sFileName.LastIndexOf("\\")) + "\\" + m_oCurrentInvoice.InvoiceID.ToString() + ".xml";
            }

            System.IO.StreamWriter sw = new System.IO.StreamWriter(sFilePath);
            sw.Write(sXML);
            sw.Flush();
            sw.Close();

            // Per-client mode passes the report list with the path because those reports came from
            // the per-client lookup rather than the default set.
            if (m_oSchedulerConfig.PrintInvoiceReportByClient)
            {
                oInvoiceReportingLogic.AddDataSourcePath(sFilePath, m_oReports);
            }
            else
            {
                oInvoiceReportingLogic.AddDataSourcePath(sFilePath);
            }

            // An archive copy named by invoice number is saved only when a print folder is
            // configured and exists. If that file already exists the user is asked first, and
            // answering No skips only the copy, not the printing.
            if (m_oSchedulerConfig.InvoicePrintFilePath.Length > 0 && System.IO.Directory.Exists(m_oSchedulerConfig.InvoicePrintFilePath))
            {
                string sPathSave = m_oSchedulerConfig.InvoicePrintFilePath + "\\" + m_oCurrentInvoice.InvoiceNumber + ".xml";

                System.Windows.Forms.DialogResult dlgResult = System.Windows.Forms.DialogResult.Yes;

                if (System.IO.File.Exists(sPathSave))
                {
                    dlgResult = System.Windows.Forms.MessageBox.Show("A file already exists for Invoice number " + m_oCurrentInvoice.InvoiceNumber + ". Do you want to overwrite this file? ",
                        "Invoice Save", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question);
                }

                if (dlgResult == System.Windows.Forms.DialogResult.Yes)
                {
                    System.IO.StreamWriter swSaveInvoice = new System.IO.StreamWriter(sPathSave);
                    swSaveInvoice.Write(sXML);
                    swSaveInvoice.Flush();
                    swSaveInvoice.Close();
                }
            }

            // Marking the invoice as printed comes before any report is shown. If it throws, the
            // error dialog and a "save invoice first" message appear and the method returns
            // without printing or faxing, though the XML files are already written by then.
            try
            {
                m_oDataAccess.SetInvoiceAsPrinted(m_oCurrentInvoice);
            }
            catch (System.Exception ex)
            {
                using (ZALDETIA.Errorhandler.ErrorHandler oErrorHandlerUI = new ZALDETIA.Errorhandler.ErrorHandler(ex)) oErrorHandlerUI.ShowDialog();
                if (isFax == false)
                {
                    ZALDETIABox.Show("Please save invoice first.", "Print failed");
                }
                else
                {
                    ZALDETIABox.Show("Please save invoice first.", "Fax failed");
                }

                return;
            }

            ReportChooser reportChooser;
            if (isFax == false)
            {
                reportChooser = new ReportChooser(m_oReports);
            }
            else
            {
                reportChooser = new ReportChooser(m_oReports, false, true);
            }

            // All three chooser actions go to the ...WithoutCreatingData methods, which rely on
            // the XML path added above rather than building the data again.
            reportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(oInvoiceReportingLogic.PrintReportsWithoutCreatingData);
            reportChooser.ViewReport += new ReportChooser.OnViewReportHandler(oInvoiceReportingLogic.ViewReportWithoutCreatingData);
            reportChooser.FaxReports += new ReportChooser.OnFaxReportsHandler(oInvoiceReportingLogic.FaxReportsWithoutCreatingData);            	

            // With printNow the chooser is never shown; its print or fax method is called straight
            // away with true.
            if (printNow)
            {
                if (isFax == false)
                {
                    reportChooser.printReports(true);	
                }
                else
                {
                    reportChooser.faxReports(true);
                }
            }
            else
            {
                reportChooser.ShowDialog(this);
            }

            // The printed checkbox is read back from m_oCurrentInvoice once the chooser is done,
            // so it reflects whatever state the invoice has at that point.
            reportChooser.Close();

            chbPrinted.Checked = m_oCurrentInvoice.Printed;
        }

        /// <summary>
        /// Nothing happens unless SaveInvoice returns true, and the wait cursor is set and reset
        /// only inside that branch. The last combo entry decides the next step: a non-Invoice entry
        /// stands for a new invoice still to be created for the current quote, and an Invoice entry
        /// means this quote is finished and the next sales order is requested.
        /// </summary>
        private void SaveInvoiceAndGoToNext()
        {
            if (SaveInvoice())
            {
                Cursor = System.Windows.Forms.Cursors.WaitCursor;
                Invoice invoice = null;

                if (cbInvoices.Items.Count > 0)
                {
                    int lastIndex = cbInvoices.Items.Count - 1;

                    // The placeholder is replaced by a newly created invoice for the same quote.
                    // Removing it and then appending puts the new invoice back at the same last
                    // index, which is then selected and loaded.
                    if (cbInvoices.Items[lastIndex].GetType() != typeof(Invoice))
                    {
                        invoice = m_oDataAccess.CreateNewInvoiceForQuote(m_oSalesOrder.QuoteID);

                        cbInvoices.Items.RemoveAt(lastIndex);
                        cbInvoices.Items.Add(invoice);
                        cbInvoices.SelectedIndex = lastIndex;

                        m_oCurrentInvoice = invoice;
                        LoadInput(m_oCurrentInvoice);
                    }
                    else
                    {
                        // m_oSalesOrder is cleared and the controls are reset before the event is
                        // raised. The handler is expected to load the next order into
                        // m_oSalesOrder, and a value that is still null afterwards means there are
                        // no more orders.
                        if (GetNextSalesOrderEvent != null)
                        {
                            m_oSalesOrder = null;
                            InitializeControls();
                            GetNextSalesOrderEvent(this, null);

                            if (m_oSalesOrder != null)
                            {
                                // lastIndex is read again because InitializeControls and the event
                                // handler may have filled the combo with the new order's entries.
                                lastIndex = cbInvoices.Items.Count - 1;

                                // A quote that still has uninvoiced work orders gets a new
                                // invoice. Otherwise the currently selected invoice is loaded
                                // again in full and shown.
                                if (m_oDataAccess.GetNumberOfUninvoicedWorkOrders(m_oSalesOrder.QuoteID.ToString()) > 0)
                                {
                                    invoice = m_oDataAccess.CreateNewInvoiceForQuote(m_oSalesOrder.QuoteID);
                                }
                                else
                                {
                                    invoice = (Invoice)cbInvoices.SelectedItem;
                                    invoice = m_oDataAccess.GetFullInvoice(invoice.InvoiceID);
                                }

                                cbInvoices.Items.RemoveAt(lastIndex);
                                cbInvoices.Items.Add(invoice);
                                cbInvoices.SelectedIndex = lastIndex;

                                m_oCurrentInvoice = invoice;
                                LoadInput(m_oCurrentInvoice);
                            }
                            else
                            {
                                ZALDETIABox.Show("No more sales orders to invoice.", "Invoicing");
                            }
                        }
                    }
                }

                Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Shows the invoice summary reports for the stored invoice summaries and then offers to
        /// clear that summary session. Only print and view are wired to the chooser here; fax is
        /// not.
        /// </summary>
        private void PrintInvoiceSummaryReport()
        {
            Cursor = System.Windows.Forms.Cursors.WaitCursor;

            m_oReports = m_oDataAccess.GetInvoiceSummaryActiveReports(true);

            InvoiceReportingLogic oInvoiceReportingLogic = new InvoiceReportingLogic(m_oReports, false,
                m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice, m_oDataAccess);

            InvoiceList invoices = m_oDataAccess.GetInvoiceSummaries();

            // The cursor is reset before the empty check so that the early return does not leave
            // the wait cursor showing.
            Cursor = System.Windows.Forms.Cursors.Default;

            if ((invoices == null) || (invoices.Count == 0))
            {
                ZALDETIABox.Show("No summary to print.", "Error");
                return;
            }

            string sXML = invoices.GenerateXML();
            string sFilePath = string.Empty;

            if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
            {
                // The file name carries the invoice count and the current time as an OLE
                // Automation date. For example, 3 invoices give "InvoiceSummary - 3 - " followed
                // by that number and ".xml", so repeated runs do not overwrite each other.
                sFilePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\InvoiceSummary - " + invoices.Count.ToString() + " - " + System.DateTime.Now.ToOADate().ToString() + ".xml";
            }
            else
            {
                string sFileName = typeof(InvoiceDetails).Assembly.Location.Replace('/', '\\');
                sFilePath = sFileName.Substring(0, sFileName.LastIndexOf("\\")) + "\\InvoiceSummary - " + invoices.Count.ToString() + " - " + System.DateTime.Now.ToOADate().ToString()  + ".xml";
            }

            System.IO.StreamWriter sw = new System.IO.StreamWriter(sFilePath);
            sw.Write(sXML);
            sw.Flush();
            sw.Close();

            oInvoiceReportingLogic.AddDataSourcePath(sFilePath);

            ReportChooser reportChooser = new ReportChooser(m_oReports);
            reportChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(oInvoiceReportingLogic.PrintReportsWithoutCreatingData);
            reportChooser.ViewReport += new ReportChooser.OnViewReportHandler(oInvoiceReportingLogic.ViewReportWithoutCreatingData);

            reportChooser.ShowDialog(this);
            reportChooser.Close();

            // The user is asked about clearing only after the chooser closes, and answering No
            // keeps the summaries for a later run.
            if (ZALDETIABox.Show("Do you want to clear out this session?", "Clear Session", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                m_oDataAccess.ClearInvoiceSummary();
            }
        }

		/// <summary>
		/// Rebuilds the total due from the amount boxes and passes every part to
		/// CalculateGrandTotal. An empty box counts as 0, and text that fails TryParse also leaves
		/// 0, because TryParse sets its out value to zero on failure.
		/// </summary>
		private void RecalculateGrandTotal()
		{
			double dblSubTotal = 0.0;
			double dblCredits = 0.0;
            double dblSalesTax1 = 0.0;
            double dblSalesTax2 = 0.0;
            double dblShippingNHandling = 0.0;
            double dblPackaging = 0.0;
            double dblTotalDue = 0.0;
            double dblLaborDealerSystem = 0.0; 
            double dblFreightDealerSystem = 0.0;
            double dblMisc = 0.0;
            double dblExtraCharges = 0.0;            
            double dblCashDeposits = 0.0;
            double dblDiscount = 0.0;

            #region Inputted Totals
            
            if (txtSubTotal.Text.Trim() != "")
            {
                double.TryParse(txtSubTotal.Text, out dblSubTotal);
            }
            if (txtCredits.Text.Trim() != "")
            {
                double.TryParse(txtCredits.Text, out dblCredits);
            }
            if (txtSalesTax1.Text.Trim() != "")
            {
                double.TryParse(txtSalesTax1.Text, out dblSalesTax1);
            }
            if (txtSalesTax2.Text.Trim() != "")
            {
                double.TryParse(txtSalesTax2.Text, out dblSalesTax2);
            }

            // The discount is read early because the insurance calculation below depends on it.
            if(txtDiscount.Text.Trim() != "")
            {
                double.TryParse(txtDiscount.Text, out dblDiscount);
            }

            // Shipping and handling, packaging and misc are read only when customer prices are not
            // used for invoicing. The freight and labor dealer-system boxes are read only in the
            // opposite case, so at any time only one of these two groups adds to the total.
            if (!m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                if (txtShippingNHandling.Text.Trim() != "")
                {
                    double.TryParse(txtShippingNHandling.Text, out dblShippingNHandling);
                }
                if (txtPackaging.Text.Trim() != "")
                {
                    double.TryParse(txtPackaging.Text, out dblPackaging);
                }
                if (txtMisc.Text.Trim() != "")
                {
                    double.TryParse(txtMisc.Text, out dblMisc);
                }
            }

            if (txtExtraCharges.Text.Trim() != "")
            {
                double.TryParse(txtExtraCharges.Text, out dblExtraCharges);
            }                

            // Unlike the other boxes this one is not trimmed first, so a box holding only spaces
            // reaches TryParse, fails and gives 0.
            if (!string.IsNullOrEmpty(txtCashDeposits.Text))
            {
                double.TryParse(txtCashDeposits.Text, out dblCashDeposits);
            }

            double dblSetupCharges = 0.0;
            if (txtSetupCharges.Text.Trim() != "")
            {
                double.TryParse(txtSetupCharges.Text, out dblSetupCharges);
            }
            #endregion

            #region Install Flag Totals

            // With insurance charges on, the insurance box is overwritten with a fresh value in
            // "N" format and then read back below, so the typed text is never used in that mode.
            // With insurance off the amount stays 0.
            if (m_bUseInsuranceCharges)
            {
                double dblInsurance = CalculateInsuranceChargesTotal(dblDiscount);
                this.txtInsurance.Text = dblInsurance.ToString("N");
            }
            double dblInsurance2 = 0.0;
            if (m_bUseInsuranceCharges && this.txtInsurance.Text.Trim() != string.Empty)
            {
                dblInsurance2 = System.Convert.ToDouble(this.txtInsurance.Text.Trim());
            }
            #endregion
            #region Calculated Totals

            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
			{	
				if (txtFreightDealerSystem.Text.Trim() != "")
				{
                    double.TryParse(txtFreightDealerSystem.Text, out dblFreightDealerSystem);
				}
				if (txtLaborDealerSystem.Text.Trim() != "")
				{
                    double.TryParse(txtLaborDealerSystem.Text, out dblLaborDealerSystem);
				}
			}
            double dblSurTax = 0;
            // Surtax adds to the total only when surtax is shown; otherwise it stays 0 whatever
            // the box holds.
            if (m_oSchedulerConfig.ShowSurtax)
            { double.TryParse(this.txtSurTax.Text, out dblSurTax); }
            #endregion
            // Installation charges are not read from a box; CalculateInstallationCharges works
            // them out on each call.
            dblTotalDue = CalculateGrandTotal(dblSubTotal, dblCredits, dblSalesTax1, dblSalesTax2, dblShippingNHandling, dblPackaging, dblExtraCharges,
                        dblMisc, dblCashDeposits, dblSetupCharges, dblFreightDealerSystem,
                        dblLaborDealerSystem, CalculateInstallationCharges(), dblSurTax, dblInsurance2, dblDiscount);  

			// "N" formats with group separators and two decimals under the current culture; for
			// example 1234.5 shows as "1,234.50" in en-US.
			txtTotalDue.Text = dblTotalDue.ToString("N");
		}

        /// <summary>
        /// The box is parsed as a float only to check it. On a FormatException the message is shown
        /// and the recalculation is skipped, so the total keeps its last value until the text
        /// parses. Empty text goes straight to the recalculation, where it counts as 0.
        /// </summary>
        private void txtSubTotal_TextChanged(object sender, System.EventArgs e)
        {
            if(this.txtSubTotal.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtSubTotal.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
            RecalculateGrandTotal();
        }

		/// <summary>
		/// The credits box is not checked here; RecalculateGrandTotal counts text it cannot parse
		/// as 0.
		/// </summary>
		private void txtCredits_TextChanged(object sender, System.EventArgs e)
		{	
			RecalculateGrandTotal();
		}

		/// <summary>
		/// Used as a KeyPress filter: each key except backspace is accepted only if the current
		/// text with that character added to the end still parses as a decimal. For example "12.5"
		/// plus "." gives "12.5.", which fails, so the key is dropped. The character is tested at
		/// the end of the text, not at the caret. A "-" typed into an empty box is also dropped,
		/// because "-" alone does not parse.
		/// </summary>
		private void KeyPressedDecimal(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			bool bGoodInput;
			System.Windows.Forms.TextBox textbox = (System.Windows.Forms.TextBox)sender;

			//ACCEPT BACKSPACE
			if (e.KeyChar != (char)8)
			{
				bGoodInput = System.Decimal.TryParse(textbox.Text + e.KeyChar.ToString(), out _);
				if (bGoodInput == false)
				{
					e.Handled = true;
				}
			}
		}

		/// <summary>
		/// Same parse check as the subtotal box: a FormatException shows the message and skips the
		/// recalculation.
		/// </summary>
		private void txtSalesTax1_TextChanged(object sender, System.EventArgs e)
		{
            if(this.txtSalesTax1.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtSalesTax1.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
			RecalculateGrandTotal();
		}

		private void txtSalesTax2_TextChanged(object sender, System.EventArgs e)
		{
            if(this.txtSalesTax2.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtSalesTax2.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
			RecalculateGrandTotal();
		}

		private void txtShippingNHandling_TextChanged(object sender, System.EventArgs e)
		{
            if(this.txtShippingNHandling.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtShippingNHandling.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
			RecalculateGrandTotal();
		}

		private void txtPackaging_TextChanged(object sender, System.EventArgs e)
		{
            if(this.txtPackaging.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtPackaging.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
			RecalculateGrandTotal();
		}

		private void txtMisc_TextChanged(object sender, System.EventArgs e)
		{
			if(this.txtMisc.Text.Trim() != "")
			{
				try
				{
					float fltResult = System.Single.Parse(txtMisc.Text);
				}
				catch(System.FormatException fe)
				{
					ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
					return;
				}
			}
			RecalculateGrandTotal();
		}
        
		/// <summary>
		/// Only checks the text and never recalculates; the total is updated when the box loses
		/// focus. A lone "-" is let through without a message so a negative deposit can be typed.
		/// </summary>
		private void txtCashDeposits_TextChanged(object sender, System.EventArgs e)
		{
			string sNewValue = txtCashDeposits.Text;

			if(sNewValue.Trim() != "" && sNewValue.Trim() != "-")
			{
				try
				{
					decimal dclResult = System.Decimal.Parse(sNewValue.Trim());
				}
				catch(System.FormatException fe)
				{
					ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
					return;
				}
			}
		}

		private void txtCashDeposits_Leave(object sender, System.EventArgs e)
		{
			decimal dclResult = 0;
			bool blnParsedSuccessfully = decimal.TryParse(txtCashDeposits.Text, out dclResult);
			if(blnParsedSuccessfully == true)
			{
				// Rewrites the box in decimal's own format. On bad input the box is reset to
				// "0.00" and the total is recomputed.
				txtCashDeposits.Text = dclResult.ToString();
				RecalculateGrandTotal();
			}
			else
			{
				txtCashDeposits.Text = "0.00";
				RecalculateGrandTotal();
			}
		}

		private void txtFreightDealerSystem_TextChanged(object sender, System.EventArgs e)
		{
            if(this.txtFreightDealerSystem.Text.Trim() != "")
            {
                try
                {
                    float fltResult = System.Single.Parse(txtFreightDealerSystem.Text);
                }
                catch(System.FormatException fe)
                {
                    ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                    return;
                }
            }
			RecalculateGrandTotal();
		}

		private void txtLaborDealerSystem_TextChanged(object sender, System.EventArgs e)
		{
			if(this.txtLaborDealerSystem.Text.Trim() != "")
			{
				try
				{
					float fltResult = System.Single.Parse(txtLaborDealerSystem.Text);
				}
				catch(System.FormatException fe)
				{
					ZALDETIABox.Show(fe.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK);
					return;
				}
			}
			RecalculateGrandTotal();
		}

		/// <summary>
		/// A selected Invoice is reloaded in full, falling back to the combo's copy if the load
		/// returns null. Any other entry is the placeholder for a new invoice, which is created
		/// only when the quote is not on a pending shipment. The chosen invoice becomes
		/// m_oCurrentInvoice and is loaded into the screen; when creation is refused, the current
		/// invoice stays as it was.
		/// </summary>
		private void cbInvoices_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			Invoice invoice = null;

			int selectedIndex = this.cbInvoices.SelectedIndex;

			if(this.cbInvoices.SelectedItem.GetType() == typeof(Invoice))
			{
				Invoice oTempInvoice = (Invoice)this.cbInvoices.SelectedItem;

				invoice = m_oDataAccess.GetFullInvoice(oTempInvoice.InvoiceID);

				if(invoice == null)
				{
					invoice = oTempInvoice;
				}

				// An existing invoice unlocks the amount boxes only if it has not been saved and
				// saving twice is restricted. In the other cases this handler leaves their
				// read-only state unchanged.
				if (invoice.HasBeenSaved == false && m_oSchedulerConfig.RestrictDoubleSavingInvoices == true)
				{
					this.txtSubTotal.ReadOnly = false;
					this.txtSalesTax1.ReadOnly = false;
					this.txtSalesTax2.ReadOnly = false;
					this.txtPackaging.ReadOnly = false;
					this.txtShippingNHandling.ReadOnly = false;
					this.txtMisc.ReadOnly = false;
					this.txtCashDeposits.ReadOnly = false;
				}
			}
			else // otherwise take the next fresh selected item from the dropdownlist which is the next new invoice
			{
				if(m_oSalesOrder.IsOnQueue == false)
				{
					invoice = m_oDataAccess.CreateNewInvoiceForQuote(m_oSalesOrder.QuoteID);

					// The new invoice is appended after the placeholder is removed, so it comes
					// back at selectedIndex only when the placeholder was the last entry.
					this.cbInvoices.Items.RemoveAt(selectedIndex);
					this.cbInvoices.Items.Add(invoice);
					this.cbInvoices.SelectedIndex = selectedIndex;					

					// For a new invoice, five amount boxes are unlocked only under the double-save
					// restriction, while misc and cash deposits are unlocked in every case.
					if (m_oSchedulerConfig.RestrictDoubleSavingInvoices == true)
					{
						this.txtSubTotal.ReadOnly = false;
						this.txtSalesTax1.ReadOnly = false;
						this.txtSalesTax2.ReadOnly = false;
						this.txtPackaging.ReadOnly = false;
						this.txtShippingNHandling.ReadOnly = false;                        
					}    
            
					this.txtMisc.ReadOnly = false;
					this.txtCashDeposits.ReadOnly = false;
				}
				else
				{
					invoice = null;
					MessageBox.Show("This quote is on a shipment still waiting to be processed. Please try again in a few minutes.", "Create Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
			}

			if(invoice != null)
			{
				m_oCurrentInvoice = invoice;
				LoadInput(m_oCurrentInvoice);
			}
		}

		/// <summary>
		/// Sends the focused line to the editor that matches its Tag. The check is by exact type,
		/// so a Tag of any other type, even a subclass, does nothing. Credit memo lines return
		/// early.
		/// </summary>
		private void miEditQuantity_Click(object sender, System.EventArgs e)
		{
			if(this.lvLineItems.FocusedItem != null)
			{
				ListViewItem focusedItem = this.lvLineItems.FocusedItem;

				if(focusedItem.Tag.GetType() == typeof(CreditMemoItem))
				{
					EditCreditMemoInInvoice();
					return;
				}

				if(focusedItem.Tag.GetType() == typeof(LIOrder))
				{
					EditCurrentInvoicedQuantity();
				}
			}
		}

		private void lvLineItems_DoubleClick(object sender, System.EventArgs e)
		{
			// Editing by double-click is allowed when the invoice has not been saved, or at any
			// time when saving twice is not restricted.
			if(m_oCurrentInvoice.HasBeenSaved == false || m_oSchedulerConfig.RestrictDoubleSavingInvoices == false)
			{
				ListViewItem focusedItem = this.lvLineItems.FocusedItem;

				if(focusedItem.Tag.GetType() == typeof(CreditMemoItem))
				{
					EditCreditMemoInInvoice();
					return;
				}

				if(focusedItem.Tag.GetType() == typeof(LIOrder))
				{
					EditCurrentInvoicedQuantity();
				}
			}
		}

		private void lvSalesInfo_DoubleClick(object sender, System.EventArgs e)
		{						
			// New pay terms are copied to the invoice and the sales info list is refreshed only
			// when the dialog returns OK; the form is disposed either way.
			formChangePayTerms form = new formChangePayTerms();
			form.Initialize(m_oDataAccess, m_oSchedulerConfig, m_oCurrentInvoice.PayTermsCode);

			if (form.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
			{
				m_oCurrentInvoice.PayTermsCode = form.PayTermsCode;
				m_oCurrentInvoice.PayTerms = form.Terms;
				InitializeSalesInfo();
			}

			form.Dispose(); form = null;
		}

		private void btnApplyCredit_Click(object sender, System.EventArgs e)
		{
			EditCreditMemoInInvoice();
		}

		private void btnPackagingList_Click(object sender, System.EventArgs e)
		{
			formPickPackaging form = new formPickPackaging();
			form.Initialize(m_oPackagings);

			DialogResult result = form.ShowDialog();

			if(result == DialogResult.OK)
			{
				// Only an OK result replaces the packaging box. Setting its text raises
				// txtPackaging_TextChanged, which recalculates the total.
				txtPackaging.Text = form.TotalPackagingPrice.ToString();
			}
			form.Dispose();
		}

		/// <summary>
		/// Shows Edit Quantity only when one focused, selected line is an LIOrder with quantity
		/// left to invoice, and hides it for a saved invoice or an empty selection. A focused item
		/// whose Tag is not an LIOrder leaves the item's visibility as it was.
		/// </summary>
		private void cmWorkOrderMenu_Popup(object sender, System.EventArgs e)
		{			
			if(lvLineItems.SelectedItems != null)
			{
				if(lvLineItems.SelectedItems.Count == 0 || m_oCurrentInvoice.HasBeenSaved == true)
				{
					miEditQuantity.Visible = false;
					return;
				}
				ListViewItem item = lvLineItems.FocusedItem;
				if(item == null)
				{
					miEditQuantity.Visible = false;
					return;
				}
				double dTotal = CalculateSubTotal(true);


                object oSelected = item.Tag;
                if (oSelected is LIOrder)
				{	
					LIOrder oLIOrder = (LIOrder)oSelected;

					double dQuantity = 0;

					// The remaining quantity is based on the ordered quantity when complete
					// invoicing is allowed, manufacturing is not needed or the service line can be
					// invoiced; otherwise it is based on the shipped quantity. For example,
					// ordered 10, invoiced 4 and canceled 1 leaves 5, so the item is shown.
					if (m_oSchedulerConfig.AllowInvoiceComplete || oLIOrder.ManufacturingNotRequired || m_oDataAccess.ServiceOrderLineInvoiceable(oLIOrder, m_oCurrentInvoice))
						dQuantity = oLIOrder.Quantity - oLIOrder.QuantityInvoiced - oLIOrder.QuantityCanceled;
					else
						dQuantity = oLIOrder.QuantityShipped - oLIOrder.QuantityInvoiced - oLIOrder.QuantityCanceled;

					// For a return the affirmed quantity replaces both bases above; for example
					// affirmed 3 with 3 already invoiced leaves 0 and hides the item.
					if (oLIOrder.IsReturn)
					{
						dQuantity = oLIOrder.QuantityAffirmed - oLIOrder.QuantityInvoiced - oLIOrder.QuantityCanceled;
					}

					if (dQuantity > 0)
					{
						miEditQuantity.Visible = true;
					}
					else
					{
						miEditQuantity.Visible = false;
					} 					
				}
			}
			else
			{
				miEditQuantity.Visible = false;
			}
		}

		/// <summary>
		/// City, state and ZIP are joined as "City, ST ZIP" only when all three are non-empty;
		/// otherwise that line is left blank. The address form opens at the mouse position and is
		/// shown modeless, so this method neither waits for it nor disposes it.
		/// </summary>
		private void lnklblBillTo_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			string sCityStateZip = "";
			if (m_oCurrentInvoice != null)
			{
				if (m_oCurrentInvoice.BillTo.City != "" && m_oCurrentInvoice.BillTo.State != "" && m_oCurrentInvoice.BillTo.ZipCode != "")
				{
					sCityStateZip = m_oCurrentInvoice.BillTo.City + ", " + m_oCurrentInvoice.BillTo.State + " " + m_oCurrentInvoice.BillTo.ZipCode;
				}

				formAddress form = new formAddress();
				form.Initialize("Bill To Address", "Bill to:", m_oCurrentInvoice.BillTo.Name, m_oCurrentInvoice.BillTo.Address1, m_oCurrentInvoice.BillTo.Address2, m_oCurrentInvoice.BillTo.Address3, sCityStateZip, m_oCurrentInvoice.BillTo.Phone, m_oCurrentInvoice.BillTo.Fax);

				form.Location = System.Windows.Forms.Cursor.Position;
				
				form.Show();
			}		
		}

		/// <summary>
		/// Same as the bill-to handler but with the ship-to address.
		/// </summary>
		private void lnklblShipTo_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			string sCityStateZip = "";
			if (m_oCurrentInvoice != null)
			{
				if (m_oCurrentInvoice.ShipTo.City != "" && m_oCurrentInvoice.ShipTo.State != "" && m_oCurrentInvoice.ShipTo.ZipCode != "")
				{
					sCityStateZip = m_oCurrentInvoice.ShipTo.City + ", " + m_oCurrentInvoice.ShipTo.State + " " + m_oCurrentInvoice.ShipTo.ZipCode;
				}

				formAddress form = new formAddress();
				form.Initialize("Ship To Address", "Ship to:", m_oCurrentInvoice.ShipTo.Name, m_oCurrentInvoice.ShipTo.Address1, m_oCurrentInvoice.ShipTo.Address2, m_oCurrentInvoice.ShipTo.Address3, sCityStateZip, m_oCurrentInvoice.ShipTo.Phone, m_oCurrentInvoice.ShipTo.Fax);

				form.Location = System.Windows.Forms.Cursor.Position;
				
				form.Show();
			}						
		}

		/// <summary>
		/// Builds a new invoice for each eligible sales order, stages them under one queue GUID,
		/// saves them in one data access call and then removes the staged rows. Orders on a pending
		/// shipment are skipped, and so are orders with no uninvoiced work orders unless the search
		/// filter is invoicing from work orders. Skipped order numbers are collected as
		/// comma-separated lists, for example "1001,1002", and shown in one warning.
		/// </summary>
		private void SaveMultipleInvoices()
		{
			Guid queueID = Guid.NewGuid();
			string sNotCreatedQuote = "";
			string sNoUninvoicedWOs = string.Empty;
			List<Invoice> newInvoiceList = new List<Invoice>();
			System.Data.DataTable returnValue = null;

			if (m_oSalesOrderList.Count > 0)
			{
				foreach (SalesOrder oSalesOrder in m_oSalesOrderList)
				{
					if (oSalesOrder.IsOnQueue == true)
					{
						if (sNotCreatedQuote.Length > 0)
						{
							sNotCreatedQuote = sNotCreatedQuote + ",";
						}

						sNotCreatedQuote = sNotCreatedQuote + oSalesOrder.SalesOrderNumber;
					}
					else
					{						
						if (m_searchFilterType != SearchSalesOrderFilterType.InvoiceFromWorkOrder)
						{
							if (this.m_oDataAccess.GetNumberOfUninvoicedWorkOrders(oSalesOrder.QuoteID.ToString()) <= 0)
							{
								if (sNoUninvoicedWOs.Length > 0)
								{
									sNoUninvoicedWOs = sNoUninvoicedWOs + ",";
								}

								sNoUninvoicedWOs = sNoUninvoicedWOs + oSalesOrder.SalesOrderNumber;
								continue;
							}
						}

						Guid quoteID = oSalesOrder.QuoteID;

                        // Each new invoice starts from the quote's dealer shipping and handling
                        // data, and its shipping charge is then replaced by the result of the
                        // shipping programming point.
                        Invoice oInvoice = m_oDataAccess.GetQuoteDealerShippingAndHandlingForNewInvoice(quoteID);
						oInvoice.SalesOrderNumber = oSalesOrder.SalesOrderNumber;

                        WeltaRia.ProgrammingPoints.CalculateShippingChargeForInvoice oCalculateShippingChargeForInvoice = new WeltaRia.ProgrammingPoints.CalculateShippingChargeForInvoice(this.m_oAppObject);
                        oCalculateShippingChargeForInvoice.Invoice = oInvoice;
                        oInvoice.ShippingAndHandlingCharges = (double)this.m_oProgrammingPoints.CalculateShippingChargeForInvoice(oCalculateShippingChargeForInvoice);

						newInvoiceList.Add(oInvoice);
					}
				}

				// The staging call runs whenever the order list is not empty, even if every order
				// was skipped and the invoice list is empty.
				m_oDataAccess.PopulateSaveInvoiceWorkingTable(queueID, newInvoiceList);
			}



			string sMessage = string.Empty;
			if (sNotCreatedQuote.Length > 0)
			{
				sMessage = "The following quotes will not be updated because they are on shipments waiting to be processed. Quote #'s: " + sNotCreatedQuote;
			}

			if (sNoUninvoicedWOs.Length > 0)
			{
				if (sMessage.Length > 0)
				{
					sMessage = sMessage + Environment.NewLine;
				}

				sMessage = sMessage + "The following quotes will not be processed because they do not have uninvoiced workorders. Quote #'s: " + sNoUninvoicedWOs;
			}

			if (sMessage.Length > 0)
			{
				MessageBox.Show(sMessage, "Save Invoices", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}

			// The save runs even when nothing was staged. It takes the printed checkbox, the
			// chosen invoice date and config flags, and the queue GUID selects the staged rows
			// that the next line deletes.
			this.m_oDataAccess.SaveMultipleInvoices(queueID, this.chbPrinted.Checked, this.dtpInvoiceDate.Value, this.m_oSchedulerConfig.UseInvoiceStartCounter, (this.m_oSchedulerConfig.InvoiceExtraChargesHeader.Trim() != ""), this.m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally, null, out returnValue);
			this.m_oDataAccess.DeleteFromSaveInvoiceWorkingTable(queueID, null);

			this.lblMultipleInvoice.Text = "Invoices are saved successfully";
			this.btnSave.Enabled = false;
		}

        /// <summary>
        /// Switches the screen between single and multiple invoice mode. In multiple mode the
        /// invoice combo, refresh and all per-invoice actions are unavailable; in single mode each
        /// action button also needs its matching permission flag. Only multiple mode moves the
        /// label into the combo's place and sets the date picker to m_dtNewDate.
        /// </summary>
        public void MultipleInvoiceSelected(bool isMultiple)
        {
            this.lblMultipleInvoice.Text = "Multiple Invoices selected";

            this.lblMultipleInvoice.Visible = isMultiple;
            this.lblInvoice.Visible = !isMultiple;

            this.cbInvoices.Visible = !isMultiple;
            this.btnNextNewInvoice.Enabled = !isMultiple && this.m_bMPInvoiceCreate;
            this.btnPrint.Enabled = !isMultiple && this.m_bMPInvoicePrint;
            this.btnPrintNow.Enabled = !isMultiple && this.m_bMPInvoicePrint;
            this.btnFax.Enabled = !isMultiple && this.m_bMPInvoiceFax;
            this.btnFaxNow.Enabled = !isMultiple && this.m_bMPInvoiceFax;
            btnRefresh.Enabled = !isMultiple;

            this.m_isMultipleInvoices = isMultiple;

            if (isMultiple)
            {
                this.lblMultipleInvoice.Location = this.lblInvoice.Location;
                this.dtpInvoiceDate.Value = this.m_dtNewDate;
            }
        }

        private void btnSave_Click(object sender, System.EventArgs e)
		{
            // A current invoice is required only in single mode; multiple mode saves the whole
            // sales order list instead.
            if (m_isMultipleInvoices == false && m_oCurrentInvoice == null)
            {
                ZALDETIABox.Show("You need to select an invoice first.", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
                return;
            }

            if (m_isMultipleInvoices == true)
            {
                Cursor = System.Windows.Forms.Cursors.WaitCursor;
                this.SaveMultipleInvoices();
                Cursor = System.Windows.Forms.Cursors.Default;
            }
			else
            {
                SaveInvoice();
            }
		}

		/// <summary>
		/// Opens the report chooser for printing after the same selection check as saving.
		/// </summary>
		private void btnPrint_Click(object sender, System.EventArgs e)
		{
			if (m_isMultipleInvoices == false && m_oCurrentInvoice == null)
			{	
				ZALDETIABox.Show("You need to select an invoice first.", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
				return;
			}

            PrintFaxInvoice(false, false);
		}

        /// <summary>
        /// Opens the bulk invoice dialog in print mode; the false argument is what makes this print
        /// rather than send.
        /// </summary>
        private void btnPrintInvoices_Click(object sender, System.EventArgs e)
        {
            formPrintInvoices form = new formPrintInvoices(m_oIcon, m_oAppObject, m_oCurrentInvoice, false);
            form.Initialize(m_oDataAccess);
            form.ShowDialog(this);
            form.Dispose();
        }

		/// <summary>
		/// Same flow as printing, with the fax variant of the chooser and messages.
		/// </summary>
		private void btnFax_Click(object sender, System.EventArgs e)
		{
			if (m_isMultipleInvoices == false && m_oCurrentInvoice == null)
			{	
				ZALDETIABox.Show("You need to select an invoice first.", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
				return;
			}

            PrintFaxInvoice(true, false);
		}

        /// <summary>
        /// Opens the same bulk invoice dialog as btnPrintInvoices_Click, with true passed instead
        /// of false to select the send mode.
        /// </summary>
        private void btnSendnvoices_Click(object sender, System.EventArgs e)
        {
            formPrintInvoices form = new formPrintInvoices(m_oIcon, m_oAppObject, m_oCurrentInvoice, true);
            form.Initialize(m_oDataAccess);
            form.ShowDialog(this);
            form.Dispose();
        }		
	}
}
