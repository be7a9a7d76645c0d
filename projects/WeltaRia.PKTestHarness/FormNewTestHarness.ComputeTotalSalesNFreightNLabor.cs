/*
 * Computes a quote's customer and dealer totals and handles the test-harness form's menu commands.
 * ComputeTotalSalesNFreightNLabor walks every line item of every line item master, adds setup
 * charges, and stores the results in stCtrCustomPrice and stDlrCustomPrice. It then copies them to
 * oQuote and lineItemMasterContainer when forced, or when a stored value shows a different
 * currency string. The configurator handlers get the selected master from
 * OnStartActionForSelectedLIM, clone the selected ConfiguratorStructPP, call CreateConfigurator,
 * and always call ReleaseConfigurator then AfterReleaseConfigurator in a finally block. The PPX
 * import reads unzipped XML from a file or the clipboard, checks its root element, and lets the
 * configurator edit a new master before adding it to the quote.
 */
using System;
using System.Collections;
using System.IO;
using System.Security.Cryptography;

using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.ConfiguratorBusinessLogic;
using ZALDETIA.Controls.LineItemControl;
using ZALDETIA.DataAccess;
using ZALDETIA.HelperClasses;
using ZALDETIA.IRemoteDataAccess;
using ZALDETIA.LocalDataAccess;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.PkTesting;
using ZALDETIA.RemoteDataAccessSQL;
using ZALDETIA.User;
using ZALDETIA.WebServicesCommon;
using ZALDETIA.Errorhandler;
using System.Xml;
using System.Xml.Serialization;

namespace WeltaRia.PKTestHarness
{
	public partial class FormNewTestHarness : System.Windows.Forms.Form
	{
        #region Private Methods

