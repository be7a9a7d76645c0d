/*
 * Fills the invoice totals panel, loads an optional packaging list, and recalculates totals after
 * the user changes a line's invoiced quantity or the credit memo. InitializeTotals does one of two
 * things. For an invoice that is saved or has a nonzero subtotal, it shows the stored figures and
 * locks the charge boxes. For a new invoice, it computes fresh figures, scales them by
 * m_fProportion for a non-final partial invoice, and caps them so the order's totals are not
 * exceeded. The read-only state of txtMisc, set early on, later acts as the new-invoice flag. The
 * grand total is summed from the displayed text, so every box it reads must already hold a number.
 * The two edit handlers rebuild list rows, then recompute subtotal, taxes and totals from the
 * current text boxes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Invoicing;
using TormeVex.TerminalServer;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.SchedulerNET.Invoicing;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// Control that displays the total information about an invoice.
    /// </summary>
    public partial class InvoiceDetails : UserControl
    {
        #region Initialization

        /// <summary>
        /// Initializes the total areas of the control.
        /// </summary>
        private void InitializeTotals()
        {
            // Working values for the totals. Taxes, charges and subtotal are doubles, while the
            // discount and surtax are decimals. The charge values start at zero, so a branch that
            // skips them leaves them contributing nothing to the overridden-tax recalculation near
            // the end.
            double fSubTotal;
            double fTax1;
            double fTax2;
            decimal fDiscount;
            decimal fDealerDiscount = 0;
            double fShippingAndHandling = 0;
            double fPackaging = 0;
            double fMisc = 0;
            // Filled through the out parameter of CalculateSubTotal in the new-invoice branch. It
            // is used only as the first argument of the overridden dealer tax calculations, so it
            // stays zero for saved invoices.
            double fLineItemTaxableTotal = 0; //WO# 81095
            double fSetupTaxableTotal = 0;//WO# 81095

            // Stays zero unless ShowSurtax is on. It is added to the grand total only under that
            // same setting.
            decimal fTotalSurtax = 0;
            decimal fInstallationcharges = 0;

            fDiscount = 0;
            // The stored-values branch runs when the invoice has been saved or already has a
            // nonzero subtotal. Only an unsaved invoice with a zero subtotal goes to the else
            // branch and has its figures calculated.
            if (!(m_oCurrentInvoice.SubTotal == 0 && m_oCurrentInvoice.HasBeenSaved == false))
            {
                fDiscount = m_oCurrentInvoice.Discount;
                txtDiscount.Text = fDiscount.ToString("N");

                fSubTotal = m_oCurrentInvoice.SubTotal;
                // An infinite stored tax, such as one produced by dividing by zero upstream, is
                // shown as zero so it cannot poison the grand total.
                fTax1 = (Double.IsInfinity(m_oCurrentInvoice.Tax1)) ? 0 : m_oCurrentInvoice.Tax1;
                fTax2 = (Double.IsInfinity(m_oCurrentInvoice.Tax2)) ? 0 : m_oCurrentInvoice.Tax2;
                if (m_oSchedulerConfig.ShowSurtax)
                {
                    fTotalSurtax = m_oCurrentInvoice.Surtax;
                }

                // The extra charges box is only meaningful when a header text is configured. The
                // same test guards adding it to the grand total below, so the box is never read
                // when it was not filled here.
                if (m_oSchedulerConfig.InvoiceExtraChargesHeader != "")
                {
                    txtExtraCharges.Text = m_oCurrentInvoice.ExtraCharges.ToString("N");
                }
                #region 65688
                // With double-saving restricted, a saved invoice's amounts are locked so they
                // cannot be edited and saved a second time. The else branch unlocks the same boxes
                // for a new invoice.
                if (m_oSchedulerConfig.RestrictDoubleSavingInvoices)
                {
                    txtSubTotal.ReadOnly = true;
                    txtSalesTax1.ReadOnly = true;
                    txtSalesTax2.ReadOnly = true;
                    txtPackaging.ReadOnly = true;
                    txtShippingNHandling.ReadOnly = true;
                    txtFreightDealerSystem.ReadOnly = true;
                    txtLaborDealerSystem.ReadOnly = true;
                    txtDiscount.ReadOnly = true;
                    btnSetupCharges.Enabled = false;
                    btnInsurance.Enabled = false;
                }
                #endregion
                // Locking txtMisc here is also what marks this invoice as not new. Later steps
                // test txtMisc.ReadOnly to decide between stored values and calculated ones.
                txtMisc.ReadOnly = true;
                txtCashDeposits.ReadOnly = true; //81158                
            }
            else
            {
                if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                {
                    // Both variables get the order's full discount. fDealerDiscount keeps it as
                    // the cap for the partial-invoice check, while fDiscount is then reduced.
                    fDiscount = fDealerDiscount = m_oCurrentInvoice.TotalCustomerDiscount;
                }
                else
                {
                    fDiscount = fDealerDiscount = m_oCurrentInvoice.TotalDealerDiscount;
                }
                //The following is a hack for services, we need to make a better way of calculating the PMEs later.
                if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally)
                {
                    if (false == m_bIsLastInvoice)
                    {
                        // For a non-final partial invoice the discount is the order's (dealer or
                        // customer) discount scaled by m_fProportion. For example, a discount of
                        // 100.00 with a proportion of 0.4 gives 40.00.
                        fDiscount = (decimal)((double)fDealerDiscount * m_fProportion);
                        // The scaled discount is capped so that, added to what earlier invoices
                        // already took, it cannot exceed the order discount. For example, with an
                        // order discount of 100, 70 already invoiced and a proportion of 0.4, the
                        // 40 becomes 100 − 70 = 30.
                        if (fDiscount + m_oCurrentInvoice.TotalInvoicedDiscount > fDealerDiscount)
                        {
                            fDiscount = fDealerDiscount - m_oCurrentInvoice.TotalInvoicedDiscount;
                        }

                    }
                    else
                    {
                        // The last invoice takes whatever part of the order discount has not yet
                        // been invoiced, so the full amount is used up across all invoices.
                        fDiscount = fDiscount - m_oCurrentInvoice.TotalInvoicedDiscount;
                    }
                }
                else
                {
                    fDiscount = fDiscount - m_oCurrentInvoice.TotalInvoicedDiscount;
                }

                // When earlier invoices already took more than the order discount, the remainder
                // is negative. For example, 100 − 120 gives −20, which is shown and used as 0.
                if (fDiscount < 0)
                {
                    fDiscount = 0;
                }
                txtDiscount.Text = fDiscount.ToString("N");

                // The subtotal comes back as the return value, with its taxable part in the out
                // parameter. Setup charges are taken separately with the taxable flag set.
                fSubTotal = CalculateSubTotal(true, out fLineItemTaxableTotal);
                fSetupTaxableTotal = CalculateSetupChargesTotal(true);
                // At this point fMisc holds CalculateSubTotal(false), which is the first argument
                // to the line item tax and surtax calculations. When customer price is off, it is
                // overwritten below by the misc charge.
                fMisc = CalculateSubTotal(false);
                // Taxes are based on the discount computed above, so the discount must be settled
                // before this call.
                CalculateLineItemTaxes(fMisc, fSetupTaxableTotal, Decimal.ToDouble(fDiscount), out fTax1, out fTax2);

                //Calculate surtax
                if (m_oSchedulerConfig.ShowSurtax)
                {
                    fTotalSurtax = CalculateSurTax(Convert.ToDecimal(fMisc), Convert.ToDecimal(fSetupTaxableTotal), fDiscount);
                }

                #region 65688

                if (m_oSchedulerConfig.RestrictDoubleSavingInvoices)
                {
                    txtSubTotal.ReadOnly = false;
                    txtSalesTax1.ReadOnly = false;
                    txtSalesTax2.ReadOnly = false;
                    txtPackaging.ReadOnly = false;
                    txtDiscount.ReadOnly = false;
                    txtShippingNHandling.ReadOnly = false;
                    txtFreightDealerSystem.ReadOnly = false;
                    txtLaborDealerSystem.ReadOnly = false;
                    btnSetupCharges.Enabled = true;

                    //PRB0035400 Error on saving a multi currency invoice
                    btnInsurance.Enabled = m_bUseInsuranceCharges;
                }

                #endregion
                // Unlocking txtMisc marks the invoice as new for the charge, cash deposit,
                // freight, labor and tax-override steps that follow.
                txtMisc.ReadOnly = false;
                txtCashDeposits.ReadOnly = false; //81158 
            }
            #region B# 75159
            // The subtotal is rounded half away from zero, without the "N" format. For example,
            // 12.345 shows as 12.35, where banker's rounding would give 12.34.
            txtSubTotal.Text = Decimal.Round((Decimal)fSubTotal, 2, MidpointRounding.AwayFromZero).ToString();
            #endregion
            txtCredits.Text = m_oCurrentInvoice.Credits.ToString("N");
            txtSalesTax1.Text = fTax1.ToString("N");
            txtSalesTax2.Text = fTax2.ToString("N");

            /* WO#71569
			 * Only initialize sot, packaging and customer shipping and handling 
			 * if customer price is turned off.        
			 */
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == false)
            {
                //Initialize the shipping/packaging/misc information.
                if (txtMisc.ReadOnly == false && m_oCurrentInvoice.ShippingAndHandlingCharges == 0)
                {
                    CalculateShippingChargeForInvoice shippingCharges = new CalculateShippingChargeForInvoice(m_oAppObject);
                    shippingCharges.Invoice = m_oCurrentInvoice;
                    //The following function calculates the shipping amount proportionally if necessary, normally this is only used with services.
                    if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally && !m_bIsLastInvoice)
                    {
                        // For a non-final partial invoice, shipping is the order's shipping scaled
                        // by the proportion. If that plus what was already invoiced would pass the
                        // order total, the value comes from the programming point calculation
                        // instead. For example, with a total of 50, 40 already invoiced and a
                        // proportion of 0.5, 25 + 40 > 50, so the programming point value is used.
                        fShippingAndHandling = shippingCharges.Invoice.TotalDealerShippingAndHandling * m_fProportion;
                        if (fShippingAndHandling + shippingCharges.Invoice.TotalInvoicedFreightCharges >
                        shippingCharges.Invoice.TotalDealerShippingAndHandling)
                        {
                            fShippingAndHandling = m_oProgrammingPoints.CalculateShippingChargeForInvoice(shippingCharges);
                        }

                    }
                    else
                    {
                        fShippingAndHandling = m_oProgrammingPoints.CalculateShippingChargeForInvoice(shippingCharges);
                    }
                    #region C#11227 Negative Value Shipping and Handling
                    // A negative calculated shipping charge is shown and used as 0.00, so it
                    // cannot lower the total.
                    if (fShippingAndHandling >= 0)
                    {
                        txtShippingNHandling.Text = fShippingAndHandling.ToString("N");
                    }
                    else
                    {
                        fShippingAndHandling = 0;
                        txtShippingNHandling.Text = "0.00";
                    }
                    #endregion
                }
                else
                {
                    fShippingAndHandling = m_oCurrentInvoice.ShippingAndHandlingCharges;
                    txtShippingNHandling.Text = m_oCurrentInvoice.ShippingAndHandlingCharges.ToString("N");
                }

                // Packaging follows the same pattern as shipping, but the cap uses the uninvoiced
                // remainder directly. For example, with a total of 20, 15 invoiced and a
                // proportion of 0.5, 10 + 15 > 20, so packaging becomes 5.
                if (txtMisc.ReadOnly == false && m_oCurrentInvoice.Packaging == 0)
                {
                    if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally && !m_bIsLastInvoice)
                    {
                        fPackaging = m_oCurrentInvoice.TotalDealerPackaging * m_fProportion;
                        if (fPackaging + m_oCurrentInvoice.TotalInvoicedPackagingCharges > m_oCurrentInvoice.TotalDealerPackaging)
                        {
                            fPackaging = m_oCurrentInvoice.TotalDealerPackaging - m_oCurrentInvoice.TotalInvoicedPackagingCharges;
                        }

                    }
                    else
                    {
                        fPackaging = m_oCurrentInvoice.TotalDealerPackaging - m_oCurrentInvoice.TotalInvoicedPackagingCharges;
                    }
                    #region C#11227 Negative Value Packaging
                    // Negative packaging, as when earlier invoices exceeded the order's packaging,
                    // is shown and used as 0.00.
                    if (fPackaging >= 0)
                    {
                        txtPackaging.Text = fPackaging.ToString("N");
                    }
                    else
                    {
                        fPackaging = 0;
                        txtPackaging.Text = "0.00";
                    }
                    #endregion
                }
                else
                {
                    fPackaging = m_oCurrentInvoice.Packaging;
                    txtPackaging.Text = m_oCurrentInvoice.Packaging.ToString("N");
                }

                // Misc charges follow the packaging pattern: a proportional share capped at the
                // uninvoiced remainder, or the full remainder on the last invoice or without
                // proportional invoicing.
                if (txtMisc.ReadOnly == false && m_oCurrentInvoice.MiscCharges == 0)
                {

                    if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally && !m_bIsLastInvoice)
                    {
                        fMisc = m_oCurrentInvoice.TotalDealerMiscCharges * m_fProportion;
                        if (fMisc + m_oCurrentInvoice.TotalInvoicedMiscCharges > m_oCurrentInvoice.TotalDealerMiscCharges)
                        {
                            fMisc = m_oCurrentInvoice.TotalDealerMiscCharges - m_oCurrentInvoice.TotalInvoicedMiscCharges;
                        }
                    }
                    else
                    {
                        fMisc = m_oCurrentInvoice.TotalDealerMiscCharges - m_oCurrentInvoice.TotalInvoicedMiscCharges;
                    }
                    #region C#11227 Negative Value MISC
                    // Negative misc values are shown as 0.00. fMisc, which also feeds the
                    // overridden tax calculation, becomes zero as well.
                    if (fMisc >= 0)
                    {
                        txtMisc.Text = fMisc.ToString("N"); ;
                    }
                    else
                    {
                        fMisc = 0;
                        txtMisc.Text = "0.00";
                    }
                    #endregion
                }
                else
                {
                    fMisc = m_oCurrentInvoice.MiscCharges;
                    txtMisc.Text = m_oCurrentInvoice.MiscCharges.ToString("N");
                }
            }

            //81158
            #region 80473 - Check For Negative Value
            if (txtCashDeposits.ReadOnly == false)
            {
                Decimal cashDepositsToBeInvoiced = m_oCurrentInvoice.TotalSalesOrderCashDeposits - m_oCurrentInvoice.TotalInvoicedCashDeposits;
                if (cashDepositsToBeInvoiced != 0)
                {
                    txtCashDeposits.Text = cashDepositsToBeInvoiced.ToString("N");
                }
                else
                {
                    txtCashDeposits.Text = "0.00";
                }
            }
            #endregion
            else
            {
                // Saved or locked invoices show the stored cash deposits. The preceding #endregion
                // does not break the if/else pairing.
                txtCashDeposits.Text = m_oCurrentInvoice.CashDeposits.ToString("N"); ;
            }

            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == true)
            {
                //Initialize the 'Freight' and 'Labor' text boxes in the case of customer price invoicing.
                if (txtMisc.ReadOnly == false && m_oCurrentInvoice.FreightCharges == 0)
                {
                    double fFreightCharges = m_oCurrentInvoice.TotalSalesOrderFreightCharges - m_oCurrentInvoice.TotalInvoicedFreightCharges;
                    #region C#11227 Negative Value Freight
                    if (fFreightCharges >= 0)
                    {
                        txtFreightDealerSystem.Text = fFreightCharges.ToString("N"); ;
                    }
                    else
                    {
                        txtFreightDealerSystem.Text = "0.00";
                    }
                    #endregion
                }
                else
                {
                    txtFreightDealerSystem.Text = m_oCurrentInvoice.FreightCharges.ToString("N");
                }

                // Labor follows the same remainder-or-stored rule as freight. For example, with an
                // order total of 80 and 100 already invoiced, the remainder of −20 shows as 0.00.
                if (txtMisc.ReadOnly == false && m_oCurrentInvoice.LaborCharges == 0)
                {
                    double fLaborCharges = m_oCurrentInvoice.TotalSalesOrderLaborCharges - m_oCurrentInvoice.TotalInvoicedLaborCharges;
                    #region C#11227 Negative Value Labor
                    if (fLaborCharges >= 0)
                    {
                        txtLaborDealerSystem.Text = fLaborCharges.ToString("N");
                    }
                    else
                    {
                        txtLaborDealerSystem.Text = "0.00";
                    }
                    #endregion
                }
                else
                {
                    txtLaborDealerSystem.Text = m_oCurrentInvoice.LaborCharges.ToString("N");
                }
            }

            //Initialize the Surtax
            if (m_oSchedulerConfig.ShowSurtax)
            {
                txtSurTax.Text = fTotalSurtax.ToString("N");
            }

            //Initialize the installation charges if it is needed.
            if (m_oAppObject.AppConfig.UseLineLevelInstallation)
            {
                // A saved invoice shows its stored installation charges; an unsaved one has them
                // calculated. With line-level installation off, the value stays zero and adds
                // nothing to the grand total.
                fInstallationcharges = m_oCurrentInvoice.HasBeenSaved ?
                    m_oCurrentInvoice.InstallCharges : CalculateInstallationCharges();
                txtInstallationCharges.Text = fInstallationcharges.ToString("N");
            }

            if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                txtRetentionCharges.Text = m_oCurrentInvoice.RetentionCharges.ToString("N");
            }

            // The setup charges shown come from the stored invoiced amount once saved; otherwise
            // they are calculated with the flag false. Earlier, the flag-true call supplied only
            // the taxable part used for taxes.
            double fSetupInBalance = m_oCurrentInvoice.HasBeenSaved ?
                    m_oCurrentInvoice.InvoicedSetupCharges : CalculateSetupChargesTotal(false);
            txtSetupCharges.Text = fSetupInBalance.ToString("N");

            //Recalcualte the taxes if necessary
            //This is a marketing request to be able to change the taxes after the fact to match up to the actual
            //amount of tax charged by the distributor.
            if (txtMisc.ReadOnly == false && m_oSchedulerConfig.UseCustomerPriceForInvoicing == false
                && m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax == false)
            {

                if (m_oCurrentInvoice.TotalDealerTax1IsOverridden)
                {
                    #region fLineItemTaxableTotal,fSetupTaxableTotal Change the order ofvariables in the method category calcualtion is wrong
                    fTax1 = CalculateOverriddenDealerTax1(fLineItemTaxableTotal, fSubTotal, fSetupInBalance,
                        fShippingAndHandling, fPackaging,
                        fMisc, Convert.ToDouble(fDiscount));
                    #endregion
                    txtSalesTax1.Text = fTax1.ToString("N");
                }
                if (m_oCurrentInvoice.TotalDealerTax2IsOverridden)
                {
                    #region fLineItemTaxableTotal,fSetupTaxableTotal Change the order ofvariables in the method category calcualtion is wrong
                    fTax2 = CalculateOverriddenDealerTax2(fLineItemTaxableTotal, fSubTotal, fSetupInBalance,
                        fShippingAndHandling, fPackaging,
                        fMisc, Convert.ToDouble(fDiscount));
                    #endregion
                    txtSalesTax2.Text = fTax2.ToString("N");
                }
            }

            double fGrandTotal =
                Convert.ToDouble(txtSubTotal.Text)
                + Convert.ToDouble(txtSalesTax1.Text)
                + Convert.ToDouble(txtSalesTax2.Text)
                + Convert.ToDouble(txtShippingNHandling.Text)
                + Convert.ToDouble(txtPackaging.Text)
                + Convert.ToDouble(txtMisc.Text)
                + Convert.ToDouble(txtCashDeposits.Text)
                + Convert.ToDouble(txtCredits.Text)
                + Convert.ToDouble(txtSetupCharges.Text)
                + Convert.ToDouble(txtFreightDealerSystem.Text)
                + Convert.ToDouble(txtLaborDealerSystem.Text)
                + Convert.ToDouble(fInstallationcharges);

            // Retention, extra charges and surtax are added only under the same settings that
            // caused them to be filled above.
            if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                fGrandTotal += Convert.ToDouble(txtRetentionCharges.Text);
            }
            if (m_oSchedulerConfig.InvoiceExtraChargesHeader != "")
            {
                fGrandTotal += Convert.ToDouble(txtExtraCharges.Text);
            }
            if (m_oSchedulerConfig.ShowSurtax)
            {
                fGrandTotal += Convert.ToDouble(fTotalSurtax);
            }

            // The discount is subtracted once, after every charge has been added. Insurance is
            // then calculated with that discount and added on top.
            fGrandTotal = fGrandTotal - (double)fDiscount;
            if (m_bUseInsuranceCharges == true)
            {
                double dInsurance = CalculateInsuranceChargesTotal(Convert.ToDouble(fDiscount));
                txtInsurance.Text = dInsurance.ToString("N");
                fGrandTotal += dInsurance;
            }
            //Also - handling for currency invoices...
            if (m_oSchedulerConfig.UseMultipleCurrencies)
            {
                txtTotalDue.Text = fGrandTotal.ToString("N");
                if (!string.IsNullOrEmpty(m_oCurrentInvoice.CurrencyName))
                {
                    lblTotalDue.Text = "Total due: (" + m_oCurrentInvoice.CurrencyName + ")";
                }
                else
                {
                    lblTotalDue.Text = "Total due:";
                }
            }
            else
            {
                txtTotalDue.Text = fGrandTotal.ToString("N");
            }
            //WO# 71569
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == true)
            {
                txtSalesOrderSalesTax1.Text = m_oCurrentInvoice.TotalSalesOrderCustomerTax1.ToString("N");
                txtSalesOrderSalesTax2.Text = m_oCurrentInvoice.TotalSalesOrderCustomerTax2.ToString("N");
                txtSODiscount.Text = m_oCurrentInvoice.TotalCustomerDiscount.ToString("N");
            }
            else
            {
                txtSalesOrderSalesTax1.Text = m_oCurrentInvoice.TotalDealerTax1.ToString("N");
                txtSalesOrderSalesTax2.Text = m_oCurrentInvoice.TotalDealerTax2.ToString("N");
                txtSODiscount.Text = m_oCurrentInvoice.TotalDealerDiscount.ToString("N");
            }

            txtSalesOrderShippingAndHandlingCharges.Text = m_oCurrentInvoice.TotalDealerShippingAndHandling.ToString("N");
            txtSalesOrderPackaging.Text = m_oCurrentInvoice.TotalDealerPackaging.ToString("N");
            txtInvoicedSalesTax1.Text = m_oCurrentInvoice.TotalInvoicedSalesTax1.ToString("N");
            txtInvoicedSalesTax2.Text = m_oCurrentInvoice.TotalInvoicedSalesTax2.ToString("N");
            // The invoiced shipping reference column shows TotalInvoicedFreightCharges, the same
            // property compared against shipping above.
            txtInvoicedShippingAndHandlingCharges.Text = m_oCurrentInvoice.TotalInvoicedFreightCharges.ToString("N");
            txtInvoicedPackaging.Text = m_oCurrentInvoice.TotalInvoicedPackagingCharges.ToString("N");
            txtInvDiscount.Text = m_oCurrentInvoice.TotalInvoicedDiscount.ToString("N");
            txtSOSetupCharges.Text = m_oCurrentInvoice.TotalSetupCharges.ToString("N");
            txtInvSetupCharges.Text = m_oCurrentInvoice.InvoicedSetupCharges.ToString("N");
            if (m_bUseInsuranceCharges == true)
            {
                txtSOInsurance.Text = m_oCurrentInvoice.TotalSalesOrderCustomerInsuranceCharges.ToString("N");
                txtInvInsurance.Text = m_oCurrentInvoice.TotalInvoicedCustomerInsuranceCharges.ToString("N");
            }
            txtSalesOrderMisc.Text = m_oCurrentInvoice.TotalDealerMiscCharges.ToString("N");
            txtInvoicedMisc.Text = m_oCurrentInvoice.TotalInvoicedMiscCharges.ToString("N");
            txtSalesOrderCashDeposits.Text = m_oCurrentInvoice.TotalSalesOrderCashDeposits.ToString("N");
            txtInvoicedCashDeposits.Text = m_oCurrentInvoice.TotalInvoicedCashDeposits.ToString("N");
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == true)
            {
                txtSOFreightDealerSystem.Text = m_oCurrentInvoice.TotalSalesOrderFreightCharges.ToString("N");
                txtInvoicedFreightDealerSystem.Text = m_oCurrentInvoice.TotalInvoicedFreightCharges.ToString("N");
                txtSOLaborDealerSystem.Text = m_oCurrentInvoice.TotalSalesOrderLaborCharges.ToString("N");
                txtInvoicedLaborDealerSystem.Text = m_oCurrentInvoice.TotalInvoicedLaborCharges.ToString("N");
            }
            /* BUG 18135 */
            #region 65388

            if (m_oSchedulerConfig.RestrictDoubleSavingInvoices == false)
            {
                txtMisc.ReadOnly = !m_MPInvoiceEditChargesCredit;
                txtCashDeposits.ReadOnly = !m_MPInvoiceEditChargesCredit; //81158
            }
            #endregion
            if (m_oSchedulerConfig.ShowSurtax)
            {
                txtSOSurtax.Text = m_oCurrentInvoice.TotalSurtax.ToString("N");
                txtInvSurtax.Text = m_oCurrentInvoice.InvoicedSurtax.ToString("N");
            }

            if (m_oAppObject.AppConfig.UseLineLevelInstallation)
            {
                if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                {
                    txtSOInstallationCharges.Text =
                        m_oCurrentInvoice.TotalCustomerSalesOrderInstallationCharges.ToString("N");
                }
                else
                {
                    txtSOInstallationCharges.Text =
                        m_oCurrentInvoice.TotalDealerSalesOrderInstallationCharges.ToString("N");
                }
                txtInvInstallationCharges.Text =
                    m_oCurrentInvoice.TotalInvoicedInstallCharges.ToString("N");

                // The installation and retention boxes are set again with the same values computed
                // above.
                txtInstallationCharges.Text = fInstallationcharges.ToString("N");
            }

            if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                txtRetentionCharges.Text = m_oCurrentInvoice.RetentionCharges.ToString("N");
            }


            // For an unsaved, non-final partial invoice whose total and cash deposits are both
            // negative, the negative total is moved into cash deposits and the total due is shown
            // as zero. For example, with a total of −30 and deposits of −50, deposits become −50 −
            // (−30) = −20. Only the text changes, not fGrandTotal.
            if (m_oCurrentInvoice.HasBeenSaved == false && m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally == true &&
                m_bIsLastInvoice == false && (fGrandTotal < 0) && Convert.ToDouble(txtCashDeposits.Text) < 0)
            {
                //the idea is to get these items in Cash Deposits (money to be billed to the customer
                txtCashDeposits.Text = (Convert.ToDouble(txtCashDeposits.Text) - fGrandTotal).ToString("N");
                txtTotalDue.Text = "0.00";
            }
        }

        /// <summary>
        /// Initializes the button that controls the viewing of any packaging lists. The packaging list is an XML file
        /// that the distributor can create for some printing shops packaging lists for each package.
        /// </summary>
        private void InitializePackagingButton()
        {
            // The button stays hidden unless a packaging list file exists and loads at least one
            // packaging.
            btnPackagingList.Visible = false;
            string sSchedulerDatabasePath = string.Empty;

            // In a terminal session using a shared app folder, the list is read from the
            // configured terminal server database directory. Otherwise it is read from the folder
            // holding this assembly.
            if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
            {
                sSchedulerDatabasePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\PackagingList.xml";
            }
            else
            {
                // Forward slashes are turned into backslashes so LastIndexOf finds the last folder
                // separator. For example, C:/App/Scheduler.dll becomes C:\App, and the file is
                // looked for as C:\App\PackagingList.xml.
                string scheduleLocation = typeof(InvoiceDetails).Assembly.Location.Replace('/', '\\');
                sSchedulerDatabasePath = scheduleLocation.Substring(0, scheduleLocation.LastIndexOf("\\")) + "\\PackagingList.xml";
            }

            if (System.IO.File.Exists(sSchedulerDatabasePath))
            {
                using (StreamReader packagingSerilaziationFile = new StreamReader(sSchedulerDatabasePath))
                {
                    // m_oPackagings is replaced only when the file exists, so a missing file
                    // leaves any earlier collection in place.
                    m_oPackagings = new PackagingCollection();
                    m_oPackagings.LoadSerialization(packagingSerilaziationFile.ReadToEnd());
                }
                if (m_oPackagings.Count > 0)
                {
                    btnPackagingList.Visible = true;
                }
            }
        }
        #endregion

        #region 62868
        #region A#68451, #68618, #68675
        /// <summary>
        /// Edits the current invoiced quantity.
        /// </summary>
        private void EditCurrentInvoicedQuantity()
        {
            // The focused row is edited. Without one, nothing happens.
            ListViewItem lvLineItem = lvLineItems.FocusedItem;
            if (lvLineItem == null) return;

            double fSubTotal;

            LIOrder liOrder = (LIOrder)lvLineItem.Tag;
            double fQuantityAvailableForInvoicing = 0;
            // For normal lines, the quantity still available is the ordered quantity when
            // invoicing can be complete, the line needs no manufacturing, or a service line is
            // invoiceable; otherwise it is the shipped quantity. Invoiced and canceled units are
            // subtracted either way. For example, with 10 ordered, 6 shipped, 2 invoiced and 1
            // canceled, the result is 7 or 3.
            if (!liOrder.IsReturn)
            {
                if (m_oSchedulerConfig.AllowInvoiceComplete || liOrder.ManufacturingNotRequired || m_oDataAccess.ServiceOrderLineInvoiceable(liOrder, m_oCurrentInvoice))
                {
                    // Bug 15006 - Invoicing ISOs requires the invoiced quantites to be equal to the ordered quantities, not shipped.
                    fQuantityAvailableForInvoicing =
                        liOrder.Quantity - liOrder.QuantityInvoiced - liOrder.QuantityCanceled;
                }
                else
                {
                    fQuantityAvailableForInvoicing =
                        liOrder.QuantityShipped - liOrder.QuantityInvoiced - liOrder.QuantityCanceled;
                }
            }
            else if (liOrder.IsReturn && liOrder.HasBeenAffirmed)
            {
                fQuantityAvailableForInvoicing = liOrder.QuantityAffirmed - liOrder.QuantityInvoiced -
                                                 liOrder.QuantityCanceled;
            }
            // Besides lines with units left, a non-return line with a negative ordered quantity
            // that was never invoiced may also be edited, because its available quantity is never
            // positive.
            if (fQuantityAvailableForInvoicing > 0 || (liOrder.IsReturn == false && liOrder.Quantity < 0 && liOrder.QuantityInvoiced == 0))
            {
                formChangeInvoiceQuantity changeQuantity = new formChangeInvoiceQuantity(liOrder);
                changeQuantity.Initialize(m_oDataAccess, m_oSchedulerConfig, m_oAppObject.AppConfig.UseLineLevelInstallation);
                if (changeQuantity.ShowDialog() == DialogResult.OK)
                {
                    LIOrder updatedOrder = changeQuantity.LineItemOrder;
                    // The row is removed and later rebuilt from the updated order, then reinserted
                    // at the same index so its position in the list is kept.
                    int nIndex = lvLineItems.Items.IndexOf(lvLineItem);
                    lvLineItems.Items.RemoveAt(nIndex);
                    string itemOrService = updatedOrder.LineItemMasterNumber.ToString() + "-" + updatedOrder.LineNumber.ToString();
                    string unitPrice = updatedOrder.DealerPrice.ToString("N");
                    #region C#12673 - Invoice total is calculate wrongly for Return Orders With Unbalance Quantity
                    // Return lines show the return price rather than the dealer extended price. In
                    // customer-price mode both are replaced by the customer extended price.
                    // As in the line list, a part of the line shows the extended price of that part.
                    string extPrice = (updatedOrder.Quantity != updatedOrder.CurrentQuantityInvoiced ? updatedOrder.CurrentQuantityInvoiced * updatedOrder.DealerPrice : updatedOrder.DealerExtendedPrice).ToString("N");
                    if (updatedOrder.IsReturn)
                    {
                        //12673
                        extPrice = (updatedOrder.ReturnPrice(false, false)).ToString("N");
                    }
                    #endregion
                    string taxExempt = updatedOrder.DealerTaxExempt ? "Yes" : "No";

                    if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                    {
                        unitPrice = updatedOrder.CustomerPrice.ToString("N");
                        extPrice = (updatedOrder.Quantity != updatedOrder.CurrentQuantityInvoiced ? updatedOrder.CurrentQuantityInvoiced * updatedOrder.CustomerPrice : updatedOrder.CustomerExtendedPrice).ToString("N");
                        taxExempt = updatedOrder.IsCustomerTaxExempt ? "Yes" : "No";
                    }

                    // Columns are added in display order. The retention, installation and extra
                    // charge columns appear only under their settings, so the positions of later
                    // columns depend on them.
                    lvLineItem = new ListViewItem();
                    lvLineItem.Text = updatedOrder.Quantity.ToString();
                    lvLineItem.SubItems.Add(updatedOrder.QuantityShipped.ToString());
                    lvLineItem.SubItems.Add(updatedOrder.QuantityInvoiced.ToString());
                    lvLineItem.SubItems.Add(updatedOrder.QuantityInThisInvoice.ToString());
                    lvLineItem.SubItems.Add(updatedOrder.CurrentQuantityInvoiced.ToString());
                    lvLineItem.SubItems.Add(itemOrService);
                    lvLineItem.SubItems.Add(updatedOrder.Description);
                    lvLineItem.SubItems.Add(unitPrice);
                    lvLineItem.SubItems.Add(extPrice);
                    if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                    {
                        lvLineItem.SubItems.Add(updatedOrder.UnitRetention.ToString("N"));
                    }
                    if (m_oAppObject.AppConfig.UseLineLevelInstallation == true)
                    {
                        lvLineItem.SubItems.Add(updatedOrder.InvoicedInstallCharges.ToString("N"));
                        lvLineItem.SubItems.Add(updatedOrder.InstallChargesInThisInvoice.ToString("N"));
                        lvLineItem.SubItems.Add(updatedOrder.InstallChargesToBeInvoiced.ToString("N"));
                    }
                    lvLineItem.SubItems.Add(taxExempt);
                    if (m_oSchedulerConfig.InvoiceExtraChargesHeader != string.Empty)
                    {
                        lvLineItem.SubItems.Add(updatedOrder.ExtraCharges.ToString("N"));
                    }
                    /*#89641 Start:If the invoice is not saved, some values of the current invoice would be wrongly shown in the user
                     interface.*/
                    if (!m_oCurrentInvoice.HasBeenSaved)
                    {
                        // For an unsaved invoice, the proportional values are refreshed before the
                        // subtotal and taxes are recalculated.
                        InitializeProportionalCalculation();
                    }
                    double fSetupTaxableTotal = 0;
                    // Here the out parameter of CalculateSubTotal is stored in fSetupTaxableTotal.
                    // That value is passed as the first argument to the overridden tax
                    // calculations below.
                    fSubTotal = CalculateSubTotal(true, out fSetupTaxableTotal);
                    double fSetupTotal = CalculateSetupChargesTotal(true);
                    double fTax1 = 0;
                    double fTax2 = 0;


                    double fLineItemTaxableSubtotal = CalculateSubTotal(false);
                    #region Cr 19414: When editing the invoiced quaitity in InvoiceDetails form, sub total/tax siplay wrongly
                    // The discount is taken from txtDiscount, so it reflects any discount the user
                    // has already typed.
                    CalculateLineItemTaxes(fLineItemTaxableSubtotal, fSetupTotal, Convert.ToDouble(txtDiscount.Text), out fTax1, out fTax2);
                    #endregion
                    // In customer-price mode, freight and labor are recalculated because they
                    // depend on the invoiced quantities.
                    if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == true)
                    {
                        txtFreightDealerSystem.Text = CalculateFreightCharges(false).ToString("N");
                        txtLaborDealerSystem.Text = CalculateLaborCharges(false).ToString("N");
                    }
                    #region 78613
                    // Overridden dealer taxes replace the line item taxes and are computed from
                    // the charges shown in the text boxes, which must hold numbers.
                    if (m_oSchedulerConfig.UseCustomerPriceForInvoicing == false && m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax == false)
                    {
                        if (m_oCurrentInvoice.TotalDealerTax1IsOverridden == true)
                        {
                            fTax1 = CalculateOverriddenDealerTax1(fSetupTaxableTotal,
                                fSubTotal, Convert.ToDouble(txtSetupCharges.Text), Convert.ToDouble(txtShippingNHandling.Text),
                                Convert.ToDouble(txtPackaging.Text), Convert.ToDouble(txtMisc.Text),
                                Convert.ToDouble(txtDiscount.Text));
                        }
                        if (m_oCurrentInvoice.TotalDealerTax2IsOverridden == true)
                        {
                            fTax2 = CalculateOverriddenDealerTax2(fSetupTaxableTotal,
                                fSubTotal, Convert.ToDouble(txtSetupCharges.Text), Convert.ToDouble(txtShippingNHandling.Text),
                                Convert.ToDouble(txtPackaging.Text), Convert.ToDouble(txtMisc.Text),
                                Convert.ToDouble(txtDiscount.Text));
                        }
                    }
                    #endregion
                    /*#89641 End:Recalculate sub total and taxes,customer/dealer freight and labor charges,dealer taxes if they are overriden.*/

                    #region Update sub total and taxes fields to match fixed calculate algorithms

                    txtSubTotal.Text = Decimal.Round((Decimal)fSubTotal, 2, MidpointRounding.AwayFromZero).ToString();
                    #region 78613
                    txtSalesTax1.Text = fTax1.ToString("N");
                    txtSalesTax2.Text = fTax2.ToString("N");
                    #endregion
                    #region SurTax
                    // Surtax is recomputed and written here without checking ShowSurtax.
                    Decimal fSurTax = CalculateSurTax(Convert.ToDecimal(fLineItemTaxableSubtotal), Convert.ToDecimal(fSetupTotal),
                        Convert.ToDecimal(txtDiscount.Text));
                    txtSurTax.Text = fSurTax.ToString("N");

                    #endregion
                    if (m_oAppObject.AppConfig.UseLineLevelInstallation)
                    {
                        txtInstallationCharges.Text = CalculateInstallationCharges().ToString("N");
                    }
                    #endregion
                    #region 65388
                    // The tag is replaced with the updated order, so later edits and calculations
                    // read the new quantities from the row.
                    lvLineItem.Tag = updatedOrder;
                    #endregion

                    // Return lines with individually adjusted unit prices are highlighted, and the
                    // tooltip says the unit price shown is the unadjusted one.
                    if (updatedOrder.HasAdjustedReturnUnits)
                    {
                        lvLineItem.BackColor = Color.Yellow;
                        lvLineItem.ToolTipText = "This return line item has units with individually adjusted prices. The unit price shown is the original unadjusted price of the line item.";
                    }

                    lvLineItems.Items.Insert(nIndex, lvLineItem);
                    double fExtraCharges = 0;
                    if (m_oSchedulerConfig.InvoiceExtraChargesHeader != "")
                    {
                        // Extra charges count only lines invoiced in this invoice. The per-unit
                        // charge is rounded to cents before multiplying, as the line list does,
                        // so 3 units at 2.60 add 7.80.
                        foreach (LIOrder item in (ArrayList)m_oCurrentInvoice.LineItems)
                        {
                            if (item.CurrentQuantityInvoiced > 0)
                            {
                                fExtraCharges += item.CurrentQuantityInvoiced * Math.Round(Convert.ToDouble(item.ExtraCharges), 2);
                            }
                        }
                        txtExtraCharges.Text = fExtraCharges.ToString("N");
                    }
                    // The grand total is recomputed only after all the text boxes above have been
                    // updated, since it reads their values.
                    RecalculateGrandTotal();

                }
                // The dialog is disposed whether or not the user confirmed, but only when it was
                // shown.
                changeQuantity.Dispose();
                changeQuantity = null;
            }
        }
        #endregion

        /// <summary>
        /// Edits the credit memo in invoice.
        /// </summary>
        private void EditCreditMemoInInvoice()
        {
            formCreditMemo creditMemo = new formCreditMemo(m_oCurrentInvoice);
            // The credit memo form gets the subtotal plus both taxes as currently displayed.
            creditMemo.TempTotal = Convert.ToDouble(txtSubTotal.Text) + Convert.ToDouble(txtSalesTax1.Text) + Convert.ToDouble(txtSalesTax2.Text);
            creditMemo.Initialize(m_oDataAccess, m_oSchedulerConfig);
            if (creditMemo.ShowDialog(this) == DialogResult.OK)
            {
                // Credit memo rows are removed from the end backwards, so each removal does not
                // shift the rows not yet visited. GetType is compared exactly, so only rows tagged
                // with a CreditMemoItem itself are removed. Every row must have a tag.
                for (int nIndex = lvLineItems.Items.Count - 1; nIndex >= 0; nIndex--)
                {
                    ListViewItem liItem = lvLineItems.Items[nIndex];
                    if (liItem.Tag.GetType() == typeof(CreditMemoItem))
                    {
                        lvLineItems.Items.Remove(liItem);
                    }
                }

                double fTax1 = 0;
                double fTax2 = 0;
                double fShippingAndHandling = 0;
                double fPackaging = 0;
                double fMisc = 0;
                double fCashDeposits = 0;
                double fFreightDealerSystem = 0;
                double fLaborDealerSystem = 0;
                double fDiscount = 0;
                double fextracharges = 0;
                // The values come from the text boxes, and blank boxes count as zero. Shipping,
                // packaging and misc are read only in dealer-price mode; freight and labor only in
                // customer-price mode.
                if (txtExtraCharges.Visible && txtExtraCharges.Text != "")
                {
                    fextracharges = Convert.ToDouble(txtExtraCharges.Text);
                }
                if (txtSalesTax1.Text != "")
                {
                    fTax1 = Convert.ToDouble(txtSalesTax1.Text);
                }
                if (txtSalesTax2.Text != "")
                {
                    fTax2 = Convert.ToDouble(txtSalesTax2.Text);
                }

                if (!m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                {
                    if (txtShippingNHandling.Text != "")
                    {
                        fShippingAndHandling = Convert.ToDouble(txtShippingNHandling.Text);
                    }
                    if (txtPackaging.Text != "")
                    {
                        fPackaging = Convert.ToDouble(txtPackaging.Text);
                    }
                    if (txtMisc.Text != "")
                    {
                        fMisc = Convert.ToDouble(txtMisc.Text);
                    }
                }
                if (txtCashDeposits.Text != "")
                {
                    fCashDeposits = Convert.ToDouble(txtCashDeposits.Text);
                }

                // The credits and subtotal are recomputed and written back to the invoice before
                // the grand total that uses them is calculated.
                m_oCurrentInvoice.Credits = CalculateCreditMemo();
                txtCredits.Text = m_oCurrentInvoice.Credits.ToString("N");

                m_oCurrentInvoice.SubTotal = CalculateSubTotal(true);
                txtSubTotal.Text = Decimal.Round((Decimal)m_oCurrentInvoice.SubTotal, 2, MidpointRounding.AwayFromZero).ToString();
                double fSetupCharges = 0;
                // Setup charges are parsed without a blank check, so the box must already hold a
                // number.
                fSetupCharges = Convert.ToDouble(txtSetupCharges.Text);

                if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
                {
                    if (txtFreightDealerSystem.Text.Trim() != "")
                    {
                        fFreightDealerSystem = Convert.ToDouble(txtFreightDealerSystem.Text);
                    }
                    if (txtLaborDealerSystem.Text.Trim() != "")
                    {
                        fLaborDealerSystem = Convert.ToDouble(txtLaborDealerSystem.Text);
                    }
                }
                double fSurtax = 0;
                if (m_oSchedulerConfig.ShowSurtax)
                {
                    // TryParse leaves the surtax at zero when the text cannot be parsed.
                    double.TryParse(txtSurTax.Text, out fSurtax);
                }

                //Get the insurance charges
                double fInsuranceCharges = 0;
                if (m_bUseInsuranceCharges == true)
                {
                    if (txtInsurance.Text.Trim() != string.Empty)
                    {
                        fInsuranceCharges = Convert.ToDouble(txtInsurance.Text.Trim());
                    }
                }

                if (txtDiscount.Text.Trim() != "")
                {
                    fDiscount = Convert.ToDouble(txtDiscount.Text);
                }

                // The grand total is stored on the invoice as well as shown. Installation charges
                // are recalculated here rather than read from their text box.
                m_oCurrentInvoice.GrandTotal =
                    CalculateGrandTotal(m_oCurrentInvoice.SubTotal,
                        m_oCurrentInvoice.Credits, fTax1, fTax2, fShippingAndHandling,
                        fPackaging, fextracharges, fMisc, fCashDeposits, fSetupCharges,
                        fFreightDealerSystem, fLaborDealerSystem, CalculateInstallationCharges(),
                        fSurtax, fInsuranceCharges, fDiscount);

                txtTotalDue.Text = m_oCurrentInvoice.GrandTotal.ToString("N");
            }
            // The credit memo dialog is disposed on both OK and cancel.
            creditMemo.Dispose();
            creditMemo = null;
        }
        #endregion
    }
}
