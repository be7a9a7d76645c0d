/*
 * Saves and loads installation charges and their price ranges through SQL Server stored procedures
 * and one inline DELETE. Public entry points either open their own connection from
 * sDataBaseLocation or, for the line-level save, take a connection the caller has already opened
 * so several writes can share it. The private helpers always take the caller's open connection.
 * When read, ranges are split by type into material and labor lists. When written, every range row
 * of the charge is deleted and the lists are inserted again. The line-level save writes only
 * charges flagged dirty, then may store dimension overrides and refresh a hash code and the
 * quote's last-server-update stamp.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using Quote = TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        public override void DeleteInstallationCharges(InstallationChargeList deletedCharges)
        {
            // The connection is disposed when the using block ends, even if a delete throws. No
            // transaction wraps the loop, so deletes that ran before a failing one stay done.
            using (SqlConnection sqlConn = new SqlConnection(sDataBaseLocation))
            {
                sqlConn.Open();
                using (SqlCommand sqlCmd = new SqlCommand())
                {
                    sqlCmd.Connection = sqlConn;

                    sqlCmd.CommandText = "InstallationChargesDelete";
                    sqlCmd.CommandType = CommandType.StoredProcedure;

                    SqlParameter prmID = new SqlParameter("@ID", DbType.Int32);
                    sqlCmd.Parameters.Add(prmID);

                    foreach (InstallationCharge installCharge in deletedCharges)
                    {
                        // A ChargeID of zero or less is skipped, so charges without a positive ID
                        // send no delete.
                        if (installCharge.ChargeID > 0)
                        {
                            prmID.Value = installCharge.ChargeID;
                            sqlCmd.ExecuteNonQuery();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills the charge's MaterialRanges and LaborRanges from InstallationRangesForChargeGet,
        /// keyed by its ChargeID, on the caller's open connection. Rows are appended to the
        /// existing lists, so a second call on the same charge without clearing them adds the rows
        /// again. Convert.ToDecimal throws on a DBNull column, so every bound and price column must
        /// hold a value.
        /// </summary>
        private void InstallationRangesForChargeGet(InstallationCharge installCharge, SqlConnection sqlConn)
        {
            using (SqlCommand sqlCmd = new SqlCommand("InstallationRangesForChargeGet", sqlConn))
            {
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.Parameters.AddWithValue("@ChargeID", installCharge.ChargeID);

                // The reader is disposed before the method returns, which frees the connection for
                // the next command the caller runs on it.
                using (SqlDataReader installChargeRdr = sqlCmd.ExecuteReader())
                {
                    while (installChargeRdr.Read())
                    {
                        var range = new InstallationRange();
                        range.Type = (InstallationRangeTypes)Convert.ToInt32(installChargeRdr["RangeType"]);
                        range.MinimumBound = Convert.ToDecimal(installChargeRdr["MinimumBound"]);
                        range.MaximumBound = Convert.ToDecimal(installChargeRdr["MaximumBound"]);
                        range.DealerPrice = Convert.ToDecimal(installChargeRdr["DealerPrice"]);
                        range.CustomerPrice = Convert.ToDecimal(installChargeRdr["CustomerPrice"]);

                        // A RangeType that matches neither Material nor Labor is read but added to
                        // no list.
                        if (range.Type == InstallationRangeTypes.Material)
                        {
                            installCharge.MaterialRanges.Add(range);
                        }
                        else if (range.Type == InstallationRangeTypes.Labor)
                        {
                            installCharge.LaborRanges.Add(range);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Same read as InstallationRangesForChargeGet, with the same procedure and columns and the
        /// same append behaviour. It fills a quotation Charge instead of an InstallationCharge and
        /// is keyed by that charge's ChargeID.
        /// </summary>
        private void InstallationRangesForLineLevelChargeGet(Quote.Charge charge, SqlConnection sqlConn)
        {
            using (SqlCommand sqlCmd = new SqlCommand("InstallationRangesForChargeGet", sqlConn))
            {
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.Parameters.AddWithValue("@ChargeID", charge.ChargeID);

                using (SqlDataReader installChargeRdr = sqlCmd.ExecuteReader())
                {
                    while (installChargeRdr.Read())
                    {
                        var range = new InstallationRange();
                        range.Type = (InstallationRangeTypes)Convert.ToInt32(installChargeRdr["RangeType"]);
                        range.MinimumBound = Convert.ToDecimal(installChargeRdr["MinimumBound"]);
                        range.MaximumBound = Convert.ToDecimal(installChargeRdr["MaximumBound"]);
                        range.DealerPrice = Convert.ToDecimal(installChargeRdr["DealerPrice"]);
                        range.CustomerPrice = Convert.ToDecimal(installChargeRdr["CustomerPrice"]);

                        // Rows of any other range type are dropped here as well.
                        if (range.Type == InstallationRangeTypes.Material)
                        {
                            charge.MaterialRanges.Add(range);
                        }
                        else if (range.Type == InstallationRangeTypes.Labor)
                        {
                            charge.LaborRanges.Add(range);
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Replaces all stored ranges of a charge with its current lists. First an inline DELETE
        /// removes every InstallationRanges row for the ChargeID, then InstallationRangeSave runs
        /// once per range. Example: two material ranges and one labor range give one delete and
        /// three saves. Empty lists leave the charge with no stored ranges. It runs on the caller's
        /// open connection and opens no transaction of its own, so a throw partway through leaves
        /// only the rows written so far.
        /// </summary>
        private void InstallationChargeRangesSave(InstallationCharge installCharge, SqlConnection sqlConn)
        {
            using (SqlCommand sqlCmd = new SqlCommand())
            {
                // This is a plain text command, using the default CommandType, and is
                // parameterized by ChargeID.
                sqlCmd.CommandText = "DELETE FROM InstallationRanges WHERE ChargeID = @ChargeID";
                sqlCmd.Connection = sqlConn;
                sqlCmd.Parameters.AddWithValue("@ChargeID", installCharge.ChargeID);
                sqlCmd.ExecuteNonQuery();
            }

            // The parameters are created once. ChargeID stays fixed for the whole charge, and the
            // others are set for each range before each call.
            using (SqlCommand sqlCmd = new SqlCommand("InstallationRangeSave", sqlConn))
            {
                sqlCmd.CommandType = CommandType.StoredProcedure;
                var paramChargeID = new SqlParameter("@ChargeID", SqlDbType.BigInt);
                paramChargeID.Value = installCharge.ChargeID;
                sqlCmd.Parameters.Add(paramChargeID);
                var paramRangeType = new SqlParameter("@RangeType", DbType.Int32);
                sqlCmd.Parameters.Add(paramRangeType);
                var paramMinimumBound = new SqlParameter("@MinimumBound", DbType.Decimal);
                sqlCmd.Parameters.Add(paramMinimumBound);
                var paramMaximumBound = new SqlParameter("@MaximumBound", DbType.Decimal);
                sqlCmd.Parameters.Add(paramMaximumBound);
                var paramCustomerPrice = new SqlParameter("@CustomerPrice", SqlDbType.Money);
                sqlCmd.Parameters.Add(paramCustomerPrice);
                var paramDealerPrice = new SqlParameter("@DealerPrice", SqlDbType.Money);
                sqlCmd.Parameters.Add(paramDealerPrice);
                // RangeType is set once per loop rather than per range. Every entry in
                // MaterialRanges is written as Material and every entry in LaborRanges as Labor,
                // whatever the entry's own Type property holds.
                paramRangeType.Value = InstallationRangeTypes.Material;

                foreach (InstallationRange range in installCharge.MaterialRanges)
                {
                    paramMinimumBound.Value = range.MinimumBound;
                    paramMaximumBound.Value = range.MaximumBound;
                    paramDealerPrice.Value = range.DealerPrice;
                    paramCustomerPrice.Value = range.CustomerPrice;

                    sqlCmd.ExecuteNonQuery();
                }

                // Switching the type here, before the second loop, is what tags the labor rows.
                // Moving it after the loop would store the labor ranges as material.
                paramRangeType.Value = InstallationRangeTypes.Labor;

                foreach (InstallationRange range in installCharge.LaborRanges)
                {
                    paramMinimumBound.Value = range.MinimumBound;
                    paramMaximumBound.Value = range.MaximumBound;
                    paramDealerPrice.Value = range.DealerPrice;
                    paramCustomerPrice.Value = range.CustomerPrice;

                    sqlCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Opens a connection from sDataBaseLocation and hands it to the overload that takes a
        /// connection. The connection is closed when that call returns or throws.
        /// </summary>
        public override void SaveLineLevelInstallationCharges(Guid LineItemID, Quote.ChargeList InstallationCharges, bool UpdateLIMHashCode, Guid LineItemMasterID, string HashCode, Guid QuoteID)
        {
            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();

                SaveLineLevelInstallationCharges(LineItemID, InstallationCharges, UpdateLIMHashCode, LineItemMasterID, HashCode, QuoteID, pplusConn);
            }
        }

        /// <summary>
        /// Saves the dirty charges of one line item through InstallationLineLevelChargesSave on an
        /// open connection owned by the caller; this method neither opens nor closes it. One
        /// command with all its parameters is built once and reused for each charge. After the
        /// charge loop it may store width and height overrides. If at least one charge was saved
        /// and the caller asked for it, it also stores the line item master's hash code and stamps
        /// the quote's last server update.
        /// </summary>
        public void SaveLineLevelInstallationCharges(Guid LineItemID, Quote.ChargeList InstallationCharges, bool UpdateLIMHashCode, Guid LineItemMasterID, string HashCode, Guid QuoteID, SqlConnection pplusConn)
        {
            // Declared outside the try so the finally can dispose whichever command is current
            // when control leaves the block.
            SqlCommand sqlCmd = null;
            // Becomes true once any charge is written, and gates the hash-code and timestamp
            // updates.
            bool bHasDirty = false;

            try
            {
            sqlCmd = new SqlCommand("InstallationLineLevelChargesSave", pplusConn);
            sqlCmd.CommandType = CommandType.StoredProcedure;
            sqlCmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            // The four override parameters are always sent as zero, whatever the charges hold.
            sqlCmd.Parameters.AddWithValue("@OverrideDealerPrice", 0m);
            sqlCmd.Parameters.AddWithValue("@OverrideCustomerPrice", 0m);
            sqlCmd.Parameters.AddWithValue("@OverriddenDealerPrice", 0m);
            sqlCmd.Parameters.AddWithValue("@OverriddenCustomerPrice", 0m);

            // These parameters get their values per charge in the loop below. Adding them once
            // keeps the command's parameter set the same for every call.
            SqlParameter paramChargeID = new SqlParameter("@ChargeID", SqlDbType.BigInt);
            sqlCmd.Parameters.Add(paramChargeID);

            SqlParameter paramUserContext = new SqlParameter("@UserContext", SqlDbType.Int);
            sqlCmd.Parameters.Add(paramUserContext);

            SqlParameter paramPriceType = new SqlParameter("@PriceType", SqlDbType.Int);
            sqlCmd.Parameters.Add(paramPriceType);

            SqlParameter paramIsOverrideCharge = new SqlParameter("@IsOverrideCharge", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramIsOverrideCharge);

            SqlParameter paramDiscountable = new SqlParameter("@Discountable", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramDiscountable);

            SqlParameter paramListPrice = new SqlParameter("@ListPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramListPrice);

            SqlParameter paramDealerPrice = new SqlParameter("@DealerPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerPrice);

            SqlParameter paramCustomerPrice = new SqlParameter("@CustomerPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramCustomerPrice);

            SqlParameter paramMarkupPct = new SqlParameter("@MarkupPct", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramMarkupPct);

            SqlParameter paramMarkupAmt = new SqlParameter("@MarkupAmt", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramMarkupAmt);

            SqlParameter paramDealerMarkupPct = new SqlParameter("@DealerMarkupPct", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerMarkupPct);

            SqlParameter paramDealerMarkupAmt = new SqlParameter("@DealerMarkupAmt", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerMarkupAmt);

            SqlParameter paramTax1 = new SqlParameter("@Tax1", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTax1);

            SqlParameter paramTax2 = new SqlParameter("@Tax2", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTax2);

            SqlParameter paramTax3 = new SqlParameter("@Tax3", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTax3);

            SqlParameter paramTax4 = new SqlParameter("@Tax4", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTax4);

            SqlParameter paramDealerExtendedPrice = new SqlParameter("@DealerExtendedPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerExtendedPrice);

            SqlParameter paramCustomerExtendedPrice = new SqlParameter("@CustomerExtendedPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramCustomerExtendedPrice);

            SqlParameter paramCustomerIsTaxable = new SqlParameter("@CustomerIsTaxable", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramCustomerIsTaxable);

            SqlParameter paramDealerIsTaxable = new SqlParameter("@DealerIsTaxable", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramDealerIsTaxable);

            SqlParameter paramQuantity = new SqlParameter("@Quantity", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramQuantity);

            SqlParameter paramLastEditDate = new SqlParameter("@LastEditDate", SqlDbType.DateTime);
            sqlCmd.Parameters.Add(paramLastEditDate);

            SqlParameter paramCreateDate = new SqlParameter("@CreateDate", SqlDbType.DateTime);
            sqlCmd.Parameters.Add(paramCreateDate);

            SqlParameter paramDealerTaxSelection = new SqlParameter("@DealerTaxSelection", SqlDbType.Int);
            sqlCmd.Parameters.Add(paramDealerTaxSelection);

            SqlParameter paramCustomerTaxSelection = new SqlParameter("@CustomerTaxSelection", SqlDbType.Int);
            sqlCmd.Parameters.Add(paramCustomerTaxSelection);

            SqlParameter paramApplyMarkups = new SqlParameter("@ApplyMarkups", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramApplyMarkups);

            SqlParameter paramApplyDealerMarkups = new SqlParameter("@ApplyDealerMarkups", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramApplyDealerMarkups);

            SqlParameter paramTotalDealerPrice = new SqlParameter("@TotalDealerPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTotalDealerPrice);

            SqlParameter paramTotalCustomerPrice = new SqlParameter("@TotalCustomerPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramTotalCustomerPrice);

            SqlParameter paramInvoiceable = new SqlParameter("@Invoiceable", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramInvoiceable);

            SqlParameter paramNeedsIntegration = new SqlParameter("@NeedsIntegration", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramNeedsIntegration);

            SqlParameter paramDeleted = new SqlParameter("@Deleted", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramDeleted);

            SqlParameter paramDealerChargeType = new SqlParameter("@DealerChargeType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramDealerChargeType);

            SqlParameter paramDealerMaterialType = new SqlParameter("@DealerMaterialType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramDealerMaterialType);

            SqlParameter paramDealerMaterialPrice = new SqlParameter("@DealerMaterialPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerMaterialPrice);

            SqlParameter paramDealerMaterialPercent = new SqlParameter("@DealerMaterialPercent", SqlDbType.Decimal);
            sqlCmd.Parameters.Add(paramDealerMaterialPercent);

            SqlParameter paramDealerMaterialUsesChargeQty = new SqlParameter("@DealerMaterialUsesChargeQty", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramDealerMaterialUsesChargeQty);

            SqlParameter paramDealerLaborType = new SqlParameter("@DealerLaborType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramDealerLaborType);

            SqlParameter paramDealerLaborPrice = new SqlParameter("@DealerLaborPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramDealerLaborPrice);

            SqlParameter paramDealerLaborPercent = new SqlParameter("@DealerLaborPercent", SqlDbType.Decimal);
            sqlCmd.Parameters.Add(paramDealerLaborPercent);

            SqlParameter paramDealerLaborUsesChargeQty = new SqlParameter("@DealerLaborUsesChargeQty", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramDealerLaborUsesChargeQty);

            SqlParameter paramDealerQuantityType = new SqlParameter("@DealerQuantityType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramDealerQuantityType);

            SqlParameter paramDealerQuantity = new SqlParameter("@DealerQuantity", SqlDbType.Decimal);
            sqlCmd.Parameters.Add(paramDealerQuantity);

            SqlParameter paramCustomerChargeType = new SqlParameter("@CustomerChargeType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramCustomerChargeType);

            SqlParameter paramCustomerMaterialType = new SqlParameter("@CustomerMaterialType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramCustomerMaterialType);

            SqlParameter paramCustomerMaterialPrice = new SqlParameter("@CustomerMaterialPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramCustomerMaterialPrice);

            SqlParameter paramCustomerMaterialPercent = new SqlParameter("@CustomerMaterialPercent", SqlDbType.Decimal);
            sqlCmd.Parameters.Add(paramCustomerMaterialPercent);

            SqlParameter paramCustomerMaterialUsesChargeQty = new SqlParameter("@CustomerMaterialUsesChargeQty", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramCustomerMaterialUsesChargeQty);

            SqlParameter paramCustomerLaborType = new SqlParameter("@CustomerLaborType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramCustomerLaborType);

            SqlParameter paramCustomerLaborPrice = new SqlParameter("@CustomerLaborPrice", SqlDbType.Money);
            sqlCmd.Parameters.Add(paramCustomerLaborPrice);

            SqlParameter paramCustomerLaborPercent = new SqlParameter("@CustomerLaborPercent", SqlDbType.Decimal);
            sqlCmd.Parameters.Add(paramCustomerLaborPercent);

            SqlParameter paramCustomerLaborUsesChargeQty = new SqlParameter("@CustomerLaborUsesChargeQty", SqlDbType.Bit);
            sqlCmd.Parameters.Add(paramCustomerLaborUsesChargeQty);

            SqlParameter paramCustomerQuantityType = new SqlParameter("@CustomerQuantityType", SqlDbType.TinyInt);
            sqlCmd.Parameters.Add(paramCustomerQuantityType);

            SqlParameter paramChargeName = new SqlParameter("@ChargeName", SqlDbType.VarChar);
            sqlCmd.Parameters.Add(paramChargeName);

            SqlParameter paramCategoryName = new SqlParameter("@CategoryName", SqlDbType.VarChar);
            sqlCmd.Parameters.Add(paramCategoryName);

            foreach (var charge in InstallationCharges)
            {
                // Charges not flagged Dirty are skipped, including any with Deleted set. A charge
                // is marked deleted only through the @Deleted value of a dirty charge, not by a
                // separate call.
                if (charge.Dirty)
                {
                    paramChargeID.Value = charge.ChargeID;
                    paramUserContext.Value = charge.UserContext;
                    paramPriceType.Value = charge.PriceType;
                    paramIsOverrideCharge.Value = charge.IsOverrideCharge;
                    paramDiscountable.Value = charge.Discountable;
                    paramListPrice.Value = charge.ListPrice;
                    paramDealerPrice.Value = charge.DealerPrice;
                    paramCustomerPrice.Value = charge.CustomerPrice;
                    paramMarkupPct.Value = charge.MarkupPct;
                    paramMarkupAmt.Value = charge.MarkupAmt;
                    paramDealerMarkupPct.Value = charge.DealerMarkupPct;
                    paramDealerMarkupAmt.Value = charge.DealerMarkupAmt;
                    paramTax1.Value = charge.Tax1;
                    paramTax2.Value = charge.Tax2;
                    paramTax3.Value = charge.Tax3;
                    paramTax4.Value = charge.Tax4;
                    paramDealerExtendedPrice.Value = charge.DealerExtendedPrice;
                    paramCustomerExtendedPrice.Value = charge.CustomerExtendedPrice;
                    paramCustomerIsTaxable.Value = charge.CustomerIsTaxable;
                    paramDealerIsTaxable.Value = charge.DealerIsTaxable;
                    // @Quantity takes the customer charge quantity, while the dealer quantity goes
                    // to @DealerQuantity below.
                    paramQuantity.Value = charge.CustomerChargeQuantity;
                    paramLastEditDate.Value = charge.LastEditDate;
                    paramCreateDate.Value = charge.CreateDate;
                    paramDealerTaxSelection.Value = charge.DealerTaxSelection;
                    paramCustomerTaxSelection.Value = charge.CustomerTaxSelection;
                    paramApplyMarkups.Value = charge.ApplyMarkups;
                    paramApplyDealerMarkups.Value = charge.ApplyDealerMarkups;
                    paramTotalDealerPrice.Value = charge.TotalDealerPrice;
                    paramTotalCustomerPrice.Value = charge.TotalCustomerPrice;
                    paramInvoiceable.Value = charge.Invoiceable;
                    paramNeedsIntegration.Value = charge.NeedsIntegration;
                    paramDeleted.Value = charge.Deleted;
                    paramDealerChargeType.Value = charge.DealerChargeType;
                    paramDealerMaterialType.Value = charge.DealerMaterialType;
                    paramDealerMaterialPrice.Value = charge.DealerMaterialPrice;
                    paramDealerMaterialPercent.Value = charge.DealerMaterialPercent;
                    paramDealerMaterialUsesChargeQty.Value = charge.DealerMaterialUsesChargeQty;
                    paramDealerLaborType.Value = charge.DealerLaborType;
                    paramDealerLaborPrice.Value = charge.DealerLaborPrice;
                    paramDealerLaborPercent.Value = charge.DealerLaborPercent;
                    paramDealerLaborUsesChargeQty.Value = charge.DealerLaborUsesChargeQty;
                    paramDealerQuantityType.Value = charge.DealerQuantityType;
                    paramDealerQuantity.Value = charge.DealerChargeQuantity;
                    paramCustomerChargeType.Value = charge.CustomerChargeType;
                    paramCustomerMaterialType.Value = charge.CustomerMaterialType;
                    paramCustomerMaterialPrice.Value = charge.CustomerMaterialPrice;
                    paramCustomerMaterialPercent.Value = charge.CustomerMaterialPercent;
                    paramCustomerMaterialUsesChargeQty.Value = charge.CustomerMaterialUsesChargeQty;
                    paramCustomerLaborType.Value = charge.CustomerLaborType;
                    paramCustomerLaborPrice.Value = charge.CustomerLaborPrice;
                    paramCustomerLaborPercent.Value = charge.CustomerLaborPercent;
                    paramCustomerLaborUsesChargeQty.Value = charge.CustomerLaborUsesChargeQty;
                    paramCustomerQuantityType.Value = charge.CustomerQuantityType;
                    paramChargeName.Value = charge.ChargeName;
                    // A null or empty category name is sent as a single space instead.
                    paramCategoryName.Value = string.IsNullOrEmpty(charge.CategoryName) ? " " : charge.CategoryName;

                    // Dirty is cleared only after the procedure returns. If a call throws, that
                    // charge and every one after it keep Dirty set, while earlier ones are already
                    // written and cleared.
                    sqlCmd.ExecuteNonQuery();
                    charge.Dirty = false;

                    bHasDirty = true;
                }
            }

            // NaN marks a dimension as not overridden. The procedure runs if either dimension is
            // set, and each dimension parameter is added only when its value is a number. Example:
            // width 48.5 with height NaN sends @LineItemID and @WidthOverride only. This step runs
            // whether or not any charge was dirty.
            if (!double.IsNaN(InstallationCharges.WidthOverride) || !double.IsNaN(InstallationCharges.HeightOverride))
            {
                // The charge command is disposed before the variable is pointed at the new
                // command, because the finally only sees the last one.
                sqlCmd.Dispose();
                sqlCmd = new SqlCommand("LineItemInstallationChargeDimensionOverridesSave", pplusConn);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.Parameters.Add(new SqlParameter("@LineItemID", LineItemID));
                if (!double.IsNaN(InstallationCharges.WidthOverride))
                    sqlCmd.Parameters.AddWithValue("@WidthOverride", InstallationCharges.WidthOverride);
                if (!double.IsNaN(InstallationCharges.HeightOverride))
                    sqlCmd.Parameters.AddWithValue("@HeightOverride", InstallationCharges.HeightOverride);

                sqlCmd.ExecuteNonQuery();
            }

            // All four conditions must hold: at least one charge was written in this call, the
            // caller's flag is set, the master ID is not empty, and the hash code is neither null
            // nor empty. If any fails, neither update runs.
            if (bHasDirty && UpdateLIMHashCode && LineItemMasterID != Guid.Empty && !string.IsNullOrEmpty(HashCode))
            {
                sqlCmd.Dispose();
                sqlCmd = new SqlCommand("UpdateLIMHashCode", pplusConn);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
                sqlCmd.Parameters.AddWithValue("@HashCode", HashCode);
                sqlCmd.ExecuteNonQuery();

                sqlCmd.Dispose();
                sqlCmd = new SqlCommand("UpdateLastServerUpdate", pplusConn);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                // The server time comes from GetServerTime on the same connection. It is sent as
                // text in a fixed invariant format, so the string does not change with the current
                // culture.
                sqlCmd.Parameters.AddWithValue("@LastServerUpdate", GetServerTime(pplusConn).ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture));
                sqlCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                // Tags the timestamp update with this method's name.
                sqlCmd.Parameters.AddWithValue("@AdditionalDetail", "SaveLineLevelInstallationCharges");
                sqlCmd.ExecuteNonQuery();
            }
            }
            finally
            {
                // Disposes the last command created. It is null only if the first SqlCommand
                // constructor threw.
                if (sqlCmd != null)
                    sqlCmd.Dispose();
            }
        }

    }
}
