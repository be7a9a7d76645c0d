/*
 * Saves and loads the installation charges attached to a quote's line items, the charges' price
 * ranges, and per-line width and height overrides. On the save path, the public
 * SaveLineLevelInstallationCharges passes a connection and transaction from
 * m_oRetry.ExecuteWithRetry to its private overload, and clears the Dirty flags only after that
 * call returns. The private overload writes the dirty charges, then any dimension overrides, then,
 * under several conditions, the line master hash code and the quote's last server update, all in
 * that one transaction. InstallationChargeRangesSave replaces a charge's ranges on a caller's
 * connection and transaction. The two loaders read rows for one quote inside retry calls, pair
 * them with LineItemIDs, and attach them to line items found in childLineMapping.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
				
		/// <summary>
		/// Replaces every stored range of installCharge. It deletes all InstallationRanges rows
		/// with its ChargeID, then calls InstallationRangeSave once per material range and once per
		/// labor range. Everything runs on the caller's connection and transaction and nothing is
		/// committed here, so the delete and the inserts succeed or roll back together with the
		/// caller's other writes. If both range lists are empty, the charge ends up with no range
		/// rows.
		/// </summary>
		private void InstallationChargeRangesSave(TormeVex.InstallationCharge installCharge, System.Data.SqlClient.SqlConnection sqlConn, System.Data.SqlClient.SqlTransaction trans)
		{
			// Deleting first makes this a full replacement. A range removed from MaterialRanges or
			// LaborRanges also leaves the table, and saving the same charge twice does not
			// duplicate rows.
			using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("DELETE FROM InstallationRanges WHERE ChargeID = @ChargeID", sqlConn, trans))
			{
				command.Parameters.AddWithValue("@ChargeID", installCharge.ChargeID);
				command.ExecuteNonQuery();
			}

			// One command with a fixed parameter set is built once for all ranges. Each loop pass
			// only overwrites parameter values and executes again, so each range costs one round
			// trip and no new command objects.
			using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("InstallationRangeSave", sqlConn, trans))
			{
				command.CommandType = System.Data.CommandType.StoredProcedure;

				System.Data.SqlClient.SqlParameter idParam = new System.Data.SqlClient.SqlParameter("@ChargeID", System.Data.SqlDbType.BigInt);
				// ChargeID is set once because every range written here belongs to the same
				// charge.
				idParam.Value = installCharge.ChargeID;
				command.Parameters.Add(idParam);

				// The range type is not set per range. It is assigned once before each loop, so
				// every row written by a loop carries that loop's type.
				System.Data.SqlClient.SqlParameter typeParam = new System.Data.SqlClient.SqlParameter("@RangeType", System.Data.DbType.Int32);
				command.Parameters.Add(typeParam);
				System.Data.SqlClient.SqlParameter minBoundParam = new System.Data.SqlClient.SqlParameter("@MinimumBound", System.Data.DbType.Decimal);
				command.Parameters.Add(minBoundParam);
				System.Data.SqlClient.SqlParameter maxBoundParam = new System.Data.SqlClient.SqlParameter("@MaximumBound", System.Data.DbType.Decimal);
				command.Parameters.Add(maxBoundParam);
				System.Data.SqlClient.SqlParameter customerParam = new System.Data.SqlClient.SqlParameter("@CustomerPrice", System.Data.SqlDbType.Money);
				command.Parameters.Add(customerParam);
				System.Data.SqlClient.SqlParameter dealerParam = new System.Data.SqlClient.SqlParameter("@DealerPrice", System.Data.SqlDbType.Money);
				command.Parameters.Add(dealerParam);
		
				// Material ranges are written first, all tagged MATERIAL, then labor ranges, all
				// tagged LABOR. The quote loader sorts ranges back into the two lists by this
				// stored type. Example: two material ranges and one labor range give three
				// executions, the first two with MATERIAL and the last with LABOR.
				typeParam.Value = TormeVex.InstallationRangeTypes.MATERIAL;
				foreach (TormeVex.InstallationRange range in installCharge.MaterialRanges)
				{
					// All four values come from the current range. Each one is reassigned on every
					// pass, so no value carries over from the previous range.
					minBoundParam.Value = range.MinimumBound;
					maxBoundParam.Value = range.MaximumBound;
					dealerParam.Value = range.DealerPrice;
					customerParam.Value = range.CustomerPrice;
					command.ExecuteNonQuery();
				}

				// The type switches before the labor loop starts, so no labor row is ever written
				// with the material tag.
				typeParam.Value = TormeVex.InstallationRangeTypes.LABOR;
				foreach (TormeVex.InstallationRange range in installCharge.LaborRanges)
				{
					minBoundParam.Value = range.MinimumBound;
					maxBoundParam.Value = range.MaximumBound;
					dealerParam.Value = range.DealerPrice;
					customerParam.Value = range.CustomerPrice;
					command.ExecuteNonQuery();
				}
			}
		}
		
        /// <summary>
        /// Public entry point for saving one line item's installation charges. The database work
        /// runs inside m_oRetry.ExecuteWithRetry, which supplies the connection and transaction to
        /// the private overload. If that call throws, the clearing loop below is never reached, so
        /// the charges stay dirty and a later save writes them again. On success, every charge in
        /// the list has Dirty set to false, including charges that were already clean.
        /// </summary>
        public override void SaveLineLevelInstallationCharges(System.Guid LineItemID, TormeVex.Quotation.ChargeList InstallationCharges, bool UpdateLIMHashCode, System.Guid LineItemMasterID, string HashCode, System.Guid QuoteID)
            {
                // Wrap in execute with retry.
                this.m_oRetry.ExecuteWithRetry((conn, trans) => SaveLineLevelInstallationCharges(LineItemID, InstallationCharges, UpdateLIMHashCode, LineItemMasterID, HashCode, QuoteID, conn, trans));

                // Dirty is cleared only once the whole save has completed.
                foreach (TormeVex.Quotation.Charge oChg in InstallationCharges)
                {
                    oChg.Dirty = false;
                }
            }

        /// <summary>
        /// Writes one line item's installation data on the given connection and transaction, in
        /// this order: each dirty charge through the stored procedure
        /// InstallationLineLevelChargesSave, then the list's width and height overrides, then, if
        /// charges were written, the line master hash code and the quote's last server update. It
        /// never reads or clears Dirty beyond the check, so every attempt by the retry wrapper
        /// starts from the same set of dirty charges.
        /// </summary>
        private void SaveLineLevelInstallationCharges(System.Guid LineItemID, TormeVex.Quotation.ChargeList InstallationCharges, bool UpdateLIMHashCode, System.Guid LineItemMasterID, string HashCode, System.Guid QuoteID, System.Data.SqlClient.SqlConnection pplusConn, System.Data.SqlClient.SqlTransaction trans)
        {
            System.Data.SqlClient.SqlCommand oCmd = null;
            // Stays false until the first dirty charge has been executed. It is the only link
            // between the charge loop and the hash code step at the end.
            bool changes = false;

            // This command and its parameter set are built once and reused for every dirty charge
            // in the loop below.
            oCmd = new System.Data.SqlClient.SqlCommand("InstallationLineLevelChargesSave", pplusConn, trans);
            oCmd.CommandType = System.Data.CommandType.StoredProcedure;

            // Defaults
            oCmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            // The four override price parameters keep 0.0 for every charge this command writes.
            // Unlike the parameters added after them, no Charge value is assigned to them in the
            // loop.
            oCmd.Parameters.AddWithValue("@OverrideDealerPrice", 0.0M);
            oCmd.Parameters.AddWithValue("@OverrideCustomerPrice", 0.0M);
            oCmd.Parameters.AddWithValue("@OverriddenDealerPrice", 0.0M);
            oCmd.Parameters.AddWithValue("@OverriddenCustomerPrice", 0.0M);

            // From here on, each parameter is created with an explicit SqlDbType and no value. The
            // loop fills in all of them for each dirty charge before executing, so every execution
            // sends a complete set.
            System.Data.SqlClient.SqlParameter prmChargeID = new System.Data.SqlClient.SqlParameter("@ChargeID", System.Data.SqlDbType.BigInt);
            oCmd.Parameters.Add(prmChargeID);

            System.Data.SqlClient.SqlParameter prmUserContext = new System.Data.SqlClient.SqlParameter("@UserContext", System.Data.SqlDbType.Int);
            oCmd.Parameters.Add(prmUserContext);

            System.Data.SqlClient.SqlParameter prmPriceType = new System.Data.SqlClient.SqlParameter("@PriceType", System.Data.SqlDbType.Int);
            oCmd.Parameters.Add(prmPriceType);

            System.Data.SqlClient.SqlParameter prmIsOverrideCharge = new System.Data.SqlClient.SqlParameter("@IsOverrideCharge", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmIsOverrideCharge);

            System.Data.SqlClient.SqlParameter prmDiscountable = new System.Data.SqlClient.SqlParameter("@Discountable", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmDiscountable);

            System.Data.SqlClient.SqlParameter prmListPrice = new System.Data.SqlClient.SqlParameter("@ListPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmListPrice);

            System.Data.SqlClient.SqlParameter prmDealerPrice = new System.Data.SqlClient.SqlParameter("@DealerPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerPrice);

            System.Data.SqlClient.SqlParameter prmCustomerPrice = new System.Data.SqlClient.SqlParameter("@CustomerPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmCustomerPrice);

            System.Data.SqlClient.SqlParameter prmMarkupPct = new System.Data.SqlClient.SqlParameter("@MarkupPct", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmMarkupPct);

            System.Data.SqlClient.SqlParameter prmMarkupAmt = new System.Data.SqlClient.SqlParameter("@MarkupAmt", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmMarkupAmt);

            System.Data.SqlClient.SqlParameter prmDealerMarkupPct = new System.Data.SqlClient.SqlParameter("@DealerMarkupPct", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerMarkupPct);

            System.Data.SqlClient.SqlParameter prmDealerMarkupAmt = new System.Data.SqlClient.SqlParameter("@DealerMarkupAmt", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerMarkupAmt);

            System.Data.SqlClient.SqlParameter prmTax1 = new System.Data.SqlClient.SqlParameter("@Tax1", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTax1);

            System.Data.SqlClient.SqlParameter prmTax2 = new System.Data.SqlClient.SqlParameter("@Tax2", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTax2);

            System.Data.SqlClient.SqlParameter prmTax3 = new System.Data.SqlClient.SqlParameter("@Tax3", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTax3);

            System.Data.SqlClient.SqlParameter prmTax4 = new System.Data.SqlClient.SqlParameter("@Tax4", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTax4);

            System.Data.SqlClient.SqlParameter prmDealerExtendedPrice = new System.Data.SqlClient.SqlParameter("@DealerExtendedPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerExtendedPrice);

            System.Data.SqlClient.SqlParameter prmCustomerExtendedPrice = new System.Data.SqlClient.SqlParameter("@CustomerExtendedPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmCustomerExtendedPrice);

            System.Data.SqlClient.SqlParameter prmCustomerIsTaxable = new System.Data.SqlClient.SqlParameter("@CustomerIsTaxable", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmCustomerIsTaxable);

            System.Data.SqlClient.SqlParameter prmDealerIsTaxable = new System.Data.SqlClient.SqlParameter("@DealerIsTaxable", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmDealerIsTaxable);

            // The generic @Quantity parameter carries the customer-side quantity
            // (CustomerChargeQuantity, assigned below). The dealer-side quantity has its own
            // @DealerQuantity parameter.
            System.Data.SqlClient.SqlParameter prmQuantity = new System.Data.SqlClient.SqlParameter("@Quantity", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmQuantity);

            System.Data.SqlClient.SqlParameter prmLastEditDate = new System.Data.SqlClient.SqlParameter("@LastEditDate", System.Data.SqlDbType.DateTime);
            oCmd.Parameters.Add(prmLastEditDate);

            System.Data.SqlClient.SqlParameter prmCreateDate = new System.Data.SqlClient.SqlParameter("@CreateDate", System.Data.SqlDbType.DateTime);
            oCmd.Parameters.Add(prmCreateDate);

            System.Data.SqlClient.SqlParameter prmDealerTaxSelection = new System.Data.SqlClient.SqlParameter("@DealerTaxSelection", System.Data.SqlDbType.Int);
            oCmd.Parameters.Add(prmDealerTaxSelection);

            System.Data.SqlClient.SqlParameter prmCustomerTaxSelection = new System.Data.SqlClient.SqlParameter("@CustomerTaxSelection", System.Data.SqlDbType.Int);
            oCmd.Parameters.Add(prmCustomerTaxSelection);

            System.Data.SqlClient.SqlParameter prmApplyMarkups = new System.Data.SqlClient.SqlParameter("@ApplyMarkups", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmApplyMarkups);

            System.Data.SqlClient.SqlParameter prmApplyDealerMarkups = new System.Data.SqlClient.SqlParameter("@ApplyDealerMarkups", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmApplyDealerMarkups);

            System.Data.SqlClient.SqlParameter prmTotalDealerPrice = new System.Data.SqlClient.SqlParameter("@TotalDealerPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTotalDealerPrice);

            System.Data.SqlClient.SqlParameter prmTotalCustomerPrice = new System.Data.SqlClient.SqlParameter("@TotalCustomerPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmTotalCustomerPrice);

            System.Data.SqlClient.SqlParameter prmInvoiceable = new System.Data.SqlClient.SqlParameter("@Invoiceable", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmInvoiceable);

            System.Data.SqlClient.SqlParameter prmNeedsIntegration = new System.Data.SqlClient.SqlParameter("@NeedsIntegration", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmNeedsIntegration);

            // Deletion is sent as an ordinary flag through the same procedure rather than as a
            // separate delete. The loader later filters out line-level rows whose Deleted is 1.
            System.Data.SqlClient.SqlParameter prmDeleted = new System.Data.SqlClient.SqlParameter("@Deleted", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmDeleted);

            System.Data.SqlClient.SqlParameter prmDealerChargeType = new System.Data.SqlClient.SqlParameter("@DealerChargeType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmDealerChargeType);

            System.Data.SqlClient.SqlParameter prmDealerMaterialType = new System.Data.SqlClient.SqlParameter("@DealerMaterialType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmDealerMaterialType);

            System.Data.SqlClient.SqlParameter prmDealerMaterialPrice = new System.Data.SqlClient.SqlParameter("@DealerMaterialPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerMaterialPrice);

            System.Data.SqlClient.SqlParameter prmDealerMaterialPercent = new System.Data.SqlClient.SqlParameter("@DealerMaterialPercent", System.Data.SqlDbType.Decimal);
            oCmd.Parameters.Add(prmDealerMaterialPercent);

            System.Data.SqlClient.SqlParameter prmDealerMaterialUsesChargeQty = new System.Data.SqlClient.SqlParameter("@DealerMaterialUsesChargeQty", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmDealerMaterialUsesChargeQty);

            System.Data.SqlClient.SqlParameter prmDealerLaborType = new System.Data.SqlClient.SqlParameter("@DealerLaborType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmDealerLaborType);

            System.Data.SqlClient.SqlParameter prmDealerLaborPrice = new System.Data.SqlClient.SqlParameter("@DealerLaborPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmDealerLaborPrice);

            System.Data.SqlClient.SqlParameter prmDealerLaborPercent = new System.Data.SqlClient.SqlParameter("@DealerLaborPercent", System.Data.SqlDbType.Decimal);
            oCmd.Parameters.Add(prmDealerLaborPercent);

            System.Data.SqlClient.SqlParameter prmDealerLaborUsesChargeQty = new System.Data.SqlClient.SqlParameter("@DealerLaborUsesChargeQty", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmDealerLaborUsesChargeQty);

            System.Data.SqlClient.SqlParameter prmDealerQuantityType = new System.Data.SqlClient.SqlParameter("@DealerQuantityType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmDealerQuantityType);

            System.Data.SqlClient.SqlParameter prmDealerQuantity = new System.Data.SqlClient.SqlParameter("@DealerQuantity", System.Data.SqlDbType.Decimal);
            oCmd.Parameters.Add(prmDealerQuantity);

            System.Data.SqlClient.SqlParameter prmCustomerChargeType = new System.Data.SqlClient.SqlParameter("@CustomerChargeType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmCustomerChargeType);

            System.Data.SqlClient.SqlParameter prmCustomerMaterialType = new System.Data.SqlClient.SqlParameter("@CustomerMaterialType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmCustomerMaterialType);

            System.Data.SqlClient.SqlParameter prmCustomerMaterialPrice = new System.Data.SqlClient.SqlParameter("@CustomerMaterialPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmCustomerMaterialPrice);

            System.Data.SqlClient.SqlParameter prmCustomerMaterialPercent = new System.Data.SqlClient.SqlParameter("@CustomerMaterialPercent", System.Data.SqlDbType.Decimal);
            oCmd.Parameters.Add(prmCustomerMaterialPercent);

            System.Data.SqlClient.SqlParameter prmCustomerMaterialUsesChargeQty = new System.Data.SqlClient.SqlParameter("@CustomerMaterialUsesChargeQty", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmCustomerMaterialUsesChargeQty);

            System.Data.SqlClient.SqlParameter prmCustomerLaborType = new System.Data.SqlClient.SqlParameter("@CustomerLaborType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmCustomerLaborType);

            System.Data.SqlClient.SqlParameter prmCustomerLaborPrice = new System.Data.SqlClient.SqlParameter("@CustomerLaborPrice", System.Data.SqlDbType.Money);
            oCmd.Parameters.Add(prmCustomerLaborPrice);

            System.Data.SqlClient.SqlParameter prmCustomerLaborPercent = new System.Data.SqlClient.SqlParameter("@CustomerLaborPercent", System.Data.SqlDbType.Decimal);
            oCmd.Parameters.Add(prmCustomerLaborPercent);

            System.Data.SqlClient.SqlParameter prmCustomerLaborUsesChargeQty = new System.Data.SqlClient.SqlParameter("@CustomerLaborUsesChargeQty", System.Data.SqlDbType.Bit);
            oCmd.Parameters.Add(prmCustomerLaborUsesChargeQty);

            System.Data.SqlClient.SqlParameter prmCustomerQuantityType = new System.Data.SqlClient.SqlParameter("@CustomerQuantityType", System.Data.SqlDbType.TinyInt);
            oCmd.Parameters.Add(prmCustomerQuantityType);

            // The charge and category names are also written to the line-level row. The loader
            // reads those copies back as OriginalChargeName and OriginalCategoryName, next to the
            // names joined from the charge and category tables.
            System.Data.SqlClient.SqlParameter prmChargeName = new System.Data.SqlClient.SqlParameter("@ChargeName", System.Data.SqlDbType.VarChar);
            oCmd.Parameters.Add(prmChargeName);

            System.Data.SqlClient.SqlParameter prmCategoryName = new System.Data.SqlClient.SqlParameter("@CategoryName", System.Data.SqlDbType.VarChar);
            oCmd.Parameters.Add(prmCategoryName);

            // Only dirty charges reach the database; clean charges are skipped and do not set
            // changes. Example: in a list of three charges with only the second dirty, the
            // procedure runs once and changes becomes true.
            foreach (TormeVex.Quotation.Charge oChg in InstallationCharges)
            {
                if (oChg.Dirty)
                {
                    // Every parameter created above receives a value here, so nothing from the
                    // previous charge leaks into this execution.
                    prmChargeID.Value = oChg.ChargeID;
                    prmUserContext.Value = oChg.UserContext;
                    prmPriceType.Value = oChg.PriceType;
                    prmIsOverrideCharge.Value = oChg.IsOverrideCharge;
                    prmDiscountable.Value = oChg.Discountable;
                    prmListPrice.Value = oChg.ListPrice;
                    prmDealerPrice.Value = oChg.DealerPrice;
                    prmCustomerPrice.Value = oChg.CustomerPrice;
                    prmMarkupPct.Value = oChg.MarkupPct;
                    prmMarkupAmt.Value = oChg.MarkupAmt;
                    prmDealerMarkupPct.Value = oChg.DealerMarkupPct;
                    prmDealerMarkupAmt.Value = oChg.DealerMarkupAmt;
                    prmTax1.Value = oChg.Tax1;
                    prmTax2.Value = oChg.Tax2;
                    prmTax3.Value = oChg.Tax3;
                    prmTax4.Value = oChg.Tax4;
                    prmDealerExtendedPrice.Value = oChg.DealerExtendedPrice;
                    prmCustomerExtendedPrice.Value = oChg.CustomerExtendedPrice;
                    prmCustomerIsTaxable.Value = oChg.CustomerIsTaxable;
                    prmDealerIsTaxable.Value = oChg.DealerIsTaxable;
                    // The customer quantity goes to @Quantity, while DealerChargeQuantity goes to
                    // @DealerQuantity further down.
                    prmQuantity.Value = oChg.CustomerChargeQuantity;
                    prmLastEditDate.Value = oChg.LastEditDate;
                    prmCreateDate.Value = oChg.CreateDate;
                    prmDealerTaxSelection.Value = oChg.DealerTaxSelection;
                    prmCustomerTaxSelection.Value = oChg.CustomerTaxSelection;
                    prmApplyMarkups.Value = oChg.ApplyMarkups;
                    prmApplyDealerMarkups.Value = oChg.ApplyDealerMarkups;
                    prmTotalDealerPrice.Value = oChg.TotalDealerPrice;
                    prmTotalCustomerPrice.Value = oChg.TotalCustomerPrice;
                    prmInvoiceable.Value = oChg.Invoiceable;
                    prmNeedsIntegration.Value = oChg.NeedsIntegration;
                    prmDeleted.Value = oChg.Deleted;
                    prmDealerChargeType.Value = oChg.DealerChargeType;
                    prmDealerMaterialType.Value = oChg.DealerMaterialType;
                    prmDealerMaterialPrice.Value = oChg.DealerMaterialPrice;
                    prmDealerMaterialPercent.Value = oChg.DealerMaterialPercent;
                    prmDealerMaterialUsesChargeQty.Value = oChg.DealerMaterialUsesChargeQty;
                    prmDealerLaborType.Value = oChg.DealerLaborType;
                    prmDealerLaborPrice.Value = oChg.DealerLaborPrice;
                    prmDealerLaborPercent.Value = oChg.DealerLaborPercent;
                    prmDealerLaborUsesChargeQty.Value = oChg.DealerLaborUsesChargeQty;
                    prmDealerQuantityType.Value = oChg.DealerQuantityType;
                    prmDealerQuantity.Value = oChg.DealerChargeQuantity;
                    prmCustomerChargeType.Value = oChg.CustomerChargeType;
                    prmCustomerMaterialType.Value = oChg.CustomerMaterialType;
                    prmCustomerMaterialPrice.Value = oChg.CustomerMaterialPrice;
                    prmCustomerMaterialPercent.Value = oChg.CustomerMaterialPercent;
                    prmCustomerMaterialUsesChargeQty.Value = oChg.CustomerMaterialUsesChargeQty;
                    prmCustomerLaborType.Value = oChg.CustomerLaborType;
                    prmCustomerLaborPrice.Value = oChg.CustomerLaborPrice;
                    prmCustomerLaborPercent.Value = oChg.CustomerLaborPercent;
                    prmCustomerLaborUsesChargeQty.Value = oChg.CustomerLaborUsesChargeQty;
                    prmCustomerQuantityType.Value = oChg.CustomerQuantityType;
                    prmChargeName.Value = oChg.ChargeName;
                    // A null or empty category name is sent as a single space rather than as null
                    // or an empty string. Example: a CategoryName of "" is written as " ", and
                    // "Doors" is written unchanged.
                    prmCategoryName.Value = string.IsNullOrEmpty(oChg.CategoryName) ? " " : oChg.CategoryName;

                    oCmd.ExecuteNonQuery();
                    // Dirty is cleared by the public entry point after the whole save completes, so
                    // a retried attempt writes every dirty charge again.
                    // This records that at least one charge was written. It gates the hash code
                    // and last-server-update step below, so a save with no dirty charges leaves
                    // both untouched.
                    changes = true;
                }
            }

            // NaN marks an override that is not set. The override procedure runs when at least one
            // dimension is set, and it runs whether or not any charge was dirty. Example: width
            // 12.5 with height NaN sends only @LineItemID and @WidthOverride.
            if (!double.IsNaN(InstallationCharges.WidthOverride) || !double.IsNaN(InstallationCharges.HeightOverride))
            {
                // A new command replaces oCmd here; the charge command and its parameters are not
                // used again after the loop.
                oCmd = new System.Data.SqlClient.SqlCommand("LineItemInstallationChargeDimensionOverridesSave", pplusConn, trans);
                oCmd.CommandType = System.Data.CommandType.StoredProcedure;

                oCmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@LineItemID", LineItemID));
                // A dimension that is not set is left out of the parameter list entirely, not sent
                // as null, so the procedure receives only the dimensions that carry values.
                if (!double.IsNaN(InstallationCharges.WidthOverride))
                {
                    oCmd.Parameters.AddWithValue("@WidthOverride", InstallationCharges.WidthOverride);
                }
                if (!double.IsNaN(InstallationCharges.HeightOverride))
                {
                    oCmd.Parameters.AddWithValue("@HeightOverride", InstallationCharges.HeightOverride);
                }

                oCmd.ExecuteNonQuery();
            }

            // All four conditions must hold: at least one charge was written, the caller asked for
            // the update, the master ID is not Guid.Empty, and HashCode is non-empty. A save that
            // writes only dimension overrides therefore never touches the hash code or the last
            // server update.
            if (changes && UpdateLIMHashCode && LineItemMasterID != System.Guid.Empty && !string.IsNullOrEmpty(HashCode))
            {
                // Update the Line Master Hash Code
                oCmd = new System.Data.SqlClient.SqlCommand("UpdateLIMHashCode", pplusConn, trans);
                oCmd.CommandType = System.Data.CommandType.StoredProcedure;

                oCmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
                oCmd.Parameters.AddWithValue("@HashCode", HashCode);

                // The hash code is written before the last server update, and both run in the same
                // transaction as the charges, so they commit together with the charge rows.
                oCmd.ExecuteNonQuery();

                // Update the Last Server Update
                oCmd = new System.Data.SqlClient.SqlCommand("UpdateLastServerUpdate", pplusConn, trans);
                oCmd.CommandType = System.Data.CommandType.StoredProcedure;

                // The time comes from GetServerTime on the same connection and transaction. It is
                // formatted with the invariant culture as "yyyy-MM-dd HH:mm:ss", so the string
                // does not depend on the current thread culture and drops fractional seconds.
                oCmd.Parameters.AddWithValue("@LastServerUpdate", this.GetServerTime(pplusConn, trans).ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture));
                oCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                // This method's name is recorded as the source of the last server update.
                oCmd.Parameters.AddWithValue("@AdditionalDetail", "SaveLineLevelInstallationCharges");

                oCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Loads the installation charges of every line item in quote QuoteID and places them on
        /// line items in childLineMapping. It makes two separate reads, each in its own retry call:
        /// first the charges, each paired with its LineItemID, then the ranges of those charges
        /// keyed by ChargeID. Ranges are attached in memory, and each charge is then added to its
        /// line item's InstallationCharges. Rows whose line item is not in the mapping are
        /// discarded.
        /// </summary>
        private void LoadQuoteLineLevelInstallationCharges(System.Guid QuoteID, System.Collections.Generic.Dictionary<System.Guid, LineItemMetaData> childLineMapping)
        {
            System.Collections.Generic.List<System.Tuple<System.Guid, TormeVex.Quotation.Charge>> liCharges = null;
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                // The list is recreated inside the lambda, so a retried attempt starts empty
                // instead of appending to rows from a failed partial read.
                liCharges = new System.Collections.Generic.List<System.Tuple<System.Guid, TormeVex.Quotation.Charge>>();

                using (System.Data.SqlClient.SqlCommand command = conn.CreateCommand())
                {
                    // The LEFT JOINs keep a line-level row even when its master charge or that
                    // charge's category is missing; ChargeName and CategoryName then come back
                    // null, while the row's own copies are returned as OriginalChargeName and
                    // OriginalCategoryName. Rows with Deleted equal to 1 are excluded, and ORDER
                    // BY createdate makes each line receive its charges in creation order.
                    command.CommandText = "SELECT liic.ChargeID,liic.UserContext,liic.PriceType,liic.IsOverrideCharge,liic.Discountable,liic.ListPrice,liic.DealerPrice,liic.CustomerPrice,liic.MarkupPct,liic.MarkupAmt,liic.DealerMarkupPct,liic.DealerMarkupAmt,liic.Tax1,liic.Tax2,liic.Tax3,liic.Tax4,liic.DealerExtendedPrice,liic.CustomerExtendedPrice,liic.CustomerIsTaxable,liic.DealerIsTaxable,liic.Quantity,liic.CreateDate,liic.LastEditDate,liic.DealerTaxSelection,liic.CustomerTaxSelection,liic.ApplyMarkups,liic.ApplyDealerMarkups,liic.TotalDealerPrice,liic.TotalCustomerPrice,liic.Invoiceable,liic.NeedsIntegration,liic.Deleted,ichg.ChargeName,icat.CategoryName,liic.DealerChargeType,liic.DealerMaterialType,liic.DealerMaterialPrice,liic.DealerMaterialPercent,liic.DealerMaterialUsesChargeQty,liic.DealerLaborType,liic.DealerLaborPrice,liic.DealerLaborPercent,liic.DealerLaborUsesChargeQty,liic.DealerQuantityType,liic.DealerQuantity,liic.CustomerChargeType,liic.CustomerMaterialType,liic.CustomerMaterialPrice,liic.CustomerMaterialPercent,liic.CustomerMaterialUsesChargeQty,liic.CustomerLaborType,liic.CustomerLaborPrice,liic.CustomerLaborPercent,liic.CustomerLaborUsesChargeQty,liic.CustomerQuantityType,liic.ChargeName AS OriginalChargeName,liic.CategoryName AS OriginalCategoryName,li.LineItemID FROM LineItemInstallationCharges liic WITH (NOLOCK) LEFT JOIN InstallationChargesV2 as ichg WITH (NOLOCK) ON liic.ChargeID = ichg.InstallationChargeID LEFT JOIN InstallationCategories icat WITH (NOLOCK) ON ichg.CategoryID = icat.ID INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = liic.LineItemID INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID WHERE LIM.QuoteID = @QuoteID AND liic.Deleted <> 1 ORDER BY liic.createdate";
                    // The class-wide CommandTimeOut applies to this read.
                    command.CommandTimeout = CommandTimeOut;
                    command.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (System.Data.SqlClient.SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The LineItemID is kept beside the charge so the charge can be placed
                            // on its line only after both reads have finished.
                            System.Guid lineItemID = (System.Guid)reader["LineItemID"];

                            liCharges.Add(new System.Tuple<System.Guid, TormeVex.Quotation.Charge>(lineItemID, this.ReadLineItemInstallationCharge(reader)));
                        }
                    }
                }
            });

            // When the quote has no live line-level charges, the range query is skipped entirely.
            if (liCharges.Count > 0)
            {
                System.Collections.Generic.List<System.Tuple<int, TormeVex.InstallationRange>> ranges = null;
                this.m_oRetry.ExecuteWithRetry(conn =>
                {
                    // As with the charge list, recreating the list inside the lambda keeps a
                    // retried attempt from adding duplicate ranges.
                    ranges = new System.Collections.Generic.List<System.Tuple<int, TormeVex.InstallationRange>>();

                    using (System.Data.SqlClient.SqlCommand command = conn.CreateCommand())
                    {
                        // The subquery has no Deleted filter, so it also returns ranges of charges
                        // that were excluded above. Those ranges find no loaded charge in the
                        // matching loop and are dropped. ORDER BY MinimumBound means ranges are
                        // appended to each charge's lists in ascending lower bound.
                        command.CommandText = "SELECT " + string.Format(LINE_ITEM_INSTALLATION_RANGE_COLUMNS, "IR.") + ",IR.ChargeID FROM InstallationRanges IR WITH (NOLOCK) WHERE IR.ChargeID IN (SELECT LIIC.ChargeID FROM LineItemInstallationCharges LIIC WITH (NOLOCK) INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIIC.LineItemID INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID WHERE LIM.QuoteID = @QuoteID) ORDER BY IR.MinimumBound";
                        command.CommandTimeout = CommandTimeOut;
                        command.Parameters.AddWithValue("@QuoteID", QuoteID);

                        using (System.Data.SqlClient.SqlDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The ChargeID column is read as the key that the matching loop
                                // compares against each loaded charge's ChargeID.
                                int chargeID = System.Convert.ToInt32(reader["ChargeID"]);

                                ranges.Add(new System.Tuple<int, TormeVex.InstallationRange>(chargeID, this.ReadInstallationRange(reader)));
                            }
                        }
                    }
                });

                // Every range is compared with every loaded charge, so the work grows as ranges
                // times charges. Example: 3 ranges and 4 charges make 12 comparisons. A matched
                // range whose type is neither LABOR nor MATERIAL is added to neither list.
                foreach (var range in ranges)
                {
                    foreach (var liCharge in liCharges)
                    {
                        if (liCharge.Item2.ChargeID == range.Item1)
                        {
                            if (range.Item2.Type == TormeVex.InstallationRangeTypes.LABOR)
                            {
                                liCharge.Item2.LaborRanges.Add(range.Item2);
                            }
                            else if (range.Item2.Type == TormeVex.InstallationRangeTypes.MATERIAL)
                            {
                                liCharge.Item2.MaterialRanges.Add(range.Item2);
                            }

                            // The range is attached to every loaded charge with a matching
                            // ChargeID.
                        }
                    }
                }
            }

            // The final loop appends charges in the order they were read. A charge whose
            // LineItemID has no entry in childLineMapping is skipped without error.
            foreach (var liCharge in liCharges)
            {
                LineItemMetaData lineItemMetaData;
                if (childLineMapping.TryGetValue(liCharge.Item1, out lineItemMetaData))
                {
                    lineItemMetaData.LineItemObject.InstallationCharges.Add(liCharge.Item2);
                }
            }
        }

        /// <summary>
        /// Loads the width and height overrides stored for the line items of quote QuoteID and
        /// applies them to the InstallationCharges of matching line items in childLineMapping. The
        /// rows are read inside one retry call and applied only after the read finishes.
        /// </summary>
        private void LoadQuoteLineLevelInstallationChargeDimensionOverrides(System.Guid QuoteID, System.Collections.Generic.Dictionary<System.Guid, LineItemMetaData> childLineMapping)
        {
            // The list is initialised here and again inside the lambda. It is never null after the
            // call, and a retried attempt starts from an empty list.
            var liInstallationChargeDimensionOverrides = new System.Collections.Generic.List<System.Tuple<System.Guid, double?, double?>>();
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                liInstallationChargeDimensionOverrides = new System.Collections.Generic.List<System.Tuple<System.Guid, double?, double?>>();

                using (System.Data.SqlClient.SqlCommand command = conn.CreateCommand())
                {
                    // The column list is formatted with the LIICDO. prefix. Its first two columns
                    // are read by position as width and height below, and LineItemID is appended
                    // last.
                    command.CommandText = "SELECT " + string.Format(LINE_ITEM_INSTALLATION_CHARGE_DIMENSION_OVERRIDES_COLUMNS, "LIICDO.") + ",LI.LineItemID FROM LineItemInstallationChargeDimensionOverrides LIICDO WITH (NOLOCK) INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIICDO.LineItemID INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID WHERE LIM.QuoteID = @QuoteID";
                    command.CommandTimeout = CommandTimeOut;
                    command.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (System.Data.SqlClient.SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            double? widthOverride = null;
                            double? heightOverride = null;

                            // A DBNull column stays null; any other value is read as decimal and
                            // converted to double. Example: a stored width of 12.5 becomes 12.5,
                            // and a null height stays null.
                            if (reader[0] != System.DBNull.Value)
                            {
                                widthOverride = System.Convert.ToDouble(reader.GetDecimal(0));
                            }
                            if (reader[1] != System.DBNull.Value)
                            {
                                heightOverride = System.Convert.ToDouble(reader.GetDecimal(1));
                            }

                            // The line item key is read by name rather than position because it
                            // follows the formatted column list.
                            System.Guid lineItemID = (System.Guid)reader["LineItemID"];

                            liInstallationChargeDimensionOverrides.Add(new System.Tuple<System.Guid, double?, double?>(lineItemID, widthOverride, heightOverride));
                        }
                    }
                }
            });

            foreach (var liInstallationChargeDimensionOverride in liInstallationChargeDimensionOverrides)
            {
                LineItemMetaData lineItemMetaData;
                // Override rows for line items not in the mapping are ignored.
                if (childLineMapping.TryGetValue(liInstallationChargeDimensionOverride.Item1, out lineItemMetaData))
                {
                    // Only dimensions that have values are assigned. A null leaves the property's
                    // existing value in place, and the save path treats that value as unset when
                    // it is NaN.
                    if (liInstallationChargeDimensionOverride.Item2.HasValue)
                    {
                        lineItemMetaData.LineItemObject.InstallationCharges.WidthOverride = liInstallationChargeDimensionOverride.Item2.Value;
                    }
                    if (liInstallationChargeDimensionOverride.Item3.HasValue)
                    {
                        lineItemMetaData.LineItemObject.InstallationCharges.HeightOverride = liInstallationChargeDimensionOverride.Item3.Value;
                    }
                }
            }
        }
    }
}
