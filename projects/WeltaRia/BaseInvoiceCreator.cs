/*
 * Turns one quotation line item and its line item master into display text held in the invoice
 * creator's members. SetupLineItem copies identity, weight, dates and notes straight from the line
 * item. It then formats costs, prices and savings as currency text, using "T.B.D." for
 * special-order units whose pricing is not yet set when the app configuration asks for it. It also
 * fills in measurements and configuration text from GetLineItemExtraData and
 * MeasurementConversion, produces a Base64 PNG picture, and builds dealer and customer price rows
 * for each pricing modifier. The method dereferences m_oAppConfig, m_oReportOptions and
 * m_oDataAccess without checking them first, so all three must be set before it runs.
 */
namespace WeltaRia
{
    using ZALDETIA.Anet;
    using TormeVex;
    using TormeVex.Apps;
    using TormeVex.ApplicationObject;
    using TormeVex.DealerVendor;
    using TormeVex.DualValue;
    using TormeVex.NameValue;
    using TormeVex.Navigation;
    using TormeVex.Quotation;
    using TormeVex.Reporting;
    using TormeVex.UI;
    using TormeVex.User;
    using TormeVex.WebExt;
    using ZALDETIA.Controls.RenderControl;
    using ZALDETIA.Controls.RenderControl.Primes;
    using ZALDETIA.Data;
    using ZALDETIA.IInvoiceCreator;
    using WeltaRia.Report;
    using ZALDETIA.ResourceSchedulingAPI;
    using ZALDETIA.WebServicesCommon.Helpers;
    using ZALDETIA.WebServicesCommon.WebServicesClasses;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;
    using System.Xml.Serialization;
    using static TormeVex.Quotation.clsLineItem;