        /// <summary>
        /// bReCalculateCtr and bReCalculateDlr force the customer and dealer totals onto the quote
        /// and container. Without them, each side is written only when one of its stored values
        /// renders as a different currency string from the freshly computed one.
        /// </summary>
        private void ComputeTotalSalesNFreightNLabor(clsQuotation oQuote, bool bReCalculateCtr, bool bReCalculateDlr)
		{
			double dTax		= 0, dFreight		= 0, dTotal		= 0, dMarkup		= 0, dLabor		= 0, dDiscount		= 0, dCost		= 0,
				   dTax1Dlr	= 0, dTax2Dlr		= 0, dFreightDlr= 0, dHandlingDlr	= 0, dMiscDlr2	= 0;

			// Both price structs start the pass at zero; their final values are assigned only
			// after all line items and setup charges have been summed.
			stCtrCustomPrice.TotalCost          = dTotal;
			stCtrCustomPrice.TotalMarkup        = dMarkup;
			stCtrCustomPrice.TotalSalesTax      = dTax;
			stCtrCustomPrice.TotalLaborCharge   = dLabor;
			stCtrCustomPrice.TotalFreightCharge = dFreight;
			stCtrCustomPrice.TotalDiscount      = dDiscount;

            stDlrCustomPrice.TotalCost        = dCost;
            stDlrCustomPrice.TotalMiscCharge  = dMiscDlr2;
            stDlrCustomPrice.TotalSalesTax1   = dTax1Dlr;
            stDlrCustomPrice.TotalSalesTax2   = dTax2Dlr;
            stDlrCustomPrice.TotalHandlingCharge= dHandlingDlr;
            stDlrCustomPrice.TotalFreightCharge = dFreightDlr;

			// Markup and discount are first summed per master into temporaries and then added to
			// the quote-wide totals, while tax, freight, labor and dealer amounts go straight into
			// the running totals.
			foreach (clsLineItemMaster oLineItemMaster in oQuote)
			{
				double dTempMarkup = 0;
				double dTempDiscount = 0;

				foreach (clsLineItem oLineItem in oLineItemMaster)//sum line item tax, freight charges  
				{
					// A line contributes markup when the quote's MarkupType is Customer or its
					// QuoteType is Dealer, and discount otherwise. HasDiscount is set for each
					// line, so after the loop it reflects the last line item visited, and it is
					// left untouched when the quote has no line items.
					if (oQuote.MarkupType == MarkupTypes.Customer || oQuote.QuoteType == QuoteTypes.Dealer)
					{
						stCtrCustomPrice.HasDiscount=false;

                        // The two-step price replaces the dealer price as the markup base as soon
                        // as either two-step markup amount or percentage is nonzero.
                        if (oLineItem.TwoStepMarkupAmt == 0 && oLineItem.TwoStepMarkupPct == 0)
                        {
                            dTempMarkup += oLineItem.MarkupPct * oLineItem.DealerPrice;
                        }
                        else
                        {
                            dTempMarkup += oLineItem.MarkupPct * oLineItem.TwoStepPrice;
                        }
                        dTempMarkup += oLineItem.MarkupAmt * oLineItem.Quantity;
					}
					else
					{
						stCtrCustomPrice.HasDiscount=true;

                        // Example: MarkupPct 0.1, ListPrice 50, Quantity 4 and no two-step markup
                        // gives 0.1 * 50 * 4 = 20, and a MarkupAmt of 2 then adds 2 * 4 = 8, for
                        // 28 of discount on this line.
                        if (oLineItem.TwoStepMarkupAmt == 0 && oLineItem.TwoStepMarkupPct == 0)
                        {
                            dTempDiscount += oLineItem.MarkupPct * oLineItem.ListPrice * oLineItem.Quantity;
                        }
                        else
                        {
                            dTempDiscount += oLineItem.MarkupPct * oLineItem.TwoStepPrice * oLineItem.Quantity;
                        }
                        // Each line's discount is scaled by its own quantity only, so what
                        // earlier lines of this master added is not multiplied again.
                        dTempDiscount += oLineItem.MarkupAmt * oLineItem.Quantity;
                    }
                    // Tax1 and Tax2 act as rates on the extended customer price. Example:
                    // CustomerPrice 100, Quantity 2, Tax1 0.05 and Tax2 0.02 add 10 + 4 = 14.
                    dTax     += oLineItem.Tax1 * oLineItem.CustomerPrice * oLineItem.Quantity;
					dTax     += oLineItem.Tax2 * oLineItem.CustomerPrice * oLineItem.Quantity;

					// This line's freight is kept in its own variable so that only this line's
					// freight is taxed below. Example: FreightPct 0.1, CustomerPrice 100, Quantity
					// 2 and FreightCharge 3 give 20 + 6 = 26.
					double dTempFreightCharge = oLineItem.FreightPct * oLineItem.CustomerPrice * oLineItem.Quantity;
					dTempFreightCharge       += oLineItem.FreightCharge * oLineItem.Quantity;
					dFreight				 += dTempFreightCharge;
					
					// Taxable freight is taxed at the line's combined rate; with the numbers
					// above, (0.05 + 0.02) * 26 adds 1.82 to tax.
					if (oLineItem.FreightTaxable)
					{
						dTax	 += (oLineItem.Tax1 + oLineItem.Tax2) * dTempFreightCharge;
					}

					// Labor follows the same pattern as freight: a percentage of the extended
					// customer price plus a per-unit amount. It is taxed only when LaborTaxable is
					// set.
					double dTempLaborCharge  = oLineItem.LaborBucketPct * oLineItem.CustomerPrice * oLineItem.Quantity;
					dTempLaborCharge		+= oLineItem.LaborBucketAmt * oLineItem.Quantity;
					dLabor					+= dTempLaborCharge;
					
					if (oLineItem.LaborTaxable)
					{
						dTax	 += (oLineItem.Tax1 + oLineItem.Tax2) * dTempLaborCharge;
					}
					
					// Dealer taxes come from the Pricing helpers called with four zero arguments;
					// their results are summed per line without any quantity factor applied here.
					dTax1Dlr	+= Pricing.CalculateDealerTax1 (oLineItem, 0, 0, 0, 0);
					dTax2Dlr	+= Pricing.CalculateDealerTax2 (oLineItem, 0, 0, 0, 0);
					dMiscDlr2	+= oLineItem.DealerMisc;

                    // The packing charge is folded into dealer handling only when it is positive,
                    // so a zero or negative packing charge leaves handling at DealerHandling
                    // alone.
                    if (oLineItem.PackingCharge > 0)
                    {
                        dHandlingDlr	+= oLineItem.DealerHandling + oLineItem.PackingCharge;
                    }
                    else
                    {
                        dHandlingDlr	+= oLineItem.DealerHandling;
                    }

					dFreightDlr	+= oLineItem.DealerFreight;
				}

				dDiscount += dTempDiscount;
				dMarkup   += dTempMarkup;

			}

			//Carry over ctr tax, freight and labor charges     
			dTax	+= oQuote.SetupCharges.GetCustomerSalesTax();
			// Three setup-charge amounts are added to the customer sales tax, and setup freight
			// and labor are added to their own totals, so the quote totals cover setup charges as
			// well as line items.
			dTax	+= oQuote.SetupCharges.GetTaxableCustomerFreightCharge();
			dTax	+= oQuote.SetupCharges.GetTaxableCustomerLaborCharge();
			dFreight+= oQuote.SetupCharges.GetCustomerFreightCharge();
			dLabor	+= oQuote.SetupCharges.GetCustomerLaborCharge();

			//Carry over dlr tax, misc, handling and freight charges     
			dTax1Dlr	+= oQuote.SetupCharges.GetDealerTax1();
			dTax2Dlr	+= oQuote.SetupCharges.GetDealerTax2();
			dMiscDlr2	+= oQuote.SetupCharges.GetDealerMisc();
			dHandlingDlr+= oQuote.SetupCharges.GetDealerHandling();
			dFreightDlr	+= oQuote.SetupCharges.GetDealerFreight();


			// The customer total holds only markup, tax, labor and freight, not the item prices.
			// Markup is included only for a Customer markup type. A Dealer quote with another
			// markup type still reports its markup in TotalMarkup but leaves it out of TotalCost.
			if (oQuote.MarkupType == MarkupTypes.Customer)
			{
				dTotal	+= dMarkup + dTax + dLabor + dFreight;
			}
			else
			{
				dTotal	+= dTax + dLabor + dFreight;
			}

			stCtrCustomPrice.TotalCost          = dTotal;
			stCtrCustomPrice.TotalMarkup        = dMarkup;
			stCtrCustomPrice.TotalSalesTax      = dTax;
			stCtrCustomPrice.TotalLaborCharge   = dLabor;
			stCtrCustomPrice.TotalFreightCharge = dFreight;
			stCtrCustomPrice.TotalDiscount      = dDiscount;

			// The dealer cost is the sum of the five dealer components, each of which already
			// includes its setup charge.
			dCost += dTax1Dlr + dTax2Dlr + dMiscDlr2 + dHandlingDlr + dFreightDlr;

			stDlrCustomPrice.TotalCost          = dCost;
			stDlrCustomPrice.TotalMiscCharge    = dMiscDlr2;
			stDlrCustomPrice.TotalSalesTax1     = dTax1Dlr;
			stDlrCustomPrice.TotalSalesTax2     = dTax2Dlr;
			stDlrCustomPrice.TotalHandlingCharge= dHandlingDlr;
			stDlrCustomPrice.TotalFreightCharge = dFreightDlr;


			// Values are compared as currency strings in the current culture. Tax and freight are
			// rounded to four places first, and labor is compared unrounded. Amounts that render
			// the same, such as 10.004 and 10.001 shown as $10.00, trigger no update.
			if (bReCalculateCtr || 
				Math.Round(oQuote.TotalSalesTax,4).ToString("c") != Math.Round(dTax  ,4).ToString("c") ||
				Math.Round(oQuote.TotalFreightCharges,4).ToString("c") != Math.Round(dFreight,4).ToString("c") ||
				lineItemMasterContainer.TotalLabor.ToString("c")   != dLabor.ToString ("c"))
			{
				// The quote receives tax and freight but no labor value; labor is kept only on the
				// container.
				oQuote.TotalSalesTax      = dTax;
				oQuote.TotalFreightCharges= dFreight;
				
				lineItemMasterContainer.TotalSalesTax  = dTax;
				lineItemMasterContainer.TotalFreight   = dFreight;
				lineItemMasterContainer.TotalLabor     = dLabor;
			}

			// The dealer freight total is compared against and stored in the quote's
			// TotalDealerSH, and dealer handling in TotalDealerH.
			double dTempDealerFreightCharges = dFreightDlr;
            double dTempDealerHandlingCharges = dHandlingDlr;

			// Any one of the five dealer values differing causes all five to be re-evaluated. An
			// overridden quote value keeps the stored figure on the quote and copies it to the
			// container. An override that differs from the computed figure therefore satisfies
			// this condition on every call and rewrites the same values.
			if (bReCalculateDlr ||
				oQuote.TotalDealerTax1.ToString("c") != dTax1Dlr.ToString("c") ||
				oQuote.TotalDealerTax2.ToString("c") != dTax2Dlr.ToString("c") ||
				oQuote.TotalDealerMisc.ToString("c") != dMiscDlr2.ToString("c") ||
				oQuote.TotalDealerSH.ToString("c"  ) != dTempDealerFreightCharges.ToString("c") ||
                oQuote.TotalDealerH.ToString("c"   ) != dTempDealerHandlingCharges.ToString("c"))
			{
				if (!oQuote.TotalDealerTax1OverRide)
				{
					oQuote.TotalDealerTax1 = dTax1Dlr;
					lineItemMasterContainer.TotalDealerTax1 = dTax1Dlr;
				}
				else
				{
					lineItemMasterContainer.TotalDealerTax1 = oQuote.TotalDealerTax1;
				}

				if (!oQuote.TotalDealerTax2OverRide)
				{
					oQuote.TotalDealerTax2 = dTax2Dlr;
					lineItemMasterContainer.TotalDealerTax2 = dTax2Dlr;
				}
				else
				{
					lineItemMasterContainer.TotalDealerTax2 = oQuote.TotalDealerTax2;
				}

				if (!oQuote.TotalDealerSHOverRide)
				{
					oQuote.TotalDealerSH = dTempDealerFreightCharges;
					lineItemMasterContainer.TotalDealerSH = dTempDealerFreightCharges;
				}
				else
				{
					lineItemMasterContainer.TotalDealerSH = oQuote.TotalDealerSH;
				}

				if (!oQuote.TotalDealerMiscOverRide)
				{
					oQuote.TotalDealerMisc = dMiscDlr2;
					lineItemMasterContainer.TotalDealerMiscl = dMiscDlr2;
				}
				else
				{
					lineItemMasterContainer.TotalDealerMiscl = oQuote.TotalDealerMisc;
				}

                if (!oQuote.TotalDealerHOverRide)
                {
                    oQuote.TotalDealerH = dTempDealerHandlingCharges;
                    lineItemMasterContainer.TotalDealerH = dTempDealerHandlingCharges;
                }
                else
                {
                    lineItemMasterContainer.TotalDealerH = oQuote.TotalDealerH;
                }
			}
		}
		
