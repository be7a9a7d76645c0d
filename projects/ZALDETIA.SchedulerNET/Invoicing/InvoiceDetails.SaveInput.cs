/*
 * Moves invoice data between the InvoiceDetails control's inputs and the current Invoice held in
 * m_oCurrentInvoice. LoadInput takes an invoice and recomputes each line's extended prices. It
 * derives the display tax rates from the line items, the setup charges or the invoice's own
 * values. It then fills the address labels, the sales row and the line item list, works out the
 * invoiced proportion for unsaved invoices, and sets button states from the saved state and
 * permission flags. SaveInput goes the other way: it parses each text box in turn into the
 * invoice, rounds each value to cents, and stops at the first field that fails, showing a message.
 * InitializeProportionalCalculation reads the CurrentQuantityInvoiced values that
 * InitializeLineItemsListView sets, so the list has to be built first.
 */
using System;
using System.Collections;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Invoicing;
using TormeVex.Quotation;
using ApplicationObject = ZALDETIA.ApplicationObject.clsApplicationObject;

namespace ZALDETIA.SchedulerNET.Invoicing
{
  public partial class InvoiceDetails : System.Windows.Forms.UserControl
  {
    #region Initialization

    /// <summary>
    /// Copies the on-screen values back into m_oCurrentInvoice and returns true only when every
    /// field that applies parses; the first field that fails shows a message and returns false.
    /// Each field is written as soon as it passes, so on a false result the invoice already holds
    /// new values for all fields checked before the failing one. Which fields are read depends on
    /// UseCustomerPriceForInvoicing, ShowSurtax, the extra charges header and whether txtExtraData
    /// is visible.
    /// </summary>
    public bool SaveInput()
    {
      m_oCurrentInvoice.InvoiceDate = dtpInvoiceDate.Value;

      // fValue and decValue are shared by every parse below, and each TryParse overwrites them, so
      // no value carries over from one field to the next.
      double fValue = 0;

      decimal decValue = new decimal();

      // double.TryParse uses the current culture and allows thousands separators and exponents, so
      // 1,234.50 passes while $12 fails. Rounding goes through decimal, whose Round defaults to
      // half-to-even: 2.345 becomes 2.34 and 2.355 becomes 2.36. A parsed value beyond decimal's
      // range, such as 1e30, makes the cast throw instead of reaching the message.
      if (double.TryParse(txtSubTotal.Text, out fValue))
      {
        m_oCurrentInvoice.SubTotal = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Sub Total field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      if (double.TryParse(txtSalesTax1.Text, out fValue))
      {
        m_oCurrentInvoice.Tax1 = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Tax 1 field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      if (double.TryParse(txtSalesTax2.Text, out fValue))
      {
        m_oCurrentInvoice.Tax2 = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Tax 2 field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      if (double.TryParse(txtDiscount.Text, out fValue))
      {
        // Discount is stored as decimal, so unlike the fields above, the rounded value is not cast
        // back to double.
        m_oCurrentInvoice.Discount = decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Discount field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return false;
      }

      // Shipping and handling, packaging and misc charges are read only outside customer pricing
      // mode. In that mode they are zeroed at the end of this method, and freight and labor are
      // read instead.
      if (!m_oSchedulerConfig.UseCustomerPriceForInvoicing)
      {
        if (double.TryParse(txtShippingNHandling.Text, out fValue))
        {
          m_oCurrentInvoice.ShippingAndHandlingCharges = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Shipping & handling field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }

        if (double.TryParse(txtPackaging.Text, out fValue))
        {
          m_oCurrentInvoice.Packaging = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Packaging field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }

        if (double.TryParse(txtMisc.Text, out fValue))
        {
          m_oCurrentInvoice.MiscCharges = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Misc charges field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }
      }
      
      // Cash deposits are parsed directly as decimal. When DisallowAddingToCashDeposits is set,
      // they are bounded by what remains uninvoiced on the order.
      if (decimal.TryParse(txtCashDeposits.Text, out decValue))
      {
        decimal decEnteredValue = decimal.Round(decValue, 2);
        // The ceiling is the order's deposits not yet invoiced, plus what this invoice already
        // carries. Example: order deposits 500, already invoiced 300 and this invoice 100 give a
        // ceiling of 300.
        decimal maxAdjustedCashDeposit = (m_oCurrentInvoice.TotalSalesOrderCashDeposits -
            m_oCurrentInvoice.TotalInvoicedCashDeposits) + m_oCurrentInvoice.CashDeposits;

        if (m_oSchedulerConfig.DisallowAddingToCashDeposits)
        {
          var singularCashDeposit = m_clsAppObject.AppConfig.CashDepositsDisplayNamePlural;

          // With a positive ceiling the entry must lie between 0 and the ceiling. With the 300
          // ceiling, 300 and 0 pass while 301 and -1 are rejected.
          if (maxAdjustedCashDeposit > 0)
          {
            if ((decEnteredValue > maxAdjustedCashDeposit) || (decEnteredValue < 0))
            {
              ZALDETIABox.Show("The value in the " + singularCashDeposit + " field cannot be less than " +
                  "the uninvoiced " + singularCashDeposit + " on the quote, or greater than 0.", "Error", 
                  MessageBoxButtons.OK);
              // On rejection the box is reset to the invoice's existing deposit, or to the ceiling
              // when that deposit is zero, so the box shows a value that would be accepted before
              // the user tries again.
              if (m_oCurrentInvoice.CashDeposits != 0)
              {
                this.txtCashDeposits.Text = m_oCurrentInvoice.CashDeposits.ToString("N");
              }
              else
              {
                this.txtCashDeposits.Text = maxAdjustedCashDeposit.ToString("N");
              }
              return (false);
            }
            else
            {
              m_oCurrentInvoice.CashDeposits = decEnteredValue;
            }
          }
          else
          {
            // With a ceiling of zero or below, the entry may not go under it: with a ceiling of
            // -50, -80 is rejected while -20 and 0 pass.
            if (decEnteredValue < maxAdjustedCashDeposit)
            {
              ZALDETIABox.Show("The value in the " + singularCashDeposit + " field cannot be more than " +
                  "the uninvoiced " + singularCashDeposit + " on the quote.", "Error", MessageBoxButtons.OK);
              if (m_oCurrentInvoice.CashDeposits != 0)
              {
                this.txtCashDeposits.Text = m_oCurrentInvoice.CashDeposits.ToString("N");
              }
              else if (maxAdjustedCashDeposit <= 0)
              {
                this.txtCashDeposits.Text = maxAdjustedCashDeposit.ToString("N");
              }
              else
              {
                this.txtCashDeposits.Text = "0.00";
              }
              return (false);
            }
            else
            {
              m_oCurrentInvoice.CashDeposits = decEnteredValue;
            }
          }
        }
        else
        {
          // Without the restriction, any parsed amount is accepted as entered, whether negative or
          // larger than the order's deposits.
          m_oCurrentInvoice.CashDeposits = decEnteredValue;
        }
      }
      else
      {
        ZALDETIABox.Show("Cash deposits field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      if (double.TryParse(txtCredits.Text, out fValue))
      {
        m_oCurrentInvoice.Credits = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Credits field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      // Surtax is read only when the surtax field is shown, and like cash deposits it is parsed
      // directly as decimal.
      if (m_oSchedulerConfig.ShowSurtax)
      {
        if (decimal.TryParse(txtSurTax.Text, out decValue))
        {
          m_oCurrentInvoice.Surtax = decimal.Round(decValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Surtax field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }
      }

      // The grand total is taken from whatever the total due box shows; it is not recomputed here
      // from the fields above.
      if (double.TryParse(txtTotalDue.Text, out fValue))
      {
        m_oCurrentInvoice.GrandTotal = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Grand Total field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      // Printed and memo need no validation and are copied as they are.
      m_oCurrentInvoice.Printed = chbPrinted.Checked;
      m_oCurrentInvoice.Memo = (txbMemo.Text);

      if (double.TryParse(txtSetupCharges.Text, out fValue))
      {
        m_oCurrentInvoice.SetupChargesInThisInvoice = (double)decimal.Round((decimal)fValue, 2);
      }
      else
      {
        ZALDETIABox.Show("Setup Charges field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
        return (false);
      }

      // Extra data is saved only when its box is visible, so a hidden box leaves the invoice's
      // ExtraData unchanged.
      if (txtExtraData.Visible)
      {
        m_oCurrentInvoice.ExtraData = txtExtraData.Text;
      }
      // An empty extra charges header turns the extra charges field off, and the invoice's
      // ExtraCharges then keeps its previous value.
      if (m_oSchedulerConfig.InvoiceExtraChargesHeader != "")
      {
        if (double.TryParse(txtExtraCharges.Text, out fValue))
        {
          m_oCurrentInvoice.ExtraCharges = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Extra charges field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }
      }
      // Customer pricing mode reads freight and labor from the dealer system boxes in place of the
      // three charges skipped earlier.
      if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
      {
        if (double.TryParse(txtFreightDealerSystem.Text, out fValue))
        {
          m_oCurrentInvoice.FreightCharges = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Freight charges field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }

        if (double.TryParse(txtLaborDealerSystem.Text, out fValue))
        {
          m_oCurrentInvoice.LaborCharges = (double)decimal.Round((decimal)fValue, 2);
        }
        else
        {
          ZALDETIABox.Show("Labor charges field should be a valid dollar amount", "Error", MessageBoxButtons.OK);
          return (false);
        }

        // These fields are hidden in customer pricing mode, so we're forcing correct values
        m_oCurrentInvoice.ShippingAndHandlingCharges = 0;
        m_oCurrentInvoice.MiscCharges = 0;
        m_oCurrentInvoice.Packaging = 0;
      }

      // Reaching this point means every field that applies has passed.
      return true;
    }

    /// <summary>
    /// Makes invoice the current one and fills the whole control from it. A null invoice while one
    /// is already loaded is ignored, leaving the current invoice and the screen as they are. The
    /// steps run in this order: passes over the line items and setup charges derive the tax rates,
    /// labels and tooltips show them, the Initialize methods fill the rest, and button states
    /// follow from HasBeenSaved and the permission flags.
    /// </summary>
    private void LoadInput(Invoice invoice)
    {
      if (invoice == null && m_oCurrentInvoice != null)
        return;

      m_oCurrentInvoice = invoice;

      double fTotalTax1OnLineItems = 0;
      double fTotalTax2OnLineItems = 0;
      bool isFirstAdded = true;


      #region Line Items Calculations
      // Extended prices are recomputed as unit price times quantity on every load, and unit
      // retention is rounded to cents, before anything is displayed. The same pass collapses each
      // tax to a single rate, or to NegativeInfinity once two items disagree. NegativeInfinity
      // never equals a later rate, so once set the marker stays.
      foreach (LIOrder lineitem in m_oCurrentInvoice.LineItems)
      {
        lineitem.DealerExtendedPrice = lineitem.DealerPrice * lineitem.Quantity;
        lineitem.CustomerExtendedPrice = lineitem.CustomerPrice * lineitem.Quantity;
        lineitem.UnitRetention = (double)decimal.Round((decimal)lineitem.UnitRetention, 2);

        if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
        {
          // Each tax adopts a rate only from the first line item; isFirstAdded is cleared after
          // each item, so a first rate of 0 is kept: Tax2 values 0, 5, 5 end at "varies".
          if (fTotalTax1OnLineItems == 0 && isFirstAdded)
          {
            fTotalTax1OnLineItems = lineitem.Tax1;
          }
          else
          {
            if (fTotalTax1OnLineItems != lineitem.Tax1)
            {
              fTotalTax1OnLineItems = double.NegativeInfinity;
            }
          }

          if (fTotalTax2OnLineItems == 0 && isFirstAdded)
          {
            fTotalTax2OnLineItems = lineitem.Tax2;
          }
          else
          {
            if (fTotalTax2OnLineItems != lineitem.Tax2)
            {
              fTotalTax2OnLineItems = double.NegativeInfinity;
            }
          }
        }
        else
        {
          if (fTotalTax1OnLineItems == 0 && isFirstAdded)
          {
            // Outside customer pricing, the dealer taxes Tax3 and Tax4 are compared instead of
            // Tax1 and Tax2.
            fTotalTax1OnLineItems = lineitem.Tax3;
          }
          else
          {
            if (fTotalTax1OnLineItems != lineitem.Tax3)
            {
              fTotalTax1OnLineItems = double.NegativeInfinity;
            }
          }

          if (fTotalTax2OnLineItems == 0 && isFirstAdded)
          {
            fTotalTax2OnLineItems = lineitem.Tax4;
          }
          else
          {
            if (fTotalTax2OnLineItems != lineitem.Tax4)
            {
              fTotalTax2OnLineItems = double.NegativeInfinity;
            }
          }
        }
        isFirstAdded = false;
      }
      #endregion

      #region Setup Charges Calculations
      // Setup charge dealer prices are rounded to cents, and each charge's Tax3 and Tax4 fold into
      // the same running rates. Here any running rate of 0 adopts the charge's rate, with no
      // first-item check: line items all at 0 followed by a setup charge at 6 end at 6, not
      // varies. Setup charges use Tax3 and Tax4 even in customer pricing mode.
      foreach (SetupCharge sc in m_oCurrentInvoice.SetupCharges)
      {
        sc.DealerPrice = (double)decimal.Round((decimal)sc.DealerPrice, 2);
        if (fTotalTax1OnLineItems == 0)
        {
          fTotalTax1OnLineItems = sc.Tax3;
        }
        else
        {
          if (fTotalTax1OnLineItems != sc.Tax3)
          {
            fTotalTax1OnLineItems = double.NegativeInfinity;
          }
        }

        if (fTotalTax2OnLineItems == 0)
        {
          fTotalTax2OnLineItems = sc.Tax4;
        }
        else
        {
          if (fTotalTax2OnLineItems != sc.Tax4)
          {
            fTotalTax2OnLineItems = double.NegativeInfinity;
          }
        }
      }
      #endregion

      #region Tax Rate Calculations
      // Calculate the tax rates for the quote based on what is configured:
      if (m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax)
      {
        // In line item tax mode the display rates are the collapsed rates. The quote or client
        // rates fall back to the invoice's Tax1 and Tax2 when the items vary.
        m_fSalesTax1Rate = fTotalTax1OnLineItems;
        m_fSalesTax2Rate = fTotalTax2OnLineItems;

        _quoteOrClientTaxRate1 = fTotalTax1OnLineItems == double.NegativeInfinity ? m_oCurrentInvoice.Tax1 : fTotalTax1OnLineItems;
        _quoteOrClientTaxRate2 = fTotalTax2OnLineItems == double.NegativeInfinity ? m_oCurrentInvoice.Tax2 : fTotalTax2OnLineItems;
      }
      else if(m_oCurrentInvoice.HasBeenSaved)
      {
        // For a saved invoice, the rate is derived from the stored amounts as a percentage of the
        // subtotal: Tax1 of 8.25 on a subtotal of 100 gives 8.25. With a zero subtotal this double
        // division gives infinity or NaN rather than throwing.
        m_fSalesTax1Rate = (m_oCurrentInvoice.Tax1 / m_oCurrentInvoice.SubTotal) * 100;
        m_fSalesTax2Rate = (m_oCurrentInvoice.Tax2 / m_oCurrentInvoice.SubTotal) * 100;
        _quoteOrClientTaxRate1 = m_fSalesTax1Rate;
        _quoteOrClientTaxRate2 = m_fSalesTax2Rate;
      }
      else
      {
        // For an unsaved invoice outside line item mode, Tax1 and Tax2 are used as the rates as
        // they stand.
        m_fSalesTax1Rate = m_oCurrentInvoice.Tax1;
        m_fSalesTax2Rate = m_oCurrentInvoice.Tax2;
        _quoteOrClientTaxRate1 = m_oCurrentInvoice.Tax1;
        _quoteOrClientTaxRate2 = m_oCurrentInvoice.Tax2;
      }
      #endregion

      #region Surtax Rate
      // The rates are shown to two decimals with the N format, for example (8.25%); the VARIES and
      // OVERRIDDEN checks below overwrite these texts where they apply.
      lblSalesTax1.Text = "(" + m_fSalesTax1Rate.ToString("N") + "%)";
      lblSalesTax2.Text = "(" + m_fSalesTax2Rate.ToString("N") + "%)";
      lblExistingSalesTax1Value.Text = "(" + m_fSalesTax1Rate.ToString("N") + "%)";
      lblExistingSalesTax2Value.Text = "(" + m_fSalesTax2Rate.ToString("N") + "%)";

      // The surtax labels get the invoice's surtax rate, and their tooltips add the surtax limit,
      // only when surtax is shown.
      if (m_oSchedulerConfig.ShowSurtax)
      {
        string sSurtaxRate = "(" + m_oCurrentInvoice.SurtaxRate.ToString("N") + "%)";
        lblSurtaxRate.Text = sSurtaxRate;
        lblExistingSurtaxRate.Text = sSurtaxRate;
        ttToolTip.SetToolTip(lblSurtaxRate, "Rate: " + sSurtaxRate + " Limit: $" + m_oCurrentInvoice.SurtaxLimit.ToString("N"));
        ttToolTip.SetToolTip(lblExistingSurtaxRate, "Rate: " + sSurtaxRate + " Limit: $" + m_oCurrentInvoice.SurtaxLimit.ToString("N"));
      }

      // The sales tax tooltips are cleared on every load so that a note set for a previous invoice
      // does not remain; the checks below set them again where needed.
      ttToolTip.SetToolTip(lblSalesTax1, string.Empty);
      ttToolTip.SetToolTip(lblSalesTax2, string.Empty);
      ttToolTip.SetToolTip(lblExistingSalesTax1Value, string.Empty);
      ttToolTip.SetToolTip(lblExistingSalesTax2Value, string.Empty);
      #endregion

      if (m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax)
      {
        // The NegativeInfinity left by the collapsing passes is what marks a varying rate; in this
        // branch only lblSalesTax1 and lblSalesTax2 get the explanatory tooltip.
        if (double.IsInfinity(m_fSalesTax1Rate))
        {
          lblSalesTax1.Text = "(VARIES)";
          lblExistingSalesTax1Value.Text = "(VARIES)";
          ttToolTip.SetToolTip(lblSalesTax1, "System configured to use line item taxes, but line items do not all have the same rate.");
        }
        if (double.IsInfinity(m_fSalesTax2Rate))
        {
          lblSalesTax2.Text = "(VARIES)";
          lblExistingSalesTax2Value.Text = "(VARIES)";
          ttToolTip.SetToolTip(lblSalesTax2, "System configured to use line item taxes, but line items do not all have the same rate.");
        }
      }
      else 
      {
        // Outside line item mode, the overridden flags on the invoice replace the rate text with
        // OVERRIDDEN.
        if (m_oCurrentInvoice.TotalDealerTax1IsOverridden)
        {
          lblSalesTax1.Text = "(OVERRIDDEN)";
          lblExistingSalesTax1Value.Text = "(OVERRIDDEN)";
          ttToolTip.SetToolTip(lblSalesTax1, "Dealer Tax 1 is overridden on quote. Invoice calculation includes proportion of overridden amount.");
          ttToolTip.SetToolTip(lblExistingSalesTax1Value, "Dealer Tax 1 is overridden on quote. Invoice calculation includes proportion of overridden amount.");
        }
        if (m_oCurrentInvoice.TotalDealerTax2IsOverridden)
        {
          lblSalesTax2.Text = "(OVERRIDDEN)";
          lblExistingSalesTax2Value.Text = "(OVERRIDDEN)";
          ttToolTip.SetToolTip(lblSalesTax2, "Dealer Tax 2 is overridden on quote. Invoice calculation includes proportion of overridden amount.");
          ttToolTip.SetToolTip(lblExistingSalesTax2Value, "Dealer Tax 2 is overridden on quote. Invoice calculation includes proportion of overridden amount.");
        }
      }

      // InitializeLineItemsListView sets each line's CurrentQuantityInvoiced, which
      // InitializeProportionalCalculation then reads, so the list must be built first. The
      // proportion is recalculated only for unsaved invoices, and InitializeTotals runs after it.
      InitializeCommonInfo();
      InitializeSalesInfo();
      InitializeLineItemsListView();

      if (!m_oCurrentInvoice.HasBeenSaved)
        InitializeProportionalCalculation();

      InitializeTotals();
      InitializePackagingButton();

      chbPrinted.Checked = m_oCurrentInvoice.Printed;
      // The apply credit button is shown and enabled only when the invoice's StatusCreditMemos
      // flag is set.
      btnApplyCredit.Visible = m_oCurrentInvoice.StatusCreditMemos;
      btnApplyCredit.Enabled = btnApplyCredit.Visible;
      btnSetupCharges.Visible = true;
      btnInsurance.Visible = true;

      // A null memo is shown as an empty box.
      if(m_oCurrentInvoice.Memo != null)
        txbMemo.Text = m_oCurrentInvoice.Memo;
      else
        txbMemo.Text = "";

      if (txtExtraData.Visible)
      {
        txtExtraData.Text = m_oCurrentInvoice.ExtraData;
      }
      // With RestrictDoubleSavingInvoices set, save and next are disabled once the invoice has
      // been saved; otherwise only the create permission decides. Print and fax always need a
      // saved invoice plus their own permission.
      if (m_oSchedulerConfig.RestrictDoubleSavingInvoices)
      {
        btnSave.Enabled = (!m_oCurrentInvoice.HasBeenSaved && m_bMPInvoiceCreate);
        btnNextNewInvoice.Enabled = (!m_oCurrentInvoice.HasBeenSaved && m_bMPInvoiceCreate);
      }
      else
      {
        btnSave.Enabled = m_bMPInvoiceCreate;
        btnNextNewInvoice.Enabled = m_bMPInvoiceCreate;
      }
      btnPrint.Enabled = (m_oCurrentInvoice.HasBeenSaved && m_bMPInvoicePrint);
      btnFax.Enabled = (m_oCurrentInvoice.HasBeenSaved && m_bMPInvoiceFax);
      btnPrintNow.Enabled = (m_oCurrentInvoice.HasBeenSaved && m_bMPInvoicePrint);
      btnFaxNow.Enabled = (m_oCurrentInvoice.HasBeenSaved && m_bMPInvoiceFax);
    }

    /// <summary>
    /// Sets m_fProportion to the share of the order's line value billed by this invoice, and
    /// m_bIsLastInvoice to whether this invoice completes every line. Example: line A at price 10,
    /// quantity 4, billing 2 now, and line B at price 5, quantity 2, billing 2 now, give 30 / 50 =
    /// 0.6; line A is not complete, so m_bIsLastInvoice ends false. UseCustomerPriceForInvoicing
    /// picks customer or dealer prices.
    /// </summary>
    private void InitializeProportionalCalculation()
    {
      try
      {
        // These defaults cover a null or empty line list: the proportion stays 1 and the invoice
        // counts as the last one.
        m_bIsLastInvoice = true;
        m_fProportion = 1;
        if (m_oCurrentInvoice.LineItems == null || 
            ((ArrayList)m_oCurrentInvoice.LineItems).Count == 0)
          return;
        double orderAmountAllLineItems = 0;
        double invoiceAmountLineItems = 0;
        foreach (LIOrder lioOrder in m_oCurrentInvoice.LineItems)
        {
          if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
          {
            invoiceAmountLineItems += lioOrder.CustomerPrice * lioOrder.CurrentQuantityInvoiced;
            orderAmountAllLineItems += lioOrder.CustomerPrice * lioOrder.Quantity;
          }
          else
          {
            invoiceAmountLineItems += lioOrder.DealerPrice * lioOrder.CurrentQuantityInvoiced;
            orderAmountAllLineItems += lioOrder.DealerPrice * lioOrder.Quantity;
          }
          if (m_bIsLastInvoice)
          {
            // Magnitudes are compared so that return lines with negative quantities are judged the
            // same way. A single line short, such as quantity 10 with 6 invoiced and 3 now, clears
            // the flag for the whole invoice.
            if (Math.Abs(lioOrder.Quantity) != Math.Abs(lioOrder.QuantityInvoiced) + Math.Abs(lioOrder.CurrentQuantityInvoiced))
              m_bIsLastInvoice = false;
          }
        }
        // Double division does not throw here. A zero order amount gives NaN when nothing is
        // invoiced, which is turned into 0 below, or infinity otherwise.
        m_fProportion = invoiceAmountLineItems / orderAmountAllLineItems;
      }
      catch
      {
        // Any exception, such as LineItems not being an ArrayList, resets the proportion to 1,
        // while m_bIsLastInvoice keeps whatever value it had reached.
        m_fProportion = 1;
      }

      if (double.IsNaN(m_fProportion))
        m_fProportion = 0;
    }

    /// <summary>
    /// Fills the date and the bill-to and ship-to labels. A saved invoice shows its stored date
    /// with the picker disabled; an unsaved one takes m_dtNewDate and stays editable. The fourth
    /// address line joins the parts as City, State Zip.
    /// </summary>
    private void InitializeCommonInfo()
    {
      if (m_oCurrentInvoice.HasBeenSaved)
      {
        dtpInvoiceDate.Enabled = false;
        dtpInvoiceDate.Value = m_oCurrentInvoice.InvoiceDate;
      }
      else
      {
        dtpInvoiceDate.Enabled = true;
        dtpInvoiceDate.Value = m_dtNewDate;
      }

      lblBillName.Text = m_oCurrentInvoice.BillTo.Name;
      lblBillAddress1.Text = m_oCurrentInvoice.BillTo.Address1;
      lblBillAddress2.Text = m_oCurrentInvoice.BillTo.Address2;
      lblBillAddress3.Text = m_oCurrentInvoice.BillTo.Address3;
      lblBillAddress4.Text = m_oCurrentInvoice.BillTo.City + ", " + m_oCurrentInvoice.BillTo.State + " "
                             + m_oCurrentInvoice.BillTo.ZipCode;
      lblBillFax.Text = m_oCurrentInvoice.BillTo.Fax;
      lblBillPhone.Text = m_oCurrentInvoice.BillTo.Phone;

      lblShipName.Text = m_oCurrentInvoice.ShipTo.Name;
      lblShipAddress1.Text = m_oCurrentInvoice.ShipTo.Address1;
      lblShipAddress2.Text = m_oCurrentInvoice.ShipTo.Address2;
      lblShipAddress3.Text = m_oCurrentInvoice.ShipTo.Address3;
      lblShipAddress4.Text = m_oCurrentInvoice.ShipTo.City + ", " + m_oCurrentInvoice.ShipTo.State + " "
                             + m_oCurrentInvoice.ShipTo.ZipCode;
      lblShipFax.Text = m_oCurrentInvoice.ShipTo.Fax;
      lblShipPhone.Text = m_oCurrentInvoice.ShipTo.Phone;
    }

    /// <summary>
    /// Rebuilds the single sales info row from the sales person, PO number, latest ship date,
    /// shipping method, optional FOB and pay terms. DateTime.MinValue means there is no ship date,
    /// and it shows blank. FOB is added only when FOBVisible, so pay terms move one column left
    /// when it is hidden.
    /// </summary>
    private void InitializeSalesInfo()
    {
      lvSalesInfo.Items.Clear();

      ListViewItem lvItem = new ListViewItem(m_oCurrentInvoice.SalesPersonName);
      lvItem.SubItems.Add(m_oCurrentInvoice.PurchaseOrderNumber);
      if (m_oCurrentInvoice.LatestShipDate != DateTime.MinValue)
        lvItem.SubItems.Add(m_oCurrentInvoice.LatestShipDate.ToShortDateString());
      else
        lvItem.SubItems.Add("");
      lvItem.SubItems.Add(m_oCurrentInvoice.ShippingMethod);
      if (m_oSchedulerConfig.FOBVisible)
      {
        lvItem.SubItems.Add(m_oCurrentInvoice.FOB.ToString());
      }
      lvItem.SubItems.Add(m_oCurrentInvoice.PayTerms);

      lvSalesInfo.Items.Add(lvItem);
    }
    /// <summary>
    /// Works out how many units of each line this invoice bills, then lists each line item and each
    /// credit memo. The first pass handles lines that have work orders first, because OrderBy puts
    /// false before true; the display order below still follows the LineItems index.
    /// </summary>
    private void InitializeLineItemsListView()
    {
      double sumExtraCharges = 0;
      lvLineItems.Items.Clear();
      if (((ArrayList) m_oCurrentInvoice.LineItems).Count > 0)
      {
        foreach (LIOrder lio in m_oCurrentInvoice.LineItems.Cast<LIOrder>().OrderBy(x => x.WorkOrders.Count == 0))
        {
          // An affirmed return bills the negative of what is affirmed but not yet invoiced or
          // canceled: affirmed 5, invoiced 2 and canceled 1 give -2. An unaffirmed return keeps
          // its previous value.
          if (lio.IsReturn)
          {
            if (lio.HasBeenAffirmed)
            {
              lio.CurrentQuantityInvoiced = (lio.QuantityAffirmed - lio.QuantityInvoiced - lio.QuantityCanceled)*-1;
            }
          }
          else if (m_oSchedulerConfig.AllowInvoiceComplete || m_oDataAccess.ServiceOrderLineInvoiceable(lio, m_oCurrentInvoice))
          {
            // Complete invoicing bills everything not yet invoiced or canceled: quantity 10,
            // invoiced 3 and canceled 2 give 5.
            lio.CurrentQuantityInvoiced = lio.Quantity - lio.QuantityInvoiced - lio.QuantityCanceled;
          }
          else 
          {
            // Otherwise only shipped units not yet invoiced are billed: shipped 6 and invoiced 3
            // give 3.
            lio.CurrentQuantityInvoiced = lio.QuantityShipped - lio.QuantityInvoiced;
          }
          
          // A result whose sign runs against the line's quantity is clamped to 0. For example,
          // shipped 2 with 3 already invoiced would give -1 on a positive line.
          if ((lio.Quantity >= 0 && lio.CurrentQuantityInvoiced < 0)
            || (lio.Quantity < 0 && lio.CurrentQuantityInvoiced > 0))
            lio.CurrentQuantityInvoiced = 0;
        }

        for (int i = 0; i < ((ArrayList) m_oCurrentInvoice.LineItems).Count; i++)
        {
          LIOrder lio = m_oCurrentInvoice.LineItems[i];

          string sLineItemLineNumber = lio.LineItemMasterNumber + "-" + lio.LineNumber;
          string sDealerPrice = lio.DealerPrice.ToString("N");
          string sExtendedPrice;
          // When the line is billed in full, the extended price stored by LoadInput is shown;
          // otherwise the price times the units billed now.
          if (lio.Quantity != lio.CurrentQuantityInvoiced)
          {
            sExtendedPrice = (lio.CurrentQuantityInvoiced * lio.DealerPrice).ToString("N");
          }
          else
          {
            sExtendedPrice = lio.DealerExtendedPrice.ToString("N");
          }
          // Returns show ReturnPrice instead. In customer pricing mode the block below runs after
          // this and replaces it with the customer-based amount.
          if (lio.IsReturn)
          {
            sExtendedPrice = lio.ReturnPrice(false, false).ToString("N");
          }
          string sTaxExempt = lio.DealerTaxExempt ? "Yes" : "No";

          if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
          {
            sDealerPrice = lio.CustomerPrice.ToString("N");
            if (lio.Quantity != lio.CurrentQuantityInvoiced)
            {
              sExtendedPrice = (lio.CurrentQuantityInvoiced * lio.CustomerPrice).ToString("N");
            }
            else
            {
              sExtendedPrice = lio.CustomerExtendedPrice.ToString("N");
            }
            sTaxExempt = lio.IsCustomerTaxExempt ? "Yes" : "No";
          }

          ListViewItem liItem = new ListViewItem();

          liItem.Text = lio.Quantity.ToString();
          liItem.SubItems.Add(lio.QuantityShipped.ToString());
          liItem.SubItems.Add(lio.QuantityInvoiced.ToString());
          liItem.SubItems.Add(lio.QuantityInThisInvoice.ToString());
          liItem.SubItems.Add(lio.CurrentQuantityInvoiced.ToString());
          liItem.SubItems.Add(sLineItemLineNumber);
          liItem.SubItems.Add(lio.Description);
          liItem.SubItems.Add(sDealerPrice);
          liItem.SubItems.Add(sExtendedPrice);

          // The retention, installation and extra charges columns are added only under their
          // settings, so the positions of later columns vary with configuration.
          if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
          {
            liItem.SubItems.Add(lio.UnitRetention.ToString("N"));
          }

          if (m_oAppObject.AppConfig.UseLineLevelInstallation)
          {
            liItem.SubItems.Add(lio.InvoicedInstallCharges.ToString("N"));
            liItem.SubItems.Add(lio.InstallChargesInThisInvoice.ToString("N"));
            liItem.SubItems.Add(lio.InstallChargesToBeInvoiced.ToString("N"));
          } 
          

          liItem.SubItems.Add(sTaxExempt);
          if (m_oSchedulerConfig.InvoiceExtraChargesHeader != string.Empty)
          {
            liItem.SubItems.Add(lio.ExtraCharges.ToString("N"));
            // Extra charges are totalled only for positive billed quantities, rounding the unit
            // charge first: 3 units at 1.234 add 3.69. The sum goes into txtExtraCharges, which
            // SaveInput parses back.
            if (lio.CurrentQuantityInvoiced > 0)
            {
              sumExtraCharges += (double) lio.CurrentQuantityInvoiced*Math.Round((double) lio.ExtraCharges, 2);
            }
          }
          liItem.Tag = lio;
          // Lines with individually adjusted return units are highlighted yellow because the price
          // shown is the unadjusted one.
          if (lio.HasAdjustedReturnUnits)
          {
            liItem.BackColor = Color.Yellow;
            liItem.ToolTipText = "This return line item has units with individually adjusted prices. The unit price shown is the original unadjusted price of the line item.";
          }
          lvLineItems.Items.Add(liItem);
        }

        if (m_oSchedulerConfig.InvoiceExtraChargesHeader != ""){
          txtExtraCharges.Text = sumExtraCharges.ToString("N");
        }
      }
      // Credit memos are listed even when there are no line items. Each is shown as one unit with
      // its amount in parentheses in both price columns, and the memo itself is kept as the tag.
      if (((ArrayList) m_oCurrentInvoice.CreditMemos).Count > 0)
      {
        for (int cm = 0; cm < ((ArrayList) m_oCurrentInvoice.CreditMemos).Count; cm++)
        {
          CreditMemoItem creditMemoItem = m_oCurrentInvoice.CreditMemos[cm];
          ListViewItem liItem = new ListViewItem(new string[] { "1", "", "", "", "", "", creditMemoItem.Description, "("+ creditMemoItem.Amount +")", "("+creditMemoItem.Amount+")" }); ;
          liItem.Tag = creditMemoItem;
          lvLineItems.Items.Add(liItem);
        }
      }
    }
    #endregion
  }
}