    public partial class BaseInvoiceCreator : IInvoiceCreator
    {
        /// <summary>
        ///     Load data from line item master and quotation data to the line item.
        /// </summary>
        /// <param name="QuoteData">Quotation data</param>
        /// <param name="oLIM">line item master</param>
        /// <param name="oLI">line item</param>
        protected virtual void SetupLineItem(clsQuotation QuoteData, clsLineItemMaster oLIM, clsLineItem oLI)
        {
            // Set when the line item's stored image should be used rather than a rendered drawing;
            // it is read only once the drawing branch below has finished.
            bool bUseLineItemImageServer = false;

            // LinePrice starts at zero currency so it still has a value when
            // m_oReportOptions.LineItemPrices is off and the pricing block below is skipped.
            LinePrice = 0D.ToString("c");
            LineItemNumber = oLI.Number.ToString();
            LineItemName = oLI.LineItemName;
            LeadTime = oLI.LeadTime.ToString();
            Description = oLI.Description;
            Room = oLI.Room;
            Quantity = oLI.Quantity.ToString();
            ProductCode = oLI.ProductCode;
            Comment = oLI.Comment;
            SequenceID = oLI.SeqID.ToString();
            sLIDescriptionXML = oLI.DescriptionXML;
            LINotes = oLI.LINotes;
            // Total weight is unit weight times quantity; for example a weight of 12.5 and a
            // quantity of 4 give "50".
            LIWeight = Convert.ToString(oLI.Weight * oLI.Quantity);

            // True only when the TBD setting is anything but Disabled and the unit is a special
            // order whose special pricing has not been set. Every later "T.B.D." substitution in
            // this method keys off this flag.
            if (m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled &&
                                (oLI.SpecialOrderUnit && !oLI.SpecialUnitPricingSet))
                LineHasAnyTBDLines = true;
            else
                LineHasAnyTBDLines = false;

            // m_bShowCost chooses between real manufacturer cost and zero. Unpriced special orders
            // get "T.B.D." in both branches.
            if (m_bShowCost)
            {
                if (LineHasAnyTBDLines)
                {
                    // With a TBD line and any setting other than Disabled, both unit and extended
                    // cost print as "T.B.D." instead of an amount.
                    Cost = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." :
                        oLI.ManufacturerCost.ToString("c");
                    ExtendedCost = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." :
                        oLI.ManufacturerExtendedCost.ToString("c");
                }
                else
                {
                    Cost = oLI.ManufacturerCost.ToString("c");
                    ExtendedCost = oLI.ManufacturerExtendedCost.ToString("c");
                }
            }
            else
            {
                if (LineHasAnyTBDLines)
                {
                    // With cost hidden, an unpriced special order still shows "T.B.D." so it can
                    // be told apart from a genuine zero cost.
                    Cost = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." : 0D.ToString("c");
                    ExtendedCost = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." : 0D.ToString("c");
                }
                else
                {
                    // Cost hidden and pricing known: both cost fields show zero currency rather
                    // than being left blank.
                    Cost = 0D.ToString("c");
                    ExtendedCost = 0D.ToString("c");
                }
            }

            // A null project name, PO number or special-order document becomes an empty string, so
            // these members never hold null after this call.
            if (oLI == null || oLI.ProjectName == null)
                sLIProjectName = "";
            else
                sLIProjectName = oLI.ProjectName;

            if (oLI == null || oLI.PONumber == null)
                sLIPONumber = "";
            else
                sLIPONumber = oLI.PONumber;

            if (oLI == null || oLI.SpecialOrderChangesDocument == null)
                sSpecialOrderInstructions = "";
            else
                sSpecialOrderInstructions = oLI.SpecialOrderChangesDocument;

            // 0 means "Not Tested" and is checked first. -1 on both ratings means "Not
            // Calculated". Any other value prints as a number, so DPPositive -1 with DPNegative 5
            // prints "-1".
            if (oLI.DPPositive == 0)
                DPPositive = "Not Tested";
            else if (oLI.DPNegative == -1 && oLI.DPPositive == -1)
                DPPositive = "Not Calculated";
            else
                DPPositive = oLI.DPPositive.ToString();

            // Mirrors the positive rating with the same order of checks. DPNegative 0 with
            // DPPositive -1 gives "Not Tested", not "Not Calculated".
            if (oLI.DPNegative == 0)
                DPNegative = "Not Tested";
            else if (oLI.DPNegative == -1 && oLI.DPPositive == -1)
                DPNegative = "Not Calculated";
            else
                DPNegative = oLI.DPNegative.ToString();

            // Without a client SKU both SKU fields become empty strings rather than null.
            if (oLI.ClientSKU != null)
            {
                LIClientSKUNumber = oLI.ClientSKU.SKUNumber;
                LIClientSKUOverrideDescription = oLI.ClientSKU.OverrideDescription;
            }
            else
            {
                LIClientSKUNumber = string.Empty;
                LIClientSKUOverrideDescription = string.Empty;
            }
            // Every pricing field is reset here, before the optional LineItemPrices block. These
            // are instance members, so without the reset a line printed with prices hidden would
            // keep the figures set by the previous call.
            MarkupPct = 0D.ToString();
            MarkupAmt = 0D.ToString();
            FreightCharge = 0D.ToString("c");
            ExtendedPrice = 0D.ToString("c");
            DealerExtendedPrice = 0D.ToString("c");
            CustomerPrice = 0D.ToString("c");
            CustomerListPrice = 0D.ToString("c");
            ExtendedPromoSavings = 0D.ToString("c");
            SavingsPercentage = 0D.ToString();
            CustomerPromoText = string.Empty;
            DiscountPrice = 0D.ToString("c");
            TwoStepPrice = 0D.ToString("c");
            TwoStepExtendedPrice = 0D.ToString("c");
            DealerFreight = 0D.ToString("c");
            DealerHandling = 0D.ToString("c");
            DealerPackingCharge = 0D.ToString("c");
            DealerMisc = 0D.ToString("c");
            sLIFreightPct = 0D.ToString();
            sLILaborAmount = 0D.ToString();
            sLILaborPct = 0D.ToString();
            CustomerInstallPrice = 0D.ToString();
            DealerMarkupAmt = 0D.ToString("c");
            DealerMarkupPct = 0D.ToString();
            GrossMargin = 0D.ToString();
            Multiplier = 0D.ToString();
            // Override flags are stored as text, so the default here is "False".
            OverrideDealerPrice = false.ToString();
            OverrideCustomerPrice = false.ToString();
            UValue = string.Empty;
            DPRating = string.Empty;
            PackageName = string.Empty;
            PackageNumber = string.Empty;

            ShippingVolume = oLI.ShippingVolume.ToString();


            // PriceMods is read again further down to decide grouping and to build PriceModsCalc
            // and the parsable text. DiscountMods feeds ModGroup.Split.
            PriceMods = oLI.PricingModifiers;
            CostMods = oLI.CostMods;
            DiscountMods = oLI.Discounts;

            Limitations = oLI.Limitations;

            LineItemWarranties = oLI.Warranties;

            // DateTime.MinValue is treated as "no ship date", so an unset date never prints as the
            // minimum date.
            if (oLI.ShipDate != DateTime.MinValue)
                PlannedShipDate = oLI.ShipDate.ToShortDateString();
            else
                PlannedShipDate = "Planned Ship Date Not Set";

            // Unconfigured items use "EA". Any configured item takes the first extra field,
            // upper-cased, so its ExtraFields must hold at least one entry or the indexing throws.
            if (oLI.ConfiguratorType == ConfiguratorTypes.iNoConfig)
                UOM = "EA";
            else
                UOM = Convert.ToString(oLI.ExtraFields[0]).ToUpper();

            // PKNotes is cleared first because GeneratePKNotes receives it by ref.
            PKNotes = "";
            GeneratePKNotes(oLI, ref PKNotes);

            m_bSpecialOrderUnit = oLI.SpecialOrderUnit;

            // LIField1, 2, 3 and 9 default to zero currency because the pricing block below fills
            // them with amounts. The other custom fields default to empty text.
            LIField1 = 0D.ToString("c");
            LIField2 = 0D.ToString("c");
            LIField3 = 0D.ToString("c");
            LIField4 = string.Empty;
            LIField5 = string.Empty;
            LIField6 = string.Empty;
            LIField7 = string.Empty;
            LIField8 = string.Empty;
            LIField9 = 0D.ToString("c");
            LIField10 = string.Empty;
            LIField11 = string.Empty;
            LIField12 = string.Empty;
            LIField13 = string.Empty;
            LIField14 = string.Empty;
            LIField15 = string.Empty;
            LIField16 = string.Empty;
            LIField17 = string.Empty;
            LIField18 = string.Empty;
            LIField19 = string.Empty;
            LIField20 = string.Empty;
            LIFieldXML = string.Empty;
            // Backorder and manufacturing branch are reset here and set again after the pricing
            // block. A branch ID with no match therefore leaves an empty name.
            sLIBackorder = string.Empty;
            sLIManufacturingBranch = string.Empty;
             

            AppliedCustomerPromotionsList = oLI.AppliedCustomerPromotions;

            // The list is cleared before it is appended to, so it holds only this line's extra
            // fields.
            LIExtraFields.Clear();

            if (oLI != null)
            {
                if (oLI.ExtraFields != null)
                {
                    foreach (string text in oLI.ExtraFields) { LIExtraFields.Add(text); } // should already be in an array, but a loop is FASTER than converting arrays!
                }
            }

            m_sLICustomTextField1 = oLI.CustomTextField1;

            // The whole dealer and customer pricing section runs only when the report options ask
            // for line item prices. Otherwise the zero defaults above stand.
            if (m_oReportOptions.LineItemPrices)
            {
                // Six accumulators start at zero and are filled by ref in one call. The rest of
                // the block formats them instead of reading the line item's own price fields.
                double dInstallTotal = 0, dInstallCustomerTotal = 0, dNetDealerExtended = 0, dCustomerOverride = 0, dCustomerList = 0, dListPrice = 0;

                GetLineItemValueAddAmounts(oLI, ref dListPrice, ref dInstallTotal, ref dInstallCustomerTotal, ref dCustomerList, ref dCustomerOverride, ref dNetDealerExtended);

                if (LineHasAnyTBDLines)
                {

                    // LinePrice and ExtendedPrice go to "T.B.D." for any setting other than
                    // Disabled. The customer, two-step and dealer-extended fields below check for
                    // Show. A setting that is neither Disabled nor Show therefore hides the dealer
                    // figures but still prints the other amounts.
                    LinePrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." : dListPrice.ToString("c");
                    ExtendedPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled ? "T.B.D." : dNetDealerExtended.ToString("c");
                    CustomerPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD == SpecialOrderBeforePricingSetDisplayTBD.Show ? "T.B.D." : dCustomerOverride.ToString("c");
                    CustomerListPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD == SpecialOrderBeforePricingSetDisplayTBD.Show ? "T.B.D." : dCustomerList.ToString("c");
                    TwoStepPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD == SpecialOrderBeforePricingSetDisplayTBD.Show ? "T.B.D." : oLI.TwoStepPrice.ToString("c");
                    TwoStepExtendedPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD == SpecialOrderBeforePricingSetDisplayTBD.Show ? "T.B.D." : oLI.TwoStepExtendedPrice.ToString("c");
                    DealerExtendedPrice = m_oAppConfig.SpecialOrderBeforePricingSetDisplayTBD == SpecialOrderBeforePricingSetDisplayTBD.Show ? "T.B.D." : dInstallCustomerTotal.ToString("c");
                }
                else
                {
                    // Pricing is known, so every figure is formatted as currency and the promotion
                    // savings are worked out.
                    LinePrice = dListPrice.ToString("c");
                    // Extended savings are the per-unit gap times quantity; customer list 10,
                    // override 8 and quantity 3 give $6.00.
                    ExtendedPromoSavings = ((dCustomerList - dCustomerOverride) * oLI.Quantity).ToString("c");

                    // Sums the savings of every applied customer promotion. The sum is the
                    // numerator of the savings percentage.
                    double SecondaryCustomerSavings = 0;
                    foreach (AppliedCustomerPromotion appliedPromotion in oLI.AppliedCustomerPromotions)
                    {
                        SecondaryCustomerSavings += appliedPromotion.Savings;
                    }

                    // key problem: Savings of $.84 out of a customer list deal price of $7.8589 generated a percentage of 10.735% instead of the expected 10.6876%.
                    // this is caused by a bug in the rounding routines, so we'll avoid the bug by adding this code. 
                    if (dCustomerList < 10)
                        SecondaryCustomerSavings = Math.Round(SecondaryCustomerSavings, 3);

                    // Savings as a fraction of the customer list price. Only a positive result
                    // replaces the "0" default of SavingsPercentage.
                    double calcSaving = SecondaryCustomerSavings / dCustomerList;

                    if (calcSaving > 0)
                    {
                        // Rounding to four places and multiplying by 10000 gives the ratio in
                        // hundredths of a percent. Trailing zeros then pick the number of
                        // decimals: 0.25 gives "2500" and 0 decimals, 0.125 gives "1250" and 1,
                        // 0.0625 gives "625" and 2.
                        string thousandths = (Math.Round(calcSaving, 4) * 10000).ToString();
                        int coverPercent = 2;
                        if (thousandths.EndsWith("00"))
                            coverPercent = 0;
                        else if (thousandths.EndsWith("0"))
                            coverPercent = 1;
                        // Formats with the chosen "p" precision, giving for example "12.5%". The
                        // Replace removes the space some cultures put before the percent sign.
                        SavingsPercentage = calcSaving.ToString("p" + coverPercent.ToString()).Replace(" %", "%");
                    }

                    ExtendedPrice = dNetDealerExtended.ToString("c");
                    DealerExtendedPrice = dInstallCustomerTotal.ToString("c");

                    // The extended customer list is list price times quantity. CustomerPriceExt is
                    // passed as already formatted currency text built from the net dealer extended
                    // amount.
                    CustomerPromotionsInfoParam customerInfo = new CustomerPromotionsInfoParam()
                    {
                        CustomerListPriceExt = dCustomerList * oLI.Quantity,
                        CalcListPrice = dCustomerList,
                        CustomerPriceExt = dNetDealerExtended.ToString("c"),
                        Promotions = AppliedCustomerPromotionsList,
                        Quantity = Convert.ToDouble(oLI.Quantity)
                    };

                    // CustomerPromoText changes only when the translation reports success;
                    // otherwise it keeps the empty default set above.
                    if (TranslateCustomerPromotionText(customerInfo))
                        CustomerPromoText = customerInfo.PromotionDescription;

                    CustomerPrice = dCustomerOverride.ToString("c");
                    CustomerListPrice = dCustomerList.ToString("c");
                    TwoStepPrice = oLI.TwoStepPrice.ToString("c");
                    TwoStepExtendedPrice = oLI.TwoStepExtendedPrice.ToString("c");
                }

                // These markup, freight, labor and dealer fields are filled whether or not the
                // line is TBD.
                MarkupPct = oLI.MarkupPct.ToString();
                MarkupAmt = oLI.MarkupAmt.ToString();
                FreightCharge = oLI.FreightCharge.ToString("c");

                sLIFreightPct = oLI.FreightPct.ToString();
                sLILaborPct = oLI.LaborBucketPct.ToString();
                sLILaborAmount = oLI.LaborBucketAmt.ToString("C");
                DiscountPrice = dInstallTotal.ToString("c");
                DealerFreight = oLI.DealerFreight.ToString("c");
                DealerHandling = oLI.DealerHandling.ToString("c");
                DealerMarkupPct = oLI.DealerMarkupPct.ToString();
                DealerMarkupAmt = oLI.DealerMarkupAmt.ToString("c");

                // GrossMargin is derived from the markup percentage, passed as text. Multiplier is
                // one minus the markup, so 0.3 gives "0.7".
                GrossMargin = Pricing.MarkupPctToGrossMargin(oLI.MarkupPct.ToString());
                Multiplier = (1 - oLI.MarkupPct).ToString();

                OverrideDealerPrice = oLI.OverrideDealerPrice.ToString();
                OverrideCustomerPrice = oLI.OverrideCustomerPrice.ToString();
                PackageNumber = oLI.PackageNumber;
                PackageName = oLI.PackageName;

                // CustomerInstallPrice stays at its unformatted "0" default unless installation
                // charges exist.
                if (oLI.InstallationCharges.HasCharges())
                    CustomerInstallPrice = oLI.InstallationCharges.CustomerExtendedPrice(oLI, false).ToString("c");

                // A negative packing charge shows as zero. When the configuration includes
                // quantity, the charge is rounded to cents and multiplied, so 3 units at 12.50
                // give $37.50. Otherwise the unit charge prints as it is.
                if (oLI.PackingCharge < 0.0)
                    DealerPackingCharge = (0).ToString("c");
                else if ((m_oAppConfig != null) && m_oAppConfig.PackingChargeIncludeQuantity)
                    DealerPackingCharge = ((double)(oLI.Quantity * Math.Round(oLI.PackingCharge, 2))).ToString("c");
                else
                    DealerPackingCharge = oLI.PackingCharge.ToString("c");

                DealerMisc = oLI.DealerMisc.ToString("c");

                // LIField1 is the gap between net dealer extended and install customer total; 1200
                // minus 1000 gives $200.00. LIField2 and LIField3 hold the two terms and LIField9
                // the manufacturer price.
                double dLIField1 = dNetDealerExtended - dInstallCustomerTotal;
                LIField1 = dLIField1.ToString("c");
                LIField2 = dInstallCustomerTotal.ToString("c");
                LIField3 = dNetDealerExtended.ToString("c");
                LIField9 = oLI.ManufacturerPrice.ToString("c");

            }

            #region Optional Configurator Information
            // Placeholders only; both values are overwritten with the real configurator type and
            // master version after the drawings are built.
            ConfiguratorType = string.Empty;
            LIConfiguratorPKVersion = "0";
            #endregion

            sLIBackorder = oLI.Backordered.ToString();

            // Linear search of all shipping branches. The first branch whose ID equals the line's
            // manufacturing branch supplies the name, and the search stops there.
            foreach (ShippingBranch sb in m_oDataAccess.GetShippingBranches())
            {
                if (sb.ShippingBranchID == oLI.ManufacturingBranchID)
                {
                    sLIManufacturingBranch = sb.Name;
                    break;
                }
            }

            // The extra data object supplies the custom fields, configuration descriptions and
            // every measurement converted below.
            LineItemExtraData extraData = GetLineItemExtraData(oLI);
            ExtraFields = extraData.ExtraFields;
            CustomFields = extraData.CustomFieldCollection;

            ShortConfigDesc = extraData.ShortConfigDesc;
            LongConfigDesc = extraData.LongConfigDesc;
            UValue = extraData.UValue;
            DPRating = extraData.DPRating;
            sLongDescription = extraData.LongDescription;

            // Each width and height pair produces a converted display value and a raw value, both
            // returned by ref.
            PerformMeasurementConversionForDimension(
                extraData.RoughOpeningWidth,
                extraData.RoughOpeningHeight,
                ref RoughOpening, ref RoughOpeningRaw);

            PerformMeasurementConversionForDimension(
                extraData.FrameWidth,
                extraData.FrameHeight,
                ref FrameSize, ref FrameSizeRaw);

            PerformMeasurementConversionForDimension(
                 extraData.BrickmouldWidth,
                 extraData.BrickmouldHeight,
                 ref BrickmouldSize, ref BrickmouldSizeRaw);

            // The raw value is assigned before conversion, so if MeasurementConversion throws the
            // raw text is shown unchanged.
            try
            {
                OverallRORaw = extraData.OverallRO;
                OverallRO = MeasurementConversion(OverallRORaw);
            }
            catch
            {
                OverallRO = OverallRORaw;
            }

            OverallUnitSizeRaw = extraData.OverAllUnitSize;
            // A null or empty overall unit size skips conversion and leaves both display and raw
            // values empty.
            if (string.IsNullOrEmpty(OverallUnitSizeRaw))
            {
                OverallUnitSize = string.Empty; ;
                OverallUnitSizeRaw = string.Empty; ;
            }
            else
            {
                OverallUnitSize = MeasurementConversion(OverallUnitSizeRaw);
            }

            TipToTiptype = extraData.DecTipToTiptype;

            // Each dimension has its own try block, so one value that fails to convert keeps its
            // raw text without blanking the others.
            try
            {
                BrickmouldHeight = MeasurementConversion(extraData.DecBrickmouldHeight);
            }
            catch
            {
                BrickmouldHeight = extraData.DecBrickmouldHeight;
            }

            try
            {
                BrickmouldWidth = MeasurementConversion(extraData.DecBrickmouldWidth);
            }
            catch
            {
                BrickmouldWidth = extraData.DecBrickmouldWidth;
            }

            try
            {
                MasonryHeight = MeasurementConversion(extraData.DecMasonryHeight);
            }
            catch
            {
                MasonryHeight = extraData.DecMasonryHeight;
            }

            try
            {
                MasonryWidth = MeasurementConversion(extraData.DecMasonryWidth);
            }
            catch
            {
                MasonryWidth = extraData.DecMasonryWidth;
            }

            try
            {
                RoughOpeningHeight = MeasurementConversion(extraData.DecRoughOpeningHeight);
            }
            catch
            {
                RoughOpeningHeight = extraData.DecRoughOpeningHeight;
            }


            try
            {
                RoughOpeningWidth = MeasurementConversion(extraData.DecRoughOpeningWidth);
            }
            catch
            {
                RoughOpeningWidth = extraData.DecRoughOpeningWidth;
            }

            // The picture source is chosen in this order. First the stored image when the
            // configuration saves line item images. Next a drawing rendered from serialized
            // primes. Then the stored image again without the configuration check. Last an empty
            // picture. Each branch needs the PictureGraphic report option.
            if (m_oAppConfig != null && m_oAppConfig.SaveLineItemImage && oLI.Image != null && m_oReportOptions.PictureGraphic)
            {
                bUseLineItemImageServer = true;
            }
            else if (m_oReportOptions.PictureGraphic && (oLI.SerializedDrawingPrimesNative) != null)
            {
                // The current override path is saved here and put back in the finally block, so a
                // vendor path set for this line does not carry over into later renders.
                string sImageOverridePath = DrawRegion.RegionImage.ImageOverRidePath;

                try
                {
                    // The vendor image path applies only when dealer vendors are loaded and the
                    // master names a positive vendor ID. A null path leaves the current override
                    // in place.
                    if (m_lDealerVendors != null && m_lDealerVendors.Count > 0 && oLIM.DealerVendor.VendorID > 0)
                    {
                        DealerVendorDefinition dealerVendor = m_lDealerVendors.GetVendor(oLIM.DealerVendor.VendorID);

                        if (dealerVendor != null)
                        {
                            string vendorImagePath = dealerVendor.GetWindowAndDoorConfiguratorImagesPath();
                            if (vendorImagePath != null)
                            {
                                DrawRegion.RegionImage.ImageOverRidePath = vendorImagePath;
                            }
                        }
                    }

                    // Display flags come from the creator's LI settings. The Direct3D cache is
                    // passed by ref, so one cache serves every line rendered by this instance.
                    RenderDrawing RD = new RenderDrawing();
                    RD.HideTextPrimes = LIHideTextPrimes;
                    RD.WireOnly = LIWireOnly;
                    RD.BlackOnWhite = LIBlackOnWhite;
                    RD.UseDirect3DCache(ref m_oDirect3DCache);

                    try
                    {
                        // If the primes fail to convert, the message and stack trace go to
                        // error.log in the working directory. This StreamWriter constructor
                        // replaces the file's contents. Rendering then carries on.
                        RD.PrimeContainers = new PrimeConverter().ConvertStreamToPrimes(oLI.SerializedDrawingPrimes);
                    }
                    catch (Exception ex)
                    {
                        StreamWriter streamWiter = new StreamWriter("error.log");
                        streamWiter.WriteLine(ex.Message + ex.StackTrace);
                        streamWiter.Close();
                    }

                    RD.ImagePPI = ImagePPI;

                    // With scaled thumbnails, ScaleImage adjusts the scaling values and
                    // m_iResHeight and m_iResWidth by ref. Those two sizes then fix the bitmap
                    // dimensions used in both branches below.
                    if (bScaledThumbnails)
                    {

                        ImageScalingHeight = Scale;
                        ImageScalingWidth = Scale;
                        TormeVex.UI.ImageHelpers.ScaleImage(RD, bNoScale, fPictureHeight, fPictureWidth, ImagePPI, m_oAppConfig.ResolutionHeight, m_oAppConfig.ResolutionWidth,
                            ref ImageScalingHeight, ref ImageScalingWidth, ref m_iResHeight, ref m_iResWidth);
                    }

                    RD.HideDimensions = LIHideDimensions;

                    // A special unit drawing is converted from its own primes straight to Base64
                    // at the current resolution. Any failure is logged and leaves an empty
                    // picture.
                    if (oLI.SpecialUnitDrawingSet)
                    {
                        try
                        {
                            ArrayList primes = new PrimeConverter().ConvertStreamToPrimes(oLI.SpecialUnitDrawing);
                            PictureFile = new PrimeConverter().PrimesToBase64(primes, m_iResWidth, m_iResHeight);
                        }
                        catch (Exception ex)
                        {
                            StreamWriter streamWiter = new StreamWriter("error.log");
                            streamWiter.WriteLine(ex.Message + ex.StackTrace);
                            streamWiter.Close();
                            PictureFile = "";
                        }
                    }
                    else
                    {
                        try
                        {
                            // The render target is a bitmap of the current resolution. The drawing
                            // is painted onto it, saved as PNG into memory and Base64-encoded.
                            // Every disposable is released by its using block.
                            using (System.Drawing.Bitmap bmpReturn = new System.Drawing.Bitmap(m_iResWidth, m_iResHeight))
                            {
                                using (System.Drawing.Graphics graphicsImage = Graphics.FromImage(bmpReturn))
                                {
                                    RD.DrawOnMe(graphicsImage, bmpReturn.Width, bmpReturn.Height, true, RD.WireOnly);
                                    using (MemoryStream ms = new MemoryStream())
                                    {
                                        bmpReturn.Save(ms, ImageFormat.Png);
                                        // ToArray copies only the bytes written, so the Base64
                                        // string holds just the PNG data.
                                        PictureFile = Convert.ToBase64String(ms.ToArray());
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // A rendering failure is logged the same way and the picture is left
                            // empty rather than partial.
                            StreamWriter streamWiter = new StreamWriter("error.log");
                            streamWiter.WriteLine(ex.Message + ex.StackTrace);
                            streamWiter.Close();
                            PictureFile = "";
                        }
                    }
                }
                finally
                {
                    // Runs even when rendering throws, so the saved override path is always
                    // restored.
                    DrawRegion.RegionImage.ImageOverRidePath = sImageOverridePath;
                }
            }
            else if (oLI.Image != null && m_oReportOptions.PictureGraphic)
            {
                bUseLineItemImageServer = true;
            }
            else
                PictureFile = "";

            // The stored image is fitted to the current resolution and encoded as PNG Base64, the
            // same format as a rendered drawing.
            if (bUseLineItemImageServer)
            {
                using (Bitmap image = TormeVex.ImageHelpers.CreateFixedSizeImage(oLI.GetImage(), m_iResWidth, m_iResHeight))
                {
                    using (MemoryStream ms = new MemoryStream())
                    {
                        image.Save(ms, ImageFormat.Png);
                        PictureFile = Convert.ToBase64String(ms.ToArray());
                    }
                }

            }

            // Additional drawings are built only when the report option asks for them. An entry
            // marked Primary reuses the line's main serialized primes instead of its own.
            // Otherwise the field becomes an empty array, never null.
            if (oLI.AdditionalDrawings.Count > 0 && m_oReportOptions.RenderLIAdditionalDrawings)
            {
                List<InvoiceDrawing> invoiceDrawings = new List<InvoiceDrawing>();

                foreach (LineItemDrawing additionalDrawing in oLI.AdditionalDrawings)
                {
                    invoiceDrawings.Add(new InvoiceDrawing(
                        additionalDrawing.Primary ? oLI.SerializedDrawingPrimes : additionalDrawing.SerializedDrawingPrimes,
                        additionalDrawing.Name,
                        additionalDrawing.Windows,
                        LIHideDimensions,
                        LIHideTextPrimes,
                        LIWireOnly,
                        LIBlackOnWhite,
                        AdditionalDrawingWidth,
                        AdditionalDrawingHeight,
                        ref m_oDirect3DCache));
                }

                LIAdditionalDrawings = invoiceDrawings.ToArray();
            }
            else
                LIAdditionalDrawings = new InvoiceDrawing[0];

            // Replaces the placeholders set earlier with the line's configurator type and the
            // master's ProductKnowledgeVer.
            ConfiguratorType = oLI.ConfiguratorType.ToString();
            LIConfiguratorPKVersion = oLIM.ProductKnowledgeVer.ToString();

            // Both outputs are rebuilt from empty for each line; the parsable text is appended to
            // modifier by modifier.
            PriceModParsable = string.Empty;
            PriceModsCalc = new List<PriceModCalculated>();

            // With no pricing modifiers, a single "None" row carries the list price as price,
            // dealer price and customer price.
            if (oLI.PricingModifiers.Count <= 0)
            {
                var prClBs = new PriceModCalculated();
                prClBs.Name = "None";
                prClBs.Price = oLI.ListPrice.ToString();
                prClBs.DPrice = oLI.ListPrice.ToString();
                prClBs.CPrice = oLI.ListPrice.ToString();
                prClBs.Override = false.ToString();
                prClBs.Custom = false.ToString();
                PriceModsCalc.Add(prClBs);
            }

            // Grouping is decided in this order. A dealer price or discount override turns it off.
            // Otherwise the configuration decides. With no configuration, it turns on if any
            // modifier has a non-empty Grouper, and the loop stops at the first such modifier.
            bool grouped = false;
            if (oLI.OverrideDealerPrice || oLI.OverrideDealerDiscount)
            {
                grouped = false;
            }
            else if (m_oAppConfig != null)
            {
                grouped = m_oAppConfig.GroupPriceModsDiscounts;
            }
            else
            {
                for (int i = 0; !grouped && i < PriceMods.Count; ++i)
                {
                    clsNameValueVisible tempNVV = PriceMods[i];
                    grouped = tempNVV.Grouper != null && tempNVV.Grouper.Length > 0;
                }
            }

            Dictionary<string, ModGroup> modGroups = null;

            if (grouped)
            {
                clsNameValueVisible ungrouped = null;
                // Builds the modifier groups keyed by grouper text from the price modifiers and
                // discounts. The keys are used for the dealer price lookup below.
                modGroups = ModGroup.Split(PriceMods, DiscountMods, out ungrouped);
            }

            // Each modifier adds three lines to the parsable text. The first holds the name padded
            // to 30, the price, the customer value and the dealer value, separated by tabs. The
            // second holds the override and custom flags, and the third the display name padded to
            // 30.
            foreach (clsNameValueVisible nv in PriceMods)
            {
                var prClBs = new PriceModCalculated();
                PriceModParsable = PriceModParsable + nv.Name.PadRight(30) + "\t";
                prClBs.Name = nv.Name;
                PriceModParsable = PriceModParsable + Math.Round(nv.ValueD, 2) + "\t";
                prClBs.Price = nv.ValueD.ToString();
                String variableCustomerMod = null;
                // The customer value comes from the customer-base modifier with the same
                // SequenceID and a case-insensitive name match; the first match wins.
                foreach (clsNameValueVisible nvCust in oLI.PricingModifiersCustomerBase)
                {
                    if (nvCust.SequenceID == nv.SequenceID && nvCust.Name.Equals(nv.Name, StringComparison.OrdinalIgnoreCase))
                    {
                        variableCustomerMod = nvCust.ValueD.ToString();
                        break;
                    }
                }
                if (variableCustomerMod == null)
                {
                    try
                    {
                        // With no match, the customer share is scaled by CustomerPrice/ListPrice.
                        // For example, 50 * 900 / 1000 gives 45. A ListPrice of 0 uses the
                        // modifier value as it is.
                        variableCustomerMod = (oLI.ListPrice != 0 ? (((nv.ValueD) * oLI.CustomerPrice) / (oLI.ListPrice)) : nv.ValueD).ToString();
                    }
                    catch
                    {
                        variableCustomerMod = nv.ValueD.ToString();
                    }
                }
                // Only the parsable text is rounded to two places; CPrice keeps the full unrounded
                // value.
                PriceModParsable = PriceModParsable + (Convert.ToDouble(Math.Round(Convert.ToDouble(variableCustomerMod), 2))) + "\t";
                prClBs.CPrice = variableCustomerMod;
                String variableDealerMod = null;
                // Starts at the rounded modifier value. Both branches below replace it before it
                // is used.
                double tmpCalcPrice = Math.Round(nv.ValueD, 2);


                if (grouped)
                {
                    // A null grouper is looked up under the empty key. modGroups must hold that
                    // key, or the indexer throws.
                    string grouper = nv.Grouper;
                    if (grouper == null)
                        grouper = string.Empty;
                    tmpCalcPrice = modGroups[grouper].GetDealerPrice(nv);
                    variableDealerMod = tmpCalcPrice.ToString();
                }
                else
                {
                    try
                    {
                        // Without grouping, the dealer share is scaled by DealerPrice over
                        // ListPrice, so 50 at 800 out of 1000 gives 40. A ListPrice of 0 uses the
                        // modifier value as it is.
                        tmpCalcPrice = oLI.ListPrice != 0 ? ((nv.ValueD) * oLI.DealerPrice) / (oLI.ListPrice) : nv.ValueD;
                        variableDealerMod = tmpCalcPrice.ToString();
                    }
                    catch
                    {
                        variableDealerMod = nv.ValueD.ToString();
                    }
                }

                // The dealer value closes the first line of this modifier's text with a newline.
                PriceModParsable = PriceModParsable + (Convert.ToDouble(Math.Round(Convert.ToDouble(variableDealerMod), 2))) + "\n";
                prClBs.DPrice = variableDealerMod;
                prClBs.SequenceID = nv.SequenceID;
                prClBs.Override = nv.Override.ToString();
                PriceModParsable = PriceModParsable + (prClBs.Override) + "\t";
                prClBs.Custom = nv.Custom.ToString();
                PriceModParsable = PriceModParsable + (prClBs.Custom) + "\n";
                prClBs.DisplayName = nv.DisplayName;
                PriceModParsable = PriceModParsable + nv.DisplayName.PadRight(30) + "\n";

                // CustomerPrice on the row is set only when a customer modifier with exactly the
                // same display name (case-sensitive) exists; the first one found is used.
                if (oLI.PricingModifiersCustomer != null)
                {
                    var customPriceMod = oLI.PricingModifiersCustomer.Where(pmc => pmc.DisplayName.Equals(prClBs.DisplayName)).FirstOrDefault();
                    if (customPriceMod != null)
                    {
                        prClBs.CustomerPrice = customPriceMod.ValueD.ToString();
                    }
                }

                PriceModsCalc.Add(prClBs);
            }

            // Additional charges and install line modifications are loaded per line by LineItemID
            // and replace the previous line's values.
            m_oLineItemAdditionalCharges = m_oDataAccess.GetLineItemAdditionalChargesByLineItemID(oLI.LineItemID);
            m_oLineItemInstallLineModifications = m_oDataAccess.GetLineItemInstallLineModification(oLI.LineItemID);

            // add the retentions data
            if (oLI.Retentions.Count > 0)
            {
                // An empty retentions list is stored as null rather than as an empty collection;
                // held items below follow the same rule.
                LIRetentions = oLI.Retentions;
            }
            else
                LIRetentions = null;

            // Add the Held Items
            if (oLI.HeldItems.HasItems())
            {
                LIHeldItems = oLI.HeldItems;
            }
            else
                LIHeldItems = null;
            // add the install charges data
            if (oLI.InstallationCharges != null && oLI.InstallationCharges.HasCharges())
            {
                // The width and height overrides use NaN to mean "not set". With NaN the rough
                // opening dimension of the line item is shown instead.
                LIInstallationCharges = oLI.InstallationCharges;

                if (Double.IsNaN(LIInstallationCharges.WidthOverride) == true)
                {
                    InstallationChargeLineItemWidth = oLI.RoughOpeningWidth.ToString();
                }
                else
                {
                    InstallationChargeLineItemWidth = LIInstallationCharges.WidthOverride.ToString();
                }

                if (Double.IsNaN(LIInstallationCharges.HeightOverride) == true)
                {
                    InstallationChargeLineItemHeight = oLI.RoughOpeningHeight.ToString();
                }
                else
                {
                    InstallationChargeLineItemHeight = LIInstallationCharges.HeightOverride.ToString();
                }

                // Every dealer and customer installation total, including the quote discount
                // totals, is stored as currency text.
                InstallChargesLIDealerLaborTotal = LIInstallationCharges.DealerLaborTotal.ToString("c");
                InstallChargesLIDealerMaterialTotal = LIInstallationCharges.DealerMaterialTotal.ToString("c");
                InstallChargesLIDealerLaborTaxTotal = LIInstallationCharges.DealerLaborTaxTotal.ToString("c");
                InstallChargesLIDealerMaterialTaxTotal = LIInstallationCharges.DealerMaterialTaxTotal.ToString("c");
                InstallChargesLIDealerTaxTotal = LIInstallationCharges.DealerTaxTotal.ToString("c");
                InstallChargesLIDealerPreTaxTotal = LIInstallationCharges.DealerPreTaxTotal.ToString("c");
                InstallChargesLIDealerTotal = LIInstallationCharges.DealerTotal.ToString("c");
                InstallChargesLICustomerLaborTotal = LIInstallationCharges.CustomerLaborTotal.ToString("c");
                InstallChargesLICustomerMaterialTotal = LIInstallationCharges.CustomerMaterialTotal.ToString("c");
                InstallChargesLICustomerLaborTaxTotal = LIInstallationCharges.CustomerLaborTaxTotal.ToString("c");
                InstallChargesLICustomerMaterialTaxTotal = LIInstallationCharges.CustomerMaterialTaxTotal.ToString("c");
                InstallChargesLICustomerTaxTotal = LIInstallationCharges.CustomerTaxTotal.ToString("c");
                InstallChargesLICustomerPreTaxTotal = LIInstallationCharges.CustomerPreTaxTotal.ToString("c");
                InstallChargesLICustomerTotal = LIInstallationCharges.CustomerTotal.ToString("c");
                InstallChargesLICustomerQuoteDiscountTotal = LIInstallationCharges.GetCustomerQuoteDiscountTotal().ToString("c");
                InstallChargesLIDealerQuoteDiscountTotal = LIInstallationCharges.GetDealerQuoteDiscountTotal().ToString("c");
            }
            else
            {
                // Without charges, the install fields become null or empty strings, not "$0.00".
                LIInstallationCharges = null;
                InstallationChargeLineItemWidth = string.Empty;
                InstallationChargeLineItemHeight = string.Empty;
                InstallChargesLIDealerLaborTotal = string.Empty;
                InstallChargesLIDealerMaterialTotal = string.Empty;
                InstallChargesLIDealerLaborTaxTotal = string.Empty;
                InstallChargesLIDealerMaterialTaxTotal = string.Empty;
                InstallChargesLIDealerTaxTotal = string.Empty;
                InstallChargesLIDealerPreTaxTotal = string.Empty;
                InstallChargesLIDealerTotal = string.Empty;
                InstallChargesLICustomerLaborTotal = string.Empty;
                InstallChargesLICustomerMaterialTotal = string.Empty;
                InstallChargesLICustomerLaborTaxTotal = string.Empty;
                InstallChargesLICustomerMaterialTaxTotal = string.Empty;
                InstallChargesLICustomerTaxTotal = string.Empty;
                InstallChargesLICustomerPreTaxTotal = string.Empty;
                InstallChargesLICustomerTotal = string.Empty;
                InstallChargesLICustomerQuoteDiscountTotal = string.Empty;
                InstallChargesLIDealerQuoteDiscountTotal = string.Empty;
            }

            LineItemCancelled = oLI.Canceled;
            LIEligibleForExtendedWarranty = oLI.ExtendedInstallWarranty.ToString();
            LISpecialOrderCustomField1 = string.IsNullOrEmpty(oLI.SpecialOrderCustomField1) ? string.Empty : oLI.SpecialOrderCustomField1;
            // An empty second custom field defaults to "False" text, while the first defaults to
            // an empty string.
            LISpecialOrderCustomField2 = string.IsNullOrEmpty(oLI.SpecialOrderCustomField2) ? false.ToString() : oLI.SpecialOrderCustomField2;

            // Touch times are filled only when a touch-time configuration exists, is enabled, and
            // is not excluded from printed reports.
            if (m_oAppConfig.TouchTimeConfiguration != null && m_oAppConfig.TouchTimeConfiguration.Enabled && !m_oAppConfig.ExcludeTouchTimesInPrintedReports)
            {
                // Every array is sized to the touch-time count. The index i advances in step with
                // the foreach, so slot i matches the i-th touch time.
                int i = 0;
                int iSize = oLI.TouchTimes.Count;
                Service = new string[iSize];
                Component = new string[iSize];
                Problem = new string[iSize];
                ReasonCode = new string[iSize];
                Type = new string[iSize];
                NoCharge = new string[iSize];
                CrewSize = new string[iSize];
                SkillLevel = new string[iSize];
                Qty = new string[iSize];
                MultiplybyLineQty = new string[iSize];
                EstimatedTime = new string[iSize];
                Complete = new string[iSize];
                TouchTime_Cost = new string[iSize];
                TouchTime_TotalTime = new string[iSize];
                TouchTime_TotalCost = new string[iSize];

                // Runs after the arrays are allocated and before the loop below writes its
                // columns.
                CalculateTouchTimesValues(QuoteData, oLI);

                foreach (LineItemTouchTime timeSchedule in oLI.TouchTimes)
                {
                    // QID stays 0 when there is no data access or no matching relationship, which
                    // makes the estimated time "0".
                    int QID = 0;
                    TouchTimeRelationshipList QIDList = new TouchTimeRelationshipList();
                    if (m_oDataAccess != null)
                    {
                        // Relationships are looked up by component, service and problem. Only the
                        // first match supplies the touch time whose Time is used.
                        QIDList = m_oDataAccess.GetTouchTimeRelationships(timeSchedule.ComponentID, timeSchedule.ServiceID, timeSchedule.ProblemID, 0);
                        if (QIDList.Count > 0)
                        {
                            QID = m_oDataAccess.GetTouchTime(QIDList[0].TouchTimeID).Time;
                        }
                    }
                    Type[i] = timeSchedule.RateType.ToString();
                    NoCharge[i] = timeSchedule.NoCharge.ToString();
                    CrewSize[i] = timeSchedule.CrewSize.ToString();
                    SkillLevel[i] = timeSchedule.SkillLevel.ToString();
                    Qty[i] = timeSchedule.Quantity.ToString();
                    MultiplybyLineQty[i] = timeSchedule.MultiplyByLineQty.ToString();

                    // Estimated time is that touch time's Time multiplied by the quantity; 15 and
                    // 3 give "45".
                    EstimatedTime[i] = (QID * timeSchedule.Quantity).ToString();
                    Complete[i] = timeSchedule.Complete.ToString();
                    i++;
                }
            }
        }
    }
}
