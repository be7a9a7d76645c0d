/*
 * Computes the money figures for the invoice being edited in this control and saves it. The
 * figures are line-item and charge taxes, subtotals, labor, freight, installation, setup,
 * insurance, surtax, credit memos and the grand total. Every calculation reads m_oCurrentInvoice
 * and the scheduler configuration. UseCustomerPriceForInvoicing chooses customer prices with a
 * line's Tax1/Tax2 rates, or dealer prices with Tax3/Tax4. Both sales-tax paths add the dealer
 * freight, handling and misc tax from CalculateTaxesForCharges. SaveInvoice checks the selection
 * and totals, writes through m_oDataAccess, reloads the invoice, rebuilds the list view, totals
 * and subset controls, then raises SaveInvoiceEvent.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Invoicing;
using TormeVex.Quotation;
using System;
using System.Windows.Forms;
namespace ZALDETIA.SchedulerNET.Invoicing
{
  public partial class InvoiceDetails : UserControl
  {
    #region Tax Calculations

    /// <summary>
    /// Adds up the invoice's two tax amounts from line prices, taxable freight and labor, applied
    /// setup charges and dealer line charges. Both outputs start at zero, so a null invoice yields
    /// 0 and 0. The outputs are named after the slots they fill, not after the rate fields used.
    /// </summary>
    private void CalculateLineItemTaxes(out double fTax3, out double fTax4)
    {
      fTax3 = 0;
      fTax4 = 0;

      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.LineItems != null)
        {
          for (var count = 0; count < m_oCurrentInvoice.LineItems.Count; count++)
          {
            LIOrder li = (LIOrder)m_oCurrentInvoice.LineItems[count];
            // The taxed quantity is the amount already marked as invoiced plus the amount entered
            // for this invoice. For example, 1 + 2 gives 3, and at price 100, discount 10 and Tax1
            // of 8 this adds 3 × 90 × 0.08 = 21.6 to the first slot.
            var quantity = li.CurrentQuantityInvoiced + li.QuantityInThisInvoice;
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
              if (!li.IsCustomerTaxExempt)
              {
                // In customer-price mode the line's Tax1 and Tax2 rates fill the first and second
                // slots; the dealer branch below uses Tax3 and Tax4 for the same slots.
                fTax3 += (double)quantity * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscount) * (li.Tax1 / 100);
                fTax4 += (double)quantity * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscount) * (li.Tax2 / 100);
                if (li.IsFreightTaxable)
                {
                  // Taxable freight is a percentage of the price, net of the charge-calculation
                  // discount, plus the flat freight charge net of its own discount. For example,
                  // quantity 2, FreightPct 0.05, price 100, no discounts and FreightCharge 10 give
                  // a taxable 2 × (5 + 10) = 30.
                  fTax3 += (double)quantity * (li.FreightPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscountForChargeCalculation) + ((double)li.FreightCharge - (double)li.CustomerFreightAmountDiscount)) * (li.Tax1 / 100);
                  fTax4 += (double)quantity * (li.FreightPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscountForChargeCalculation) + ((double)li.FreightCharge - (double)li.CustomerFreightAmountDiscount)) * (li.Tax2 / 100);
                }

                // Labor uses the same form as freight, with LaborPct, LaborCharge and the labor
                // amount discount.
                if (li.IsLaborTaxable)
                {
                  fTax3 += (double)quantity * (li.LaborPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscountForChargeCalculation) + ((double)li.LaborCharge - (double)li.CustomerLaborAmountDiscount)) * (li.Tax1 / 100);
                  fTax4 += (double)quantity * (li.LaborPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscountForChargeCalculation) + ((double)li.LaborCharge - (double)li.CustomerLaborAmountDiscount)) * (li.Tax2 / 100);
                }
              }
            }
            else
            {
              // Dealer mode taxes only the net dealer price here. Dealer freight, handling and
              // misc are taxed by CalculateTaxesForCharges at the end of this method.
              if (!li.DealerTaxExempt)
              {
                fTax3 += (double)quantity * ((double)li.DealerPrice - (double)li.DealerPriceDiscount) * (li.Tax3 / 100);
                fTax4 += (double)quantity * ((double)li.DealerPrice - (double)li.DealerPriceDiscount) * (li.Tax4 / 100);
              }
            }
          }
        }

        // Setup charges are taxed in both price modes, but only those flagged AppliedToInvoice.
        if (m_oCurrentInvoice.SetupCharges != null)
        {
          foreach (SetupCharge sc in m_oCurrentInvoice.SetupCharges)
          {
            if (sc.AppliedToInvoice)
            {
              double dQty = (double)sc.Quantity;
              // Tax1 or Both feeds the first slot at Tax3, and Both or Tax2 feeds the second at
              // Tax4; any other value adds nothing. The discount is looked up in
              // QuoteDiscountTotals by the charge's own SetupChargeID.
              if (sc.DealerTaxable == TaxCalculationTypes.Tax1 || sc.DealerTaxable == TaxCalculationTypes.Both)
              {
                //Case 569|SO2000114: Proportional invoices for featured sales
                double dSCTax3 = dQty * ((double)sc.DealerPrice - (double)sc.QuoteDiscountTotals[sc.SetupChargeID].DealerPriceDiscount) * sc.Tax3 / 100;
                // With proportional invoicing only the setup-charge tax is scaled, not the line
                // tax. For example, 40 of tax at m_fProportion 0.25 adds 10.
                if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally)
                {
                  dSCTax3 = dSCTax3 * m_fProportion;
                }
                fTax3 += dSCTax3;
                //end case 569|SO2000114
              }

              if (sc.DealerTaxable == TaxCalculationTypes.Both || sc.DealerTaxable == TaxCalculationTypes.Tax2)
              {
                //Case 569|SO2000114: Proportional invoices for featured sales
                double dSCTax4 = dQty * ((double)sc.DealerPrice - (double)sc.QuoteDiscountTotals[sc.SetupChargeID].DealerPriceDiscount) * sc.Tax4 / 100;
                if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally)
                {
                  dSCTax4 = dSCTax4 * m_fProportion;
                }
                fTax4 += dSCTax4;
                //end case 569|SO2000114
              }
            }
          }
        }
        double f3 = 0;
        double f4 = 0;
        // The dealer charge tax is added in both price modes, so a maintainer changing
        // CalculateTaxesForCharges changes this total too.
        CalculateTaxesForCharges(out f3, out f4);
        fTax3 += f3;
        fTax4 += f4;
      }
    }

    /// <summary>
    /// Works out sales tax on the given totals at the stored rates, plus the dealer charge tax.
    /// </summary>
    private void CalculateLineItemTaxes(double subtotal, double setupchargestotal, double discount, out double salestax1, out double salestax2)
    {
      // Negative infinity in either rate, together with InvoiceSalesTaxFromLineItemTax, makes the
      // per-line sums replace the rate calculation entirely.
      if (m_fSalesTax1Rate == double.NegativeInfinity || m_fSalesTax2Rate == double.NegativeInfinity)
      {
        if (m_oSchedulerConfig.InvoiceSalesTaxFromLineItemTax)
        {
          CalculateLineItemTaxes(out salestax1, out salestax2);
          return;
        }
      }
      double dLaborCharges = 0;
      double dFreightCharges = 0;
      // Labor and freight join the taxable base only in customer-price mode, and only from lines
      // flagged taxable (argument true).
      if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
      {
        dLaborCharges = CalculateLaborCharges(true);
        dFreightCharges = CalculateFreightCharges(true);
      }

      double fChargeTax1 = 0;
      double fChargeTax2 = 0;
      CalculateTaxesForCharges(out fChargeTax1, out fChargeTax2);
      // Example: rate 8, subtotal 1000, setup 100, discount 50 and no labor or freight give 8 ×
      // 1050 / 100 = 84, to which the charge tax is then added.
      salestax1 = this.m_fSalesTax1Rate * (subtotal + setupchargestotal - discount + dLaborCharges + dFreightCharges) / 100;
      salestax2 = this.m_fSalesTax2Rate * (subtotal + setupchargestotal - discount + dLaborCharges + dFreightCharges) / 100;

      salestax1 += fChargeTax1;
      salestax2 += fChargeTax2;
    }

    /// <summary>
    /// Sums each line's dealer freight, handling and misc, each net of its own discount, into two
    /// tax amounts. A charge flagged Tax1 uses Tax3, Tax2 uses Tax4, and Both feeds both.
    /// </summary>
    private void CalculateTaxesForCharges(out double fChargeTax1, out double fChargeTax2)
    {
      fChargeTax1 = 0;
      fChargeTax2 = 0;
      if (m_oCurrentInvoice != null && m_oCurrentInvoice.LineItems != null)
      {
        // When HasExistingInvoice is set, no charge tax is computed and both outputs stay zero.
        if (!m_oCurrentInvoice.HasExistingInvoice)
        {
          for (var count = 0; count < m_oCurrentInvoice.LineItems.Count; count++)
          {
            LIOrder li = (LIOrder)m_oCurrentInvoice.LineItems[count];

            // The switches have no default, so a flag outside Tax1, Tax2 and Both adds nothing.
            switch (li.DealerFreightTaxable)
            {
              case TaxCalculationTypes.Tax1:
                // Example: DealerFreight 50, discount 10 and Tax3 of 7 add 40 × 7 / 100 = 2.8.
                fChargeTax1 += ((double)li.DealerFreight - (double)li.DealerShippingChargeDiscount) * li.Tax3 / 100;
                break;
              case TaxCalculationTypes.Tax2:
                fChargeTax2 += ((double)li.DealerFreight - (double)li.DealerShippingChargeDiscount) * li.Tax4 / 100;
                break;
              case TaxCalculationTypes.Both:
                fChargeTax1 += ((double)li.DealerFreight - (double)li.DealerShippingChargeDiscount) * li.Tax3 / 100;
                fChargeTax2 += ((double)li.DealerFreight - (double)li.DealerShippingChargeDiscount) * li.Tax4 / 100;
                break;
            }

            switch (li.DealerHandlingTaxable)
            {
              case TaxCalculationTypes.Tax1:
                fChargeTax1 += ((double)li.DealerHandling - (double)li.DealerHandlingChargeDiscount) * li.Tax3 / 100;
                break;
              case TaxCalculationTypes.Tax2:
                fChargeTax2 += ((double)li.DealerHandling - (double)li.DealerHandlingChargeDiscount) * li.Tax4 / 100;
                break;
              case TaxCalculationTypes.Both:
                fChargeTax1 += ((double)li.DealerHandling - (double)li.DealerHandlingChargeDiscount) * li.Tax3 / 100;
                fChargeTax2 += ((double)li.DealerHandling - (double)li.DealerHandlingChargeDiscount) * li.Tax4 / 100;
                break;
            }

            switch (li.DealerMiscTaxable)
            {
              case TaxCalculationTypes.Tax1:
                fChargeTax1 += ((double)li.DealerMisc - (double)li.DealerMiscChargeDiscount) * li.Tax3 / 100;
                break;
              case TaxCalculationTypes.Tax2:
                fChargeTax2 += ((double)li.DealerMisc - (double)li.DealerMiscChargeDiscount) * li.Tax4 / 100;
                break;
              case TaxCalculationTypes.Both:
                fChargeTax1 += ((double)li.DealerMisc - (double)li.DealerMiscChargeDiscount) * li.Tax3 / 100;
                fChargeTax2 += ((double)li.DealerMisc - (double)li.DealerMiscChargeDiscount) * li.Tax4 / 100;
                break;
            }
          }
        }
      }
    }
    #endregion

    #region Other Private Functions
    /// <summary>
    /// Case 503 
    /// Calculates the Sum of all labor charges that have not been invoiced 
    /// </summary>
    /// <returns>The Labor Charges</returns>
    private double CalculateLaborCharges(bool taxableOnly)
    {
      // The price portion is taken net of CustomerPriceDiscount, while the labor tax in
      // CalculateLineItemTaxes uses CustomerPriceDiscountForChargeCalculation.
      double dLaborChargeTotal = 0;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.LineItems != null)
        {
          foreach (LIOrder li in m_oCurrentInvoice.LineItems)
          {
            // With taxableOnly, lines not flagged labor-taxable are skipped; otherwise every line
            // counts, including tax-exempt ones. Example: quantity 2, LaborPct 0.1, price 200,
            // LaborCharge 5 and no discounts give 2 × (20 + 5) = 50.
            if (taxableOnly && !li.IsLaborTaxable)
              continue;

            //get the quantity
            double fQuantity = li.CurrentQuantityInvoiced + li.QuantityInThisInvoice;

            //calculate the labor charges
            dLaborChargeTotal += fQuantity * (li.LaborPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscount) + ((double)li.LaborCharge - (double)li.CustomerLaborAmountDiscount));
          }
        }
      }

      return dLaborChargeTotal;
    }

    /// <summary>
    /// Case 503 
    /// Calculates the sum of all freight charges that have not been invoice
    /// </summary>
    /// <returns>The Sum of all Freight Charges</returns>
    private double CalculateFreightCharges(bool taxableOnly)
    {
      // Mirrors CalculateLaborCharges, using the freight percentage, charge and discount.
      double dFreightChargeTotal = 0;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.LineItems != null)
        {
          foreach (LIOrder li in m_oCurrentInvoice.LineItems)
          {
            // Only the freight-taxable flag is tested; customer tax exemption does not remove a
            // line here.
            if (taxableOnly && !li.IsFreightTaxable)
              continue;

            double fQuantity = li.CurrentQuantityInvoiced + li.QuantityInThisInvoice;

            //calculate the freight charges
            dFreightChargeTotal += fQuantity * (li.FreightPct * ((double)li.CustomerPrice - (double)li.CustomerPriceDiscount) + ((double)li.FreightCharge - (double)li.CustomerFreightAmountDiscount));
          }
        }
      }

      return dFreightChargeTotal;
    }


    /// <summary>
    /// Convenience overload for callers that don't need the dealer subtotal used to compute
    /// overridden dealer tax.
    /// </summary>
    private double CalculateSubTotal(bool ignoreTaxExemptLines)
    {
      double totalDealerSubtotalForQuote;
      return CalculateSubTotal(ignoreTaxExemptLines, out totalDealerSubtotalForQuote);
    }

    /// <summary>
    /// Passing true for ignoreTaxExemptLines counts every line; false drops lines exempt under the
    /// active price mode.
    /// </summary>
    private double CalculateSubTotal(bool ignoreTaxExemptLines, out double totalDealerSubtotalForQuote)
    {
      double subTotal = 0;
      totalDealerSubtotalForQuote = 0;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.LineItems != null)
        {
          for (var count = 0; count < m_oCurrentInvoice.LineItems.Count; count++)
          {
            LIOrder li = (LIOrder)m_oCurrentInvoice.LineItems[count];
            double invoiceQty = (double)(li.CurrentQuantityInvoiced + li.QuantityInThisInvoice);
            // Return lines add ReturnPrice(true, false) instead of quantity times unit price.
            if (li.IsReturn)
            {
              //credit memo
              if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
              {
                if (ignoreTaxExemptLines || !li.IsCustomerTaxExempt)
                {
                  subTotal += li.ReturnPrice(true, false);
                }
              }
              else
              {
                if (ignoreTaxExemptLines || !li.DealerTaxExempt)
                {
                  subTotal += li.ReturnPrice(true, false);
                  // totalDealerSubtotalForQuote collects DealerExtendedPrice only in dealer mode
                  // and stays 0 in customer mode. It is the quote base that
                  // CalculateOverriddenDealerTax1 and 2 compare against.
                  totalDealerSubtotalForQuote += li.DealerExtendedPrice;
                }
              }
            }
            else
            {
              if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
              {
                if (ignoreTaxExemptLines || !li.IsCustomerTaxExempt)
                {
                  subTotal += invoiceQty * (double)li.CustomerPrice;
                }
              }
              else
              {
                if (ignoreTaxExemptLines || !li.DealerTaxExempt)
                {
                  subTotal += (double)invoiceQty * (double)li.DealerPrice;
                  totalDealerSubtotalForQuote += li.DealerExtendedPrice;
                }
              }
            }
            // Retention is added for every line, return or exempt, when both flags are on, outside
            // the exemption checks above.
            if (m_oAppObject.AppConfig.EnableRetentionAndHeldItems
              && m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
              subTotal += (double)invoiceQty * li.UnitRetention;
            }

          }
        }
      }
      return subTotal;
    }

    ///<summary>
    ///CASE 503
    ///Calculates the Charges and Taxes of intallation that has not been invoiced yet.
    ///</summary>
    ///<returns>decimal the total due</returns>
    private decimal CalculateInstallationCharges()
    {
      // Returns this invoice's installation total. In proportional mode it also writes
      // InstallChargesToBeInvoiced back onto each line as a side effect.
      decimal dInstallTotal;
      dInstallTotal = 0;
      if (m_oCurrentInvoice != null)
      {
        foreach (LIOrder li in m_oCurrentInvoice.LineItems)
        {
          // Example: total install 300, CurrentQuantityInvoiced 2 of Quantity 6 gives 100. If 250
          // is already invoiced, 100 + 250 exceeds 300, so the line is cut to 50. The last invoice
          // always takes the whole remainder.
          if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally)
          {
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
              li.InstallChargesToBeInvoiced = (decimal)((double)li.TotalCustomerInstallCharges * (li.CurrentQuantityInvoiced / li.Quantity));
              if (m_bIsLastInvoice || (li.InstallChargesToBeInvoiced + li.InvoicedInstallCharges) > li.TotalCustomerInstallCharges)
              {
                li.InstallChargesToBeInvoiced = li.TotalCustomerInstallCharges - li.InvoicedInstallCharges;
              }
            }
            else
            {
              li.InstallChargesToBeInvoiced = (decimal)((double)li.TotalDealerInstallCharges * (li.CurrentQuantityInvoiced / li.Quantity));
              if (m_bIsLastInvoice || (li.InstallChargesToBeInvoiced + li.InvoicedInstallCharges) > li.TotalDealerInstallCharges)
              {
                li.InstallChargesToBeInvoiced = li.TotalDealerInstallCharges - li.InvoicedInstallCharges;
              }
            }
            // Rounding happens after the cap, so the stored per-line value and the returned total
            // agree to two places.
            li.InstallChargesToBeInvoiced = Decimal.Round(li.InstallChargesToBeInvoiced, 2);
            dInstallTotal = dInstallTotal + li.InstallChargesToBeInvoiced;
          }
          else
          {
            // Without proportional invoicing the stored per-line amounts are summed unchanged.
            dInstallTotal = dInstallTotal + li.InstallChargesToBeInvoiced + li.InstallChargesInThisInvoice;
          }
        }

      }

      return dInstallTotal;
    }
    ///<summary>
    ///CASE 503
    ///Calculates setup charges with the option of just taxable ones.
    ///</summary>
    ///<returns>double the total due of setup charges</returns>
    private double CalculateSetupChargesTotal(bool TaxableOnly)
    {
      // Returns the setup-charge amount for this invoice, or only the fully taxable part when
      // TaxableOnly is set.
      double dSetupChargesTotal;

      dSetupChargesTotal = 0;

      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.SetupCharges != null && m_oCurrentInvoice.SetupCharges.Count > 0)
        {
          // The last invoice bills whatever setup charges remain, ignoring the proportion and
          // the per-charge flags; their taxable part is counted from the flags below.
          if (m_bIsLastInvoice && !TaxableOnly)
          {
            // The last-invoice remainder is returned before the loop, so neither the proportion
            // nor the cap below applies to it.
            return m_oCurrentInvoice.TotalSetupCharges - m_oCurrentInvoice.InvoicedSetupCharges;
          }
          foreach (SetupCharge sc in m_oCurrentInvoice.SetupCharges)
          {
            if (sc.AppliedToInvoice)
            {
              // With TaxableOnly, only charges taxable under Both count; charges flagged only Tax1
              // or Tax2 are left out.
              if (!TaxableOnly || sc.DealerTaxable == TaxCalculationTypes.Both)
              {
                dSetupChargesTotal += (double)sc.Quantity * (double)sc.DealerPrice;
              }
            }
          }
          if (m_oSchedulerConfig.AllowNewInvoiceCalculatedProportionally)
          {
            dSetupChargesTotal = dSetupChargesTotal * m_fProportion;
          }

          // Caps the amount so the invoiced setup total can't pass the quote total. Example: total
          // 500, invoiced 450 and a computed 80 give 50.
          if (dSetupChargesTotal + m_oCurrentInvoice.InvoicedSetupCharges > m_oCurrentInvoice.TotalSetupCharges)
          {
            dSetupChargesTotal = m_oCurrentInvoice.TotalSetupCharges - m_oCurrentInvoice.InvoicedSetupCharges;
          }

        }
      }
      return dSetupChargesTotal;

    }

    /// <summary>
    /// Calculates total of Insurance Charges not invoiced, applied to invoice 
    /// </summary>
    ///<returns>double the total due of insurance charges</returns>
    private double CalculateInsuranceChargesTotal(double quoteDiscount)
    {
      // Sums TotalCustomerPrice of applied insurance charges.
      double insuranceChargesTotal = 0;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.InsuranceCharges.Count > 0)
        {
          foreach (InsuranceCharge ic in m_oCurrentInvoice.InsuranceCharges)
          {
            if (ic.AppliedToInvoice)
            {
              insuranceChargesTotal += ic.TotalCustomerPrice;
            }
          }
        }

      }
      // quoteDiscount is subtracted even when there is no current invoice, giving its negative.
      insuranceChargesTotal = insuranceChargesTotal - quoteDiscount;
      return insuranceChargesTotal;
    }

    /// <summary>
    /// Calculate Surtax using subtotal, setup charges total, insurance charges total, quote discount 
    /// </summary>
    /// <param name="subtotal"></param>
    /// <param name="setupChargesTotal"></param>
    /// <param name="quoteDiscount"></param>
    /// <returns></returns>
    private decimal CalculateSurTax(decimal subtotal, decimal setupChargesTotal, decimal quoteDiscount)
    {
      // Surtax applies only when SurtaxLimit is positive and SurtaxRate is nonzero; otherwise 0 is
      // returned.
      decimal surTax = 0m;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.SurtaxLimit > 0
          && m_oCurrentInvoice.SurtaxRate != 0)
        {
          // The remaining limit subtracts the base already surtaxed, recovered as InvoicedSurtax ×
          // 100 / rate. Example: limit 1000, rate 5 and invoiced surtax 20 leave 1000 − 400 = 600.
          decimal surTaxLimit = m_oCurrentInvoice.SurtaxLimit - (m_oCurrentInvoice.InvoicedSurtax * 100 / m_oCurrentInvoice.SurtaxRate);
          // Continuing the example, a base of 800 reaches 600 and gives 5% × 600 = 30, while a
          // base of 300 gives 15.
          if (subtotal + setupChargesTotal - quoteDiscount >= surTaxLimit)
          {
            surTax = (decimal)(m_oCurrentInvoice.SurtaxRate / 100) * surTaxLimit;
          }
          else
          {
            surTax = ((subtotal + setupChargesTotal - quoteDiscount) * (m_oCurrentInvoice.SurtaxRate / 100));
          }

        }

      }

      return surTax;
    }

    private double CalculateCreditMemo()
    {
      // Besides totaling, each call appends one row per memo to lvLineItems, with the amount shown
      // in parentheses and the memo kept in Tag.
      double credit = 0;
      if (m_oCurrentInvoice != null)
      {
        if (m_oCurrentInvoice.CreditMemos != null)
        {
          for (int count = 0; count < m_oCurrentInvoice.CreditMemos.Count; count++)
          {
            var cMemoItem = (CreditMemoItem)m_oCurrentInvoice.CreditMemos[count];
            credit = credit + (double)cMemoItem.Amount;
            ListViewItem lvi = new ListViewItem(
              new string[] { "1", string.Empty, string.Empty, string.Empty, string.Empty, string.Empty,
                        cMemoItem.Description, "(" + cMemoItem.Amount.ToString() + ")", "(" + cMemoItem.Amount.ToString() + ")"});
            lvi.Tag = cMemoItem;
            lvLineItems.Items.Add(lvi);
          }
          // The sum is returned negated so the grand total can add it. Example: memos of 25 and 10
          // give −35.
          credit = 0 - credit;
        }
      }
      return credit;
    }

    private double CalculateGrandTotal(
      double subTotal,
      double creditMemo,
      double tax1,
      double tax2,
      double shippingAndHandlingCharges,
      double packaging,
      double extracharges,
      double fMisc,
      double fCashDeposit,
      double dSetupCharges,
      double freightCharges,
      double laborCharges,
      decimal InstallationCharges,
      double fSurtax,
      double InsuranceCharges,
      double QuoteDiscount)
    {
      // Each term is rounded to two places as a decimal before adding; decimal.Round's default
      // rounds midpoints to even, so 10.005 becomes 10.00. creditMemo arrives negative and is
      // added, while QuoteDiscount is subtracted.
      return
            (double)decimal.Round((decimal)subTotal, 2) +
            (double)decimal.Round((decimal)creditMemo, 2) +
            (double)decimal.Round((decimal)tax1, 2) +
            (double)decimal.Round((decimal)tax2, 2) +
            (double)decimal.Round((decimal)shippingAndHandlingCharges, 2) +
            (double)decimal.Round((decimal)packaging, 2) +
            (double)decimal.Round((decimal)extracharges, 2) +
            (double)decimal.Round((decimal)fMisc, 2) +
            (double)decimal.Round((decimal)fCashDeposit, 2) +
            (double)decimal.Round((decimal)dSetupCharges, 2) +
            (double)decimal.Round((decimal)freightCharges, 2) +
            (double)decimal.Round((decimal)laborCharges, 2) +
            (double)decimal.Round(InstallationCharges, 2) +
            (double)decimal.Round((decimal)fSurtax, 2) +
            (double)decimal.Round((decimal)InsuranceCharges, 2) -
            (double)decimal.Round((decimal)QuoteDiscount, 2);

    }

    /// <summary>
    /// Spreads the quote's total dealer Tax1 over invoices by this invoice's share of the whole
    /// quote. Example: quote total 2000 and invoice base 500 give 0.25, and with TotalDealerTax1 of
    /// 160 that yields 40. A zero quote total gives a zero ratio.
    /// </summary>
    private double CalculateOverriddenDealerTax1(double totalDealerSubtotalForQuote, double subtotal, double setup, double shipping, double packaging, double misc, double discount)
    {
      //Get Total Quote
      var totalQuote =
        totalDealerSubtotalForQuote                                       //selected lines - the subtotal only is good.
      + m_oCurrentInvoice.TotalSetupCharges         //total quote 
      + m_oCurrentInvoice.TotalDealerShippingAndHandling            //total quote shipping & handling
      + m_oCurrentInvoice.TotalDealerPackaging      //total quote packaging
      + m_oCurrentInvoice.TotalDealerMiscCharges    //total quote misc
      - (double)m_oCurrentInvoice.TotalDealerDiscount;//total quote discount
      //Get ratio
      double fSproportion = totalQuote != 0 ? ((subtotal + setup + shipping + packaging + misc - discount) / totalQuote) : 0;
      double tax1 = 0;
      if (!m_bIsLastInvoice)
      {
        tax1 = m_oCurrentInvoice.TotalDealerTax1 * fSproportion;
      }
      else //last invoice
      {
        // The last invoice takes whatever Tax1 is still uninvoiced, ignoring the ratio.
        tax1 = m_oCurrentInvoice.TotalDealerTax1 - m_oCurrentInvoice.TotalInvoicedSalesTax1;
      }

      //Prevent overtaxing
      if (m_oCurrentInvoice.TotalDealerTax1 >= 0 && tax1 + m_oCurrentInvoice.TotalInvoicedSalesTax1 > m_oCurrentInvoice.TotalDealerTax1)
      {
        // Keeps cumulative invoiced tax from passing the quote's tax. Example: total 160, invoiced
        // 150 and a computed 40 give 10.
        tax1 = m_oCurrentInvoice.TotalDealerTax1 - m_oCurrentInvoice.TotalInvoicedSalesTax1;
      }
      else if (m_oCurrentInvoice.TotalDealerTax1 < 0 && tax1 + m_oCurrentInvoice.TotalInvoicedSalesTax1 < m_oCurrentInvoice.TotalDealerTax1)
      {
        // For a negative quote tax (a credit) the bound is mirrored, so cumulative tax can't go
        // below the total.
        tax1 = m_oCurrentInvoice.TotalDealerTax1 - m_oCurrentInvoice.TotalInvoicedSalesTax1;
      }

      //Prevent negative tax
      if (m_oCurrentInvoice.TotalDealerTax1 >= 0 && tax1 < 0)
      {
        // A negative result is floored at zero only when the quote's tax is nonnegative.
        tax1 = 0;
      }
      return tax1;
    }

    /// <summary>
    /// Same calculation as CalculateOverriddenDealerTax1, using TotalDealerTax2 and
    /// TotalInvoicedSalesTax2.
    /// </summary>
    private double CalculateOverriddenDealerTax2(double totalDealerSubtotalForQuote, double subtotal, double setup, double shipping, double packaging, double misc, double discount)
    {
      //Get Total Quote
      double totalQuote =
        totalDealerSubtotalForQuote                                       //selected lines - the subtotal only is good.
      + m_oCurrentInvoice.TotalSetupCharges         //total quote 
      + m_oCurrentInvoice.TotalDealerShippingAndHandling            //total quote shipping & handling
      + m_oCurrentInvoice.TotalDealerPackaging      //total quote packaging
      + m_oCurrentInvoice.TotalDealerMiscCharges    //total quote misc
      - (double)m_oCurrentInvoice.TotalDealerDiscount;//total quote discount
      //Get ratio
      double fSproportion = totalQuote != 0 ? ((subtotal + setup + shipping + packaging + misc - discount) / totalQuote) : 0;
      double tax2 = 0;
      if (!m_bIsLastInvoice)
      {
        tax2 = m_oCurrentInvoice.TotalDealerTax2 * fSproportion;
      }
      else //last invoice
      {
        tax2 = m_oCurrentInvoice.TotalDealerTax2 - m_oCurrentInvoice.TotalInvoicedSalesTax2;
      }

      //Prevent overtaxing
      if (m_oCurrentInvoice.TotalDealerTax2 >= 0
          && tax2 + m_oCurrentInvoice.TotalInvoicedSalesTax2 > m_oCurrentInvoice.TotalDealerTax2)
      {
        tax2 = m_oCurrentInvoice.TotalDealerTax2 - m_oCurrentInvoice.TotalInvoicedSalesTax2;
      }
      else if (m_oCurrentInvoice.TotalDealerTax2 < 0
          && tax2 + m_oCurrentInvoice.TotalInvoicedSalesTax2 < m_oCurrentInvoice.TotalDealerTax2)
      {
        tax2 = m_oCurrentInvoice.TotalDealerTax2 - m_oCurrentInvoice.TotalInvoicedSalesTax2;
      }
      //Prevent negative tax
      if (m_oCurrentInvoice.TotalDealerTax2 >= 0 && tax2 < 0)
      {
        tax2 = 0;
      }
      return tax2;
    }


    #endregion

    #region Saving functions
    /// <summary>
    /// Returns true only after a completed save and reload. Before that it stops on no selection,
    /// failed input, empty quantity, a disallowed negative total, a declined overwrite, or a
    /// concurrency or newer-invoice result.
    /// </summary>
    private bool SaveInvoice()
    {
      bool bIsReturn = false;
      bool containsOrderReturn = false;
      double fQuantity = 0;
      if (cbInvoices.SelectedIndex == -1)
      {
        ZALDETIABox.Show("You need to select an invoice to save.", "Warning", MessageBoxButtons.OK);
        return false;
      }
      else
      {
        this.Cursor = Cursors.WaitCursor;

        // SaveInput returning false stops the save before any totals are checked.
        bool bSuccess = this.SaveInput();
        if (!bSuccess)
        {
          this.Cursor = Cursors.Default;
          return false;
        }

        for (int count = 0; count < m_oCurrentInvoice.LineItems.Count; count++)
        {
          LIOrder li = (LIOrder)m_oCurrentInvoice.LineItems[count];
          // Absolute values are summed, so lines with negative quantities still count as content.
          fQuantity = fQuantity + Math.Abs(li.CurrentQuantityInvoiced);  //current quantity invoiced
          fQuantity = fQuantity + Math.Abs(li.QuantityInThisInvoice);    //quantity in this invoice
          bIsReturn = bIsReturn || li.IsReturn;
          containsOrderReturn = containsOrderReturn || li.Quantity < 0;
        }

        // With retention enabled, customer pricing and positive RetentionCharges, an invoice with
        // no quantity may still be saved.
        if (m_clsAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing && m_oCurrentInvoice.RetentionCharges > 0)
        {
          //No check quantity
        }
        else if (fQuantity == 0)
        {
          ZALDETIABox.Show("Please add items to invoice.", "Empty Invoice", MessageBoxButtons.OK);
          this.Cursor = Cursors.Default;
          return false;
        }

        // A negative grand total passes if the configuration allows it, any line is a return, or
        // any line has a negative Quantity.
        if (m_oCurrentInvoice.GrandTotal < 0 &&
          !m_oSchedulerConfig.AllowNegativeInvoice && !bIsReturn && !containsOrderReturn)
        {
          ZALDETIABox.Show("Total Due is less than 0.", "Negative Total", MessageBoxButtons.OK);
          this.Cursor = Cursors.Default;
          return false;
        }

        //Get data access
        string invoiceStatus = m_oDataAccess.CheckInvoiceIntegrationStatus(m_oCurrentInvoice);

        // A nonempty integration status means the invoice was already integrated, and the user
        // must confirm the overwrite.
        if (invoiceStatus != null && invoiceStatus.Length > 0 &&
          ZALDETIABox.Show("Invoice has been integrated. Do you want to overwrite it?", "Save Invoice?", MessageBoxButtons.YesNo) == DialogResult.No)
        {
          this.Cursor = Cursors.Default;
          return false;
        }


        BaseDataAccess.SaveInvoiceResult saveResult;
        //Save invoice
        m_oDataAccess.SaveInvoice(m_oCurrentInvoice, out saveResult, true);

        // On a concurrency conflict the invoice is reloaded from the database into the form and
        // the save ends.
        if (saveResult == BaseDataAccess.SaveInvoiceResult.CONCURRENCY_ERROR)
        {
          ZALDETIABox.Show("Someone else has updated the invoice. Data will be refreshed.", "Invalid Update", MessageBoxButtons.OK);
          this.LoadInput(m_oDataAccess.GetFullInvoice(m_oCurrentInvoice.InvoiceID));
          this.Cursor = Cursors.Default;
          return false;
        }
        else if (saveResult == BaseDataAccess.SaveInvoiceResult.NEWER_INVOICE_EXISTS)
        {
          ZALDETIABox.Show("Another new invoice has been created for the current sales order. The current invoice will be discarded. The invoice module will now refresh.", "Newer Invoice Detected", MessageBoxButtons.OK);
          this.NeedRefresh();
          return false;
        }

        //Every save, update database with most recent basic invoice info
        m_oDataAccess.AddInvoiceToSummary(m_oCurrentInvoice);

        //pick up brand new invoice unless there are no more pending work orders
        //or it's a full return or discount on a 0.00 quote 
        //Case 2043 - Ensure that the combobox is not empty before proceeding with mpinvoice check
        bool bSelectAnInvoice = true;
        // bSelectAnInvoice stays true unless uninvoiced work orders remain for the quote.
        if (cbInvoices.Items.Count > 0)
        {
          if (m_oDataAccess.GetNumberOfUninvoicedWorkOrders(m_oCurrentInvoice.QuoteID.ToString()) > 0)
          {
            //ADD WO INVOICE
            if (m_bMPInvoiceCreate && cbInvoices.Items[cbInvoices.Items.Count - 1].GetType().Equals(typeof(TormeVex.Invoicing.Invoice)))
            {
              // A "new" entry is added only when the last combo item is still an Invoice object,
              // so repeated saves don't pile up entries.
              cbInvoices.Items.Add("new");
            }
            bSelectAnInvoice = false;
          }
        }

        //Reload current invoice
        m_oCurrentInvoice = m_oDataAccess.GetFullInvoice(m_oCurrentInvoice.InvoiceID);

        //Update line item listview to show updated quantities
        this.InitializeLineItemsListView();

        //Update totals
        this.InitializeTotals();

        //Unselect any other invoice
        this.cbInvoices.SelectedIndex = -1;

        // These steps run after the reload so the list view, totals and subset controls reflect
        // the saved invoice with no selection.
        this.InitializeSubsetControls();

        if (SaveInvoiceEvent != null)
        {
          // Subscribers receive whether any line has a negative quantity and whether another
          // invoice should be selected.
          SaveInvoiceEvent(this, containsOrderReturn, bSelectAnInvoice, null);
        }

        this.Cursor = Cursors.Default;
        return true;
      }
    }



    #endregion
  }
}
