/*
 * Event handlers for the invoice details form that refresh, save and advance, print, fax, and edit
 * the setup and insurance charges of the invoice held in m_oCurrentInvoice. Several handlers first
 * require a selected invoice, except in multiple-invoice mode, and then delegate to shared form
 * methods. The setup-charge and insurance handlers open modal dialogs. When the dialog returns OK,
 * they recompute the displayed amounts and finish with RecalculateGrandTotal, so the grand total
 * follows the new figures. The Dispose override releases the designer components before the base
 * form is disposed.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Printing;

using TormeVex;
using TormeVex.Invoicing; 
using TormeVex.Quotation; 
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationObject; 
using TormeVex.Security;

namespace ZALDETIA.SchedulerNET.Invoicing
{ 
	public partial class InvoiceDetails 
	{

        private void btnRefresh_Click(object sender, System.EventArgs e)
        {
            // A refresh needs a current invoice in both single- and multiple-invoice mode.
            if (m_oCurrentInvoice == null)
            {
                ZALDETIABox.Show("You need to select an invoice first.", "Warning", MessageBoxButtons.OK);
                return;
            }
            // The invoice is fetched again by its ID and passed to LoadInput, instead of reloading
            // the in-memory invoice object.
            LoadInput(m_oDataAccess.GetFullInvoice(m_oCurrentInvoice.InvoiceID));
        }

        private void btnNextNewInvoice_Click(object sender, System.EventArgs e)
        {
            // In multiple-invoice mode SaveInvoiceAndGoToNext runs even when no current invoice is
            // selected.
            if (!m_isMultipleInvoices && m_oCurrentInvoice == null)
            {
                ZALDETIABox.Show("You need to select an invoice first.", "Warning", MessageBoxButtons.OK);
                return;
            }
            SaveInvoiceAndGoToNext();
        }		

		private void btnPrintSummary_Click(object sender, System.EventArgs e)
		{
			PrintInvoiceSummaryReport();
		}

        private void dtpInvoiceDate_ValueChanged(object sender, System.EventArgs e)
        {
            // Value changes while the picker is disabled are ignored, so m_dtNewDate keeps its
            // last user-chosen date.
            if (this.dtpInvoiceDate.Enabled)
                m_dtNewDate = dtpInvoiceDate.Value;
        }
		private void btnSetupCharges_Click(object sender, System.EventArgs e)
		{
			FormSetupCharges setupForm = new FormSetupCharges();
            if (m_oCurrentInvoice != null)
            {
                // The dialog gets the invoice's own SetupCharges collection, its saved state and
                // both tax rates. The form object is created above whether or not an invoice is
                // selected.
                setupForm.Initialize(m_oDataAccess, m_oCurrentInvoice.SetupCharges, m_oCurrentInvoice.HasBeenSaved, _quoteOrClientTaxRate1, _quoteOrClientTaxRate2);
                if (setupForm.ShowDialog() == DialogResult.OK)
                {
                    // Only unsaved invoices get their totals recomputed; for a saved invoice an OK
                    // result changes nothing on this form.
                    if (!m_oCurrentInvoice.HasBeenSaved)
                    {
                        // fMainSetupCharges sums only charges marked AppliedToInvoice, while the
                        // line-item total sums every charge, each its quantity times its price.
                        double fTotalSetupChargeFromLineItem = 0, fMainSetupCharges = 0;

                        // Example: charges of 2 x 50 (applied) and 1 x 30 (not applied) give a
                        // main total of 100 and a line-item total of 130.
                        foreach (SetupCharge oSetupCharge in m_oCurrentInvoice.SetupCharges)
                        {
                            if (oSetupCharge.AppliedToInvoice)
                                fMainSetupCharges += oSetupCharge.Quantity * oSetupCharge.DealerPrice;
                            fTotalSetupChargeFromLineItem += oSetupCharge.Quantity * oSetupCharge.DealerPrice;
                        }

                        // TotalSetupCharges is updated before the proportional step, because the
                        // cap below compares against it.
                        m_oCurrentInvoice.TotalSetupCharges = fTotalSetupChargeFromLineItem;
                        this.txtSOSetupCharges.Text = fTotalSetupChargeFromLineItem.ToString("N");

                        if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally == true)
                        {
                            // This is not the last invoice so get the proportional setup charge for
                            // the selected salesorder.
                            if (m_bIsLastInvoice == false)
                            {
                                // Example: applied charges 200 and proportion 0.5 give 100. With
                                // 150 already invoiced against a total of 200, 100 + 150 exceeds
                                // 200, so the cap sets it to 50.
                                fMainSetupCharges *= m_fProportion;

                                if (fMainSetupCharges + m_oCurrentInvoice.InvoicedSetupCharges > m_oCurrentInvoice.TotalSetupCharges)
                                {
                                    fMainSetupCharges = m_oCurrentInvoice.TotalSetupCharges - m_oCurrentInvoice.InvoicedSetupCharges;
                                }
                            }
                            else
                            {
                                // The last invoice takes the applied charges minus what earlier
                                // invoices already billed. For example, 200 - 150 = 50.
                                fMainSetupCharges = fMainSetupCharges - m_oCurrentInvoice.InvoicedSetupCharges;
                            }
                        }

                        // Without proportional invoicing, the full applied total is shown
                        // unchanged.
                        this.txtSetupCharges.Text = fMainSetupCharges.ToString("N");

                        double fDealerTax1 = 0;
                        double fDealerTax2 = 0;

                        // The taxes are recalculated as when the invoice is loaded (the taxable
                        // lines and setup charges less the discount, line by line only when the
                        // rates vary). An overridden tax replaces them only when neither customer
                        // pricing nor line-item tax invoicing is configured.
                        CalculateLineItemTaxes(CalculateSubTotal(false), CalculateSetupChargesTotal(true), Convert.ToDouble(txtDiscount.Text), out fDealerTax1, out fDealerTax2);
                        if (!m_oSchedulerConfig.UseCustomerPriceForInvoicing && !m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax)
                        {
                            double fTotalCost;
                            // This overload also returns the total cost through fTotalCost, and
                            // the overridden-tax calculations need that value.
                            double fTotalSubTotal = CalculateSubTotal(true, out fTotalCost);
                            if (m_oCurrentInvoice.TotalDealerTax1IsOverridden)
                            {
                                fDealerTax1 = CalculateOverriddenDealerTax1(fTotalCost, fTotalSubTotal, fMainSetupCharges,
                                    Convert.ToDouble(txtShippingNHandling.Text),
                                    Convert.ToDouble(txtPackaging.Text), Convert.ToDouble(txtMisc.Text),
                                    Convert.ToDouble(txtDiscount.Text));
                            }

                            if (m_oCurrentInvoice.TotalDealerTax2IsOverridden)
                            {
                                fDealerTax2 = CalculateOverriddenDealerTax2(fTotalCost, fTotalSubTotal, fMainSetupCharges,
                                    Convert.ToDouble(txtShippingNHandling.Text),
                                    Convert.ToDouble(txtPackaging.Text), Convert.ToDouble(txtMisc.Text),
                                    Convert.ToDouble(txtDiscount.Text));
                            }
                        }

                        txtSalesTax1.Text = fDealerTax1.ToString("N");
                        txtSalesTax2.Text = fDealerTax2.ToString("N");
                        // The tax boxes are filled before the grand total is recalculated.
                        RecalculateGrandTotal();
                    }
                }
            }


			// The dialog form is disposed on every path that reaches this line, including when no
			// invoice was selected and it was never shown.
			setupForm.Dispose();
		}

		private void btnPrintNow_Click(object sender, System.EventArgs e)
		{
            if (!m_isMultipleInvoices && m_oCurrentInvoice == null)
            {
                MessageBox.Show("You need to select an invoice first.", "Warning", MessageBoxButtons.OK);
                return;
            }
			// The first argument differs between printing (false) and faxing (true); both calls
			// pass true as the second argument.
			PrintFaxInvoice(false, true);			
		}

		private void btnFaxNow_Click(object sender, System.EventArgs e)
		{
            if (!m_isMultipleInvoices && m_oCurrentInvoice == null)
            {
                MessageBox.Show("You need to select an invoice first.", "Warning", MessageBoxButtons.OK);
                return;
            }
			PrintFaxInvoice(true, true);
		}

		private void btnInsurance_Click(object sender, System.EventArgs e)
		{            
            if (m_oCurrentInvoice != null)
            {                
                // The using block disposes the insurance dialog once the handler leaves it.
                using (ViewInsuranceCharges oViewInsuranceCharges = new ViewInsuranceCharges(m_oCurrentInvoice.InsuranceCharges, m_oCurrentInvoice.HasBeenSaved))
                {
                    if (oViewInsuranceCharges.ShowDialog() == DialogResult.OK)
                    {
                        double fDiscount = 0;
                        double.TryParse(this.txtDiscount.Text, out fDiscount);

                        // The insurance total is computed with the current discount applied.
                        this.txtInsurance.Text = this.CalculateInsuranceChargesTotal(fDiscount).ToString("N");

                        this.RecalculateGrandTotal();
                    }
                }                
            }			
		}

        private void txtDiscount_TextChanged(object sender, EventArgs e)
        {
            // Every edit of the discount text, including partial typing, triggers a grand total
            // recalculation.
            this.RecalculateGrandTotal();
		}

        protected override void Dispose(bool disposing)
        {
            // components may be null when the form has no designer components, so it is only
            // disposed when present and when disposing managed resources.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

    }
}
