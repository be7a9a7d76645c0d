/*
 * Loads one line item through the LoadLineItemV2 stored procedure, filling the passed object from
 * the first returned row and then loading its unit drawing, discount, pricing-modifier, cost-mod,
 * accessory and promotion data with helpers that reuse the same open connection. Most collections
 * are either loaded or, when their LineItemTables flag is absent, replaced with an empty list. If
 * the procedure returns no row, none of the follow-up loads run and the object keeps what the
 * caller gave it. Some helpers also get the integer line item id, but only once the matching
 * deferred conversion has completed.
 */
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Expects pplusConn to be open already, since the command runs directly on it;
        /// lineItemTablesInUse is a bit-flag set that decides which child tables are read.
        /// </summary>
        private void LoadLineItemSchemaVersionTwo(clsLineItem lineItem,
            SqlConnection pplusConn, LineItemTables lineItemTablesInUse,
            LineLoadingOptions loadingOptions)
        {
            bool bLineItemFound = false;
            // Set through the ref argument of FillLineItemObject and later gates the unit drawing
            // load.
            bool bHaveUnitDrawingHash = false;

            using (SqlCommand comm = new SqlCommand("LoadLineItemV2", pplusConn))
            {
                // Set a 90 second timeout, this procedure takes a long time for quotes with lots of line items
                comm.CommandTimeout = CommandTimeOut;
                comm.CommandType = CommandType.StoredProcedure;
                // pass a lineItemID setting value in param

                comm.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);

                // Asks for the BOM XML only when config exists, client-side BOM generation is on,
                // and the code either runs from the application or that setting is extended to
                // external users.
                if (AppConfig != null
                    && AppConfig.GenerateBOMOnClientMachine
                    && (RunningFromApplication || AppConfig.GenerateBOMOnClientMachineForExternalUsers))
                    comm.Parameters.AddWithValue("@LoadBOMXML", 1);
                else
                    comm.Parameters.AddWithValue("@LoadBOMXML", 0);

                // Stays null if no row is found or the column holds DBNull.
                long? lineItemIDInt = null;

                // The reader is disposed before the follow-up loads because they issue further
                // commands on the same connection, which normally allows only one open reader at a
                // time.
                using (SqlDataReader reader = comm.ExecuteReader())
                {
                    // Only the first row is used; any further rows are ignored.
                    if (reader.Read())
                    {
                        // grab line item data
                        bLineItemFound = true;
                        FillLineItemObject(lineItem, reader, ref bHaveUnitDrawingHash);
                        lineItemIDInt = reader["LineItemIDInt"] != DBNull.Value
                            ? Convert.ToInt64(reader["LineItemIDInt"])
                            : (long?)null;
                    }
                }

                if (bLineItemFound)
                {
                    // Skipped when the options say so, when no hash was read, or when the hash is
                    // null or empty.
                    if (!loadingOptions.SkipLoadingUnitDrawings && bHaveUnitDrawingHash && lineItem.UnitDrawingHashCode != null && lineItem.UnitDrawingHashCode.Length > 0)
                        lineItem.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(lineItem.UnitDrawingHashCode, lineItem.UnitDrawingHashCheckDigit, pplusConn, CommandTimeOut);

                    #region Discount code loading
                    // A zero result of the mask means the table is not in use, e.g. flags lacking
                    // LineItemDiscounts give an empty list, so Discounts is never left null.
                    if ((lineItemTablesInUse & LineItemTables.LineItemDiscounts) == 0)
                        lineItem.Discounts = new clsNameValueVisibleList();
                    else
                        // Load line item discounts from table.
                        lineItem.Discounts = LoadLineItemDiscounts(lineItem.LineItemID, pplusConn);

                    // Price modifiers are loaded regardless of the table flags.
                    lineItem.PricingModifiers = LoadLineItemPriceMods(lineItem.LineItemID, pplusConn, (HasDeferredConversionCompleted(DeferredConversion.DiscountAmount) ? lineItemIDInt : null));

                    if ((lineItemTablesInUse & LineItemTables.LineItemDiscountCodes) == 0)
                        lineItem.DiscountCodes = new DiscountCodeList();
                    else
                        lineItem.DiscountCodes = LoadLineItemDiscountCodes(lineItem.LineItemID, pplusConn);

                    if ((lineItemTablesInUse & LineItemTables.LineItemCustomerPriceMods) == 0)
                        lineItem.PricingModifiersCustomer = new clsNameValueVisibleList();
                    else
                        lineItem.PricingModifiersCustomer = LoadLineItemCustomerPriceMods(lineItem.LineItemID, pplusConn, (HasDeferredConversionCompleted(DeferredConversion.MarginAmount) ? lineItemIDInt : null));

                    // Both accessory lists are reset together so they stay consistent when the
                    // table is not in use.
                    if ((lineItemTablesInUse & LineItemTables.LineItemAccessoryManagement) == 0)
                    {
                        lineItem.ManagedAccessoryCodeList = new System.Collections.Generic.List<string>();
                        lineItem.ManagedAccessoryInformationList = new LineItemManagedAccessoryInformationList();
                    }
                    else
                        LoadLineItemManagedAccessoriesInformation(lineItem, pplusConn);

                    if ((lineItemTablesInUse & LineItemTables.LineItemCostMods) == 0)
                        lineItem.CostMods = new clsNameValueVisibleList();
                    else
                        lineItem.CostMods = LoadLineItemCostMods(lineItem.LineItemID, pplusConn);
                    #endregion Discount code loading

                    // With no else branch, two-step company discounts are left untouched when the
                    // flag is absent.
                    if ((lineItemTablesInUse & LineItemTables.LineItemTwoStepCompanyDiscounts) != 0)
                        LoadLineItemTwoStepCompanyDiscounts(lineItem, pplusConn);

                    // Always starts empty, so a missing flag leaves an empty list instead of
                    // earlier contents.
                    lineItem.AppliedPromotions = new AppliedPromotionList();
                    if ((lineItemTablesInUse & LineItemTables.LineItemPromotions) != 0)
                        LoadLineItemPromotions(lineItem, pplusConn, (HasDeferredConversionCompleted(DeferredConversion.AppliedPromotions) ? lineItemIDInt : null));

                    // Customer promotions need both the config switch and the table flag, and use
                    // the same AppliedPromotions conversion check as regular promotions.
                    if (AppConfig != null && AppConfig.ShowPromotionalCustomerPricing
                        && (lineItemTablesInUse & LineItemTables.LineItemCustomerPromotions) != 0)
                        LoadLineItemAppliedCustomerPromotions(lineItem, pplusConn, (HasDeferredConversionCompleted(DeferredConversion.AppliedPromotions) ? lineItemIDInt : null));
                }
            }
        }
    }
}