		/// <summary>
		/// Exits the whole application, not just this form.
		/// </summary>
		private void menuItemExit_Click(object sender, System.EventArgs e)
		{
			Application.Exit();
		}


		/// <summary>
		/// Shows the lead time that the configurator returns for the selected master's
		/// serialization; nothing happens when no master is returned.
		/// </summary>
		private void menuItemViewLeadTime_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, false, true);

			if (oLIM != null)
			{
                // The configurator class to load is taken from the selected master and set on the
                // clone of the selected PK version's struct.
                ConfiguratorStructPP oStruct = ((ConfiguratorStructPP) this.comboBoxPKVersion.SelectedItem).Clone();
                oStruct.ClassToLoad = oLIM.ConfiguratorClass;

				IConfigurator oConfigurator = CreateConfigurator(oStruct, oLIM.BrandID, false, oLIM, false);
				// The finally block releases the configurator even when serialization or
				// GetLeadTime throws; the exception is not caught here and still propagates.
				try
				{
					string sLIM       = oLIM.GetSerialization();

					MessageBox.Show(this, oConfigurator.GetLeadTime(sLIM), this.Text);
				}
				finally
				{
					ReleaseConfigurator(ref oConfigurator);

					AfterReleaseConfigurator();
				}
			}
		}


		/// <summary>
		/// Exports the form's current quote as a whole, not just the selected line.
		/// </summary>
		private void menuItemDXFExport_Click(object sender, System.EventArgs e)
		{
			ExportToDXF(this.oQuote);
		}


		private void menuItemViewDrawingXML_Click(object sender, System.EventArgs e)
		{
			// The drawing text is decoded from the master's SerializedDrawingPrimes stream by
			// GetUnitDrawing.
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, true, true);

			if (oLIM != null)
			{
				using (FormViewXML oForm = new FormViewXML(this.GetUnitDrawing(oLIM.SerializedDrawingPrimes), false, this.Icon))
				{
                    oForm.ShowDialog(this);
				}
			}
		}

		/// <summary>
		/// Reads an array of bytes from the input stream and creates a UTF8 encoded XML structure.
		/// </summary>
		/// <param name="Primes">An input stream containing a UTF8 encoded array of bytes.</param>
		/// <returns>A string representation of the provided bytes.</returns>
		private string GetUnitDrawing(Stream Primes)
		{
			// A null or empty stream yields an empty string rather than null, so the viewer always
			// receives text.
			string sXML = "";

			if (Primes != null && Primes.Length > 0)
			{
				Byte[] bPrimes = null;

				bPrimes = new Byte[Primes.Length];
  
				// The stream is rewound first so that bytes already consumed by an earlier read
				// are read again from the start.
				Primes.Position = 0;
  
				Primes.Read(bPrimes, 0, (int) Primes.Length);

				sXML = System.Text.Encoding.UTF8.GetString(bPrimes);
			}

			return sXML;
		}


		private void menuItemUnitTest_Click(object sender, System.EventArgs e)
		{
            // The unit test form is not opened when the selected brand is the all-brands entry.
            if (RestrictActionIfCurrentBrandIsAllBrandsEntry())
            {
                return;
            }

            // The shared PK data cache is handed over only when the first PK version in the combo
            // is selected; any other version gets null.
            PKDataCache oPKDataCache = this.comboBoxPKVersion.SelectedIndex == 0 ? this.m_oPKDataCache : null;
            // A brand ID of -1 is passed when no brand is selected.
            int iBrandID = -1;

            if (this.cboBrands.SelectedIndex > -1)
            {
                iBrandID = ((TormeVex.Brands.Brand)cboBrands.SelectedItem).BrandID;
            }

            CheckDBCache();

            using (formUnitTest oForm = new formUnitTest(oPKDataCache, m_oLoggedInUser, iBrandID, m_oAppObject, m_bAllBrandsAllowed, m_oProgrammingPoints, m_oToolsConfig))
			    {
				    oForm.Icon = this.Icon;
				    oForm.ShowDialog(this);
			    }

            // AfterReleaseConfigurator runs once the unit test dialog closes, after whatever
            // configurators that form used.
            AfterReleaseConfigurator();
            
        }
		
		private void menuItemCompareUnitTest_Click(object sender, System.EventArgs e)
		{
			// Both paths stay null unless both file dialogs end with OK, so cancelling either one
			// skips the comparison.
			string sA = null;
			string sB = null;

			OpenFileDialog of = new OpenFileDialog();
			of.CheckFileExists = true;
			of.Multiselect	   = false;
			of.Filter		   = Resources.Strings.FileOpenDiaglogFilterXmlAll;
			of.FilterIndex	   = 1;
			of.Title		   = Resources.Strings.SelectFirstFileToCompare;

			if (of.ShowDialog(this) == DialogResult.OK)
			{
				sA = of.FileName;

				// The same dialog is reused for the second file with a new title, so it keeps its
				// filter and last folder.
				of.Title = Resources.Strings.SelectSecondFileToCompare;
				
				if (of.ShowDialog(this) == DialogResult.OK)
				{
					sB = of.FileName;
				}
			}

			if (sA != null && sB != null)
			{
				using ( FormCompareTestResults oForm = new FormCompareTestResults (sA, sB))
				{
					oForm.ShowDialog(this);
				}
			}
		}

		private void menuItemViewPricing_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, true, true);

			if (oLIM != null)
			{
				// For each line item, lists its pricing modifiers and discounts as "name - value -
				// visible" under localized headings.
				StringBuilder sText = new StringBuilder();

				foreach (clsLineItem oLI in oLIM)
				{
					sText.AppendFormat(Resources.Strings.LineNumberHeading, oLI.Number);
					sText.AppendLine();
					sText.AppendLine(Resources.Strings.PricingModifiersHeading);
					
					foreach (clsNameValueVisible oNameValue in oLI.PricingModifiers)
					{
						sText.AppendFormat("{0} - {1} - {2}", oNameValue.DisplayName, oNameValue.Value, oNameValue.Visible);
						sText.AppendLine();
					}
					
					sText.AppendLine(Resources.Strings.DiscountsHeading);
					
					foreach (clsNameValueVisible oNameValue in oLI.Discounts)
					{
						sText.AppendFormat("{0} - {1} - {2}", oNameValue.DisplayName, oNameValue.Value, oNameValue.Visible);
						sText.AppendLine();
					}

					sText.AppendLine();
				}
				
				using ( FormViewXML oForm = new FormViewXML(sText.ToString(), false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}
		}


		private void menuItemViewDesc_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, true, true);

			if (oLIM != null)
			{
				StringBuilder sText = new StringBuilder();

				// Category lines share one format string that receives the category index 1 to 5
				// along with its value.
				foreach (clsLineItem oLI in oLIM)
				{
                    sText.AppendFormat(Resources.Strings.LineNumberHeading, oLI.Number);
                    sText.AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionProductCode, oLI.ProductCode).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionSeries, oLI.Series).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionFamily, oLI.Family).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionCategory, 1, oLI.Category1).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionCategory, 2, oLI.Category2).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionCategory, 3, oLI.Category3).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionCategory, 4, oLI.Category4).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionCategory, 5, oLI.Category5).AppendLine();
                    // The null-conditional operator lets a line without extra data print an empty
                    // description, since String.Format renders a null argument as empty text.
                    sText.AppendFormat(Resources.Strings.ViewDescriptionLongConfigDescription, oLI.ExtraDataClass?.LongConfigDesc).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionShortConfigDescription, oLI.ExtraDataClass?.ShortConfigDesc).AppendLine();
                    sText.AppendFormat(Resources.Strings.ViewDescriptionDescription, oLI.Description).AppendLine();

                    sText.AppendLine();
				}
				
				using ( FormViewXML oForm = new FormViewXML(sText.ToString(), false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}
		}


		private void menuItem14Copy_Click(object sender, System.EventArgs e)
		{
			// The four scaled-drawing handlers differ only in the first argument, true for the
			// Save items and false for the Copy items, and the scale of 0.25 or 0.125. The third
			// argument is 12 when iBackendType is 1 and 304.8 otherwise.
			if (iBackendType == 1)
			{
				ScaledDrawing(false, 0.25, 12);
			}
			else
			{
				ScaledDrawing(false, 0.25, 304.8);
			}
		}


		private void menuItem18Copy_Click(object sender, System.EventArgs e)
		{
			if (iBackendType == 1)
			{
				ScaledDrawing(false, 0.125, 12);
			}
			else
			{
				ScaledDrawing(false, 0.125, 304.8);
			}
		}


		private void menuItem18Save_Click(object sender, System.EventArgs e)
		{
			if (iBackendType == 1)
			{
				ScaledDrawing(true, 0.125, 12);
			}
			else
			{
				ScaledDrawing(true, 0.125, 304.8);
			}
		}


		private void menuItem14Save_Click(object sender, System.EventArgs e)
		{
			if (iBackendType == 1)
			{
				ScaledDrawing(true, 0.25, 12);
			}
			else
			{
				ScaledDrawing(true, 0.25, 304.8);
			}
		}

		private void menuItemViewUnitXML_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, true, true);

			if (oLIM != null)
			{
				// Shows the master's stored UnitConfiguration text as it is, without calling a
				// configurator.
				using ( FormViewXML oForm = new FormViewXML(oLIM.UnitConfiguration, false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}
		}


		private void menuItemCalculateRoutings_Click(object sender, System.EventArgs e)
		{
			// The master is shown as routings, so the configurator must be a
			// WindowAndDoorConfigurator; a failed cast or any later exception is reported in the
			// ErrorHandler dialog.
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, false, true);

			if (oLIM != null)
			{
                ConfiguratorStructPP oStruct = ((ConfiguratorStructPP) this.comboBoxPKVersion.SelectedItem).Clone();
                oStruct.ClassToLoad = oLIM.ConfiguratorClass;

				WindowAndDoorConfigurator oConfigurator = null;

				try 
				{
                    oConfigurator = (WindowAndDoorConfigurator) CreateConfigurator(oStruct, oLIM.BrandID, false, oLIM, false);
					string sLIM;

					switch (oConfigurator.WindowAndDoorConfiguratorType)
					{
						// A single unit is loaded from the master's serialization and its one
						// window group is shown. A sun room is rebuilt through GetRoom and each
						// wall is shown in turn. Other configurator types show nothing.
						case WindowAndDoorConfiguratorTypes.Single :
							sLIM	 = oLIM.GetSerialization();
							oConfigurator.LoadLineItemMaster(sLIM);
							ShowRoutings(oConfigurator.Windowgroup);
							break;

						case WindowAndDoorConfiguratorTypes.SunRoom :
                            SunRoom oSunRoom = (oConfigurator as SunRoomConfigurator).GetRoom(oLIM);

							foreach (AWindowGroup oWindowGroup in oSunRoom.Walls)
							{
								ShowRoutings(oWindowGroup);
							}
							break;
					}
				}
				catch (Exception err)
				{
					ErrorHandler oError = new ErrorHandler (err);
					oError.ShowDialog(this);
				}
				finally
				{
					// The configurator is released in finally even when creation or the cast
					// failed, in which case ReleaseConfigurator receives null.
					ReleaseConfigurator(ref oConfigurator);

                    AfterReleaseConfigurator();
                }
			}
		}

		/// <summary>
		/// Only the first mull window group's routings are shown, and nothing is shown when the
		/// list is null or empty.
		/// </summary>
		private void ShowRoutings(AWindowGroup windowGroup)
		{
			MullWindowGroupList mwgCollection = windowGroup.GetMullWindowGroups(true);

			if (mwgCollection != null &&  mwgCollection.Count != 0)
			{
				ArrayList marRoutings = mwgCollection[0].CalculateRoutings();

				using ( FormViewXML oForm = new FormViewXML(this.CalculateRoutingsXML(marRoutings), false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}		
		}

		private void mnuNewLineFromPPXFile_Click(object sender, System.EventArgs e)
		{
			// The import proceeds only when OnStartAction(false) reports that an action may start.
			if (!OnStartAction(false))
			{
				return;
			}

			string sFilename;
			string sPpXml = this.PromptToReadPpxFile(out sFilename);

			// A null result means the dialog was cancelled or the file could not be read or
			// unzipped; in the latter case the user has already been told.
			if (sPpXml != null)
			{
				this.NewLineFromPPX(sPpXml, false);
			}
		}

		private void mnuNewLineFromPPXClipboard_Click(object sender, System.EventArgs e)
		{
			if (!OnStartAction(false))
			{
				return;
			}

			// When the clipboard holds no data object or no text, a null string is passed on, and
			// NewLineFromPPX reports it as an invalid unit configuration.
			string sPpXml = (string)Clipboard.GetDataObject()?.GetData(typeof(string));
			this.NewLineFromPPX(sPpXml, true);
		}

		private string PromptToReadPpxFile(out string fileName)
		{
			using (OpenFileDialog ofd = new OpenFileDialog())
			{
				ofd.Filter = Resources.Strings.FileOpenDialogFilterPpxAll;
				ofd.FilterIndex = 1;
				ofd.RestoreDirectory = true;
				ofd.CheckFileExists = true;
				ofd.CheckPathExists = true;

				if (ofd.ShowDialog() == DialogResult.OK)
				{
					try
					{
						fileName = ofd.FileName;
						// The file is read as bytes and unzipped with cPassword; any failure is
						// shown with its message and falls through to the null return.
						return Zip.UnZipData(File.ReadAllBytes(ofd.FileName), cPassword);
					}
					catch (Exception ex)
					{
						MessageBox.Show(this, Resources.Strings.FailedToReadOrUnzipFile + Environment.NewLine + ex.Message);
					}
				}
			}

			// Reached on cancel or failure; fileName is reset here even if it was set just before
			// the read failed.
			fileName = null;
			return null;
		}

		private void NewLineFromPPX(string unitConfigXml, bool fromClipboard)
		{
			bool isSunRoom;
			int pkVersion;
			// The message names both accepted root elements, so the user sees what the XML must
			// start with.
			if (!this.TryReadUnitConfigAttributes(unitConfigXml, out isSunRoom, out pkVersion))
			{
				string message;
				if (fromClipboard)
				{
					message = Resources.Strings.InvalidUnitConfigurationClipboard;
				}
				else
				{
					message = Resources.Strings.InvalidUnitConfigurationFile;
				}
				MessageBox.Show(this, string.Format(message, WindowGroupElementName, SunRoomElementName));
				return;
			}
			// The new master starts with quantity 1 and the brand selected in the combo. Its
			// configurator class comes from the XML root: a sun room root gives SunRoom, otherwise
			// WindowAndDoor.
			clsLineItemMaster oNewLineItemMaster = new clsLineItemMaster(oQuote.NextLineItemMasterNumber);
			oNewLineItemMaster.Quantity = 1;
			oNewLineItemMaster.CallConfiguratorOnQtyChange = false;
			oNewLineItemMaster.BrandID = ((TormeVex.Brands.Brand)cboBrands.Items[cboBrands.SelectedIndex]).BrandID;
            oNewLineItemMaster.UnitConfiguration = unitConfigXml;
            oNewLineItemMaster.ConfiguratorClass = isSunRoom ? ConfiguratorClasses.SunRoom : ConfiguratorClasses.WindowAndDoor;

            ConfiguratorStructPP oStruct = ((ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem).Clone();
            oStruct.ClassToLoad = oNewLineItemMaster.ConfiguratorClass;

            // The selected PK version and the file's PKVersion attribute are always shown together
            // before editing; the file value is -1 when the attribute is absent.
            string versionCheckMessage = string.Format(Resources.Strings.UsingVersionVersusPpxVersion, oStruct.PKVersion, pkVersion);

            MessageBox.Show(this, versionCheckMessage, this.Text);

            IConfigurator oConfigurator = CreateConfigurator(oStruct, oNewLineItemMaster.BrandID, false, oNewLineItemMaster, false);
			
			ConfiguratorLineItemMasterParams oInputParameter = new ConfiguratorLineItemMasterParams();
			oInputParameter.LineItemMaster = oNewLineItemMaster;

			string sInputSerialization = oInputParameter.GetSerialization();

			bool success = false;
			try
			{
				// The configurator edits the serialized parameters in place. It is released
				// whether or not the edit succeeds, and a false result ends the import without
				// adding anything.
				success = oConfigurator.EditLineItemMaster(ref sInputSerialization);
			}
			finally
			{
				ReleaseConfigurator(ref oConfigurator);

				AfterReleaseConfigurator();
			}

			if (!success)
			{
				return;
			}

			// The edited master is reloaded from the returned serialization, so the object built
			// above is replaced. It is renumbered from the quote, given margin preferences, and
			// only then added to the quote and the line list.
			oInputParameter.LoadSerialization(sInputSerialization);
			oNewLineItemMaster				= oInputParameter.LineItemMaster;

			if (success && oNewLineItemMaster != null)   
			{
				oNewLineItemMaster.Number		= oQuote.NextLineItemMasterNumber;
				SetMarginPreferences(oQuote, oNewLineItemMaster);
				UpdateMargin(this.oQuote, oNewLineItemMaster);

				oQuote.AddLineItemMaster(oNewLineItemMaster);
				AddLineItem(oNewLineItemMaster);
			}
		}

		/// <summary>
		/// Succeeds only when the XML parses and its root element is the sun room or window group
		/// element. Parse errors are swallowed and reported as failure.
		/// </summary>
		private bool TryReadUnitConfigAttributes(string unitConfigXml, out bool isSunRoom, out int pkVersion)
		{
			isSunRoom = false;
			pkVersion = -1;
			bool success = false;
			if (!string.IsNullOrEmpty(unitConfigXml))
			{
				try
				{
					XmlDocument doc = new XmlDocument();
					doc.LoadXml(unitConfigXml);
					if (doc.DocumentElement != null)
					{
						isSunRoom = doc.DocumentElement.Name == SunRoomElementName;
						success = isSunRoom || doc.DocumentElement.Name == WindowGroupElementName;
						if (doc.DocumentElement.Attributes["PKVersion"] != null)
						{
							// A PKVersion attribute that is not an integer leaves pkVersion at 0,
							// because int.TryParse sets its result to zero on failure, while a
							// missing attribute keeps -1.
							int.TryParse(doc.DocumentElement.Attributes["PKVersion"].Value, out pkVersion);
						}
					}
				}
				catch
				{
				}
			}

			return success;
		}

		private void menuItemViewEmailXML_Click(object sender, EventArgs e)
		{
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, false, true);

			if (oLIM != null)
			{
                ConfiguratorStructPP oStruct = ((ConfiguratorStructPP) this.comboBoxPKVersion.SelectedItem).Clone();
                oStruct.ClassToLoad = oLIM.ConfiguratorClass;

                IConfigurator oConfigurator = CreateConfigurator(oStruct, oLIM.BrandID, false, oLIM, false);
				try
				{
					// The master is loaded into the configurator before EmailMessages is read, so
					// the messages reflect this master.
					string sLIM       = oLIM.GetSerialization();

					oConfigurator.LoadLineItemMaster(sLIM);

					using ( FormViewXML oForm = new FormViewXML(oConfigurator.EmailMessages, false, this.Icon))
					{
						oForm.ShowDialog(this);
					}
				}
				finally
				{
					ReleaseConfigurator(ref oConfigurator);

					AfterReleaseConfigurator();
				}
			}

		}

		private void menuItemPrefCounters_Click(object sender, System.EventArgs e)
		{
			// Performance counters can only be shown when oPPL exists; otherwise the user gets a
			// message instead of an empty viewer.
			if (oPPL != null)
			{
				using ( PerformanceListViewer oPerfCounterViewer = new PerformanceListViewer ( oPPL.GetSerialization() ) )
				{
					oPerfCounterViewer.Icon = this.Icon;
					oPerfCounterViewer.ShowDialog(this);
				}
			}
			else
			{
				MessageBox.Show(this, Resources.Strings.NoPerformanceCounters,
					this.Text);
			}
		}

		private void menuItemViewExtraData_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, true, true);
			
			if (oLIM != null)
			{
				StringBuilder sText = new StringBuilder();

				// Each line item's ExtraData is placed on its own line; GetAllLineItems is used
				// here instead of enumerating the master directly.
				foreach (clsLineItem oLI in oLIM.GetAllLineItems())
				{
					sText.AppendLine(oLI.ExtraData);
				}

				using ( FormViewXML oForm = new FormViewXML(sText.ToString(), false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}
		}

		private void menuItemViewLIMXML_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, true, true);
			
			if (oLIM != null)
			{
				using ( FormViewXML oForm = new FormViewXML(oLIM.GetSerialization(), false, this.Icon))
				{
					oForm.ShowDialog(this);
				}
			}
		}

		private void menuItemUnitType_Click(object sender, EventArgs e)
		{
			clsLineItem oLI = OnStartActionForSelectedLI(true);

			if (oLI != null)
			{
				using (SpecialOrderUnitTypes form = new SpecialOrderUnitTypes(this.Icon, oLI.ExtraData))
				{
					// The line item's ExtraData is replaced only when the unit type dialog closes
					// with OK.
					if (form.ShowDialog(this) == DialogResult.OK)
					{
						oLI.ExtraData = form.ExtraData;
					}
				}
			}
		}

		private void menuItemViewCustomLine_Click(object sender, EventArgs e)
		{
			clsLineItemMaster oLIM	= OnStartActionForSelectedLIM(true, true, true);
			
			if (oLIM != null)
			{
				StringBuilder sText = new StringBuilder();
				// The window counter is not reset per line item, so windows are numbered 1 to n
				// across the whole master. Lines without extra data or window data are skipped,
				// and an empty text is shown if none have any.
				int iWnd = 1;

				foreach (clsLineItem oLI in oLIM)
				{
					if (oLI.ExtraDataClass != null && oLI.ExtraDataClass.WindowExtraData != null)
					{
						foreach (WindowExtraData oWND in oLI.ExtraDataClass.WindowExtraData)
						{
							sText.AppendFormat(Resources.Strings.WindowNumberHeading, iWnd);
							sText.AppendLine();
							sText.AppendFormat(Resources.Strings.WindowCustom, oWND.Custom).AppendLine();
							sText.AppendFormat(Resources.Strings.WindowProductLine, oWND.ProductLine).AppendLine();
							sText.AppendLine();
							iWnd++;
						}
					}
				}
				using (FormViewXML form = new FormViewXML(sText.ToString(), false, this.Icon))
				{
					form.ShowDialog(this);
				}
			}
		}

		private void menuItemLoadPartConfig_Click(object sender, EventArgs e)
		{
			string sPartNumber = PromptForPartNumber(false);

			// A cancelled or empty part number ends the command; otherwise it is converted to a
			// quick code and a new line is created from it.
			if (sPartNumber == null || sPartNumber.Length == 0)
				return;

			string sQuickCode = PartNumber2QuickCode(sPartNumber);
			CreateNewLine(false, sQuickCode, false, null, null);
		}
        #endregion //end of Private Methods
	}
}
