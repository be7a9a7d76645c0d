/*
 * Loads a quote's line item masters from SQL Server and also reads and deletes credit memos and
 * client notes. GetAllLineItemMasters reads the quote's schema version and picks a path. The V2
 * path reads all masters with one stored procedure, then runs many loaders that fill related data
 * through a Guid map and per-line-item metadata, and then applies stock unit descriptions and
 * two-step pricing. The legacy path loads each master by the ID its procedure returns. The credit
 * memo and client note methods each pass one stored procedure call to m_oRetry.ExecuteWithRetry
 * and map the reader rows onto result objects.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
	using System.Runtime.CompilerServices;
    using ZALDETIA.Calendar.DataAccess;
    using ZALDETIA.Calendar.General;
    using TormeVex;
    using TormeVex.APIClasses;
    using TormeVex.CommissionReports;
    using TormeVex.DataSync;
    using TormeVex.FloorPlan;
    using TormeVex.Generics;
    using TormeVex.Generics.Tracking;
    using TormeVex.IIBRegionEnrollment;
    using TormeVex.IIBRegionEnrollment.RegionDiscovery;
    using TormeVex.InventoryCategories;
    using TormeVex.iTouch;
    using TormeVex.LargeDocStorage;
    using TormeVex.ManufacturerCalendar;
    using TormeVex.ProductGroups;
    using TormeVex.Quotation;
    using TormeVex.Quotation.XACT;
    using TormeVex.Rating;
    using TormeVex.ResourceScheduling;
    using TormeVex.SeparationMode;
    using TormeVex.StockUnits;
    using TormeVex.VendorManagement;
    using TormeVex.VendorManagement.PurchaseOrderActions;
    using ZALDETIA.Library.UnitConfigurationBL;
    using ZALDETIA.IIBRegionEnrollment.Helpers;
    using ZALDETIA.IDataAccess;
    using ZALDETIA.SalesProgram.DataAccess;
    using ZALDETIA.SalesProgram.General;
    using ZALDETIA.StockUnitDataAccess;
    using ZALDETIA.StockUnitDataAccess.Calculators;
    using ZALDETIA.UnitConfigurationDataAccess;
    using ZALDETIA.UnitConfigurationDataAccess.General;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using FENMERO.ParadigmSqlRetry;
    using FENMERO.WebServicesCommon.Instrumentation;
    using FENMERO.WebServicesCommon.Instrumentation.Logging;
    using FENMERO.WebServicesCommon.Utility;
    using TormeVex.Email;

    /// <summary>
    /// Paradigm Plus for Remoting via Serialization - SQL Server
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
		#region Other Methods

		/// <summary>
		/// Reads all line item masters for a quote using the new data access method.
		/// </summary>
		/// <param name="QuoteID">The quote ID to read line items for.</param>
		/// <returns>All line item masters for the quote.</returns>
		private LineItemMasterList GetAllLineItemMastersV2(Guid QuoteID, LineLoadingOptions loadingOptions)
        {
            // These are declared outside the delegate so that the results built inside
            // ExecuteWithRetry can still be used once it returns.
            LineItemMasterList rc = null;
            List<clsLineItemMaster> linesRead = null;
            Dictionary<Guid, clsLineItemMaster> lineMapping = null;

            m_oRetry.ExecuteWithRetry((conn) =>
            {
                // All three collections are created inside the delegate, so any new run of the
                // delegate starts from empty collections instead of adding to rows read by an
                // earlier run.
                rc = new LineItemMasterList();
                linesRead = new List<clsLineItemMaster>();
                lineMapping = new Dictionary<Guid, clsLineItemMaster>();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "LoadAllLineItemMasterV2";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = CommandTimeOut;

                    // The one parameter for LoadAllLineItemMasterV2 is the quote ID; each row it
                    // returns is one line item master.
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        while (read.Read())
                        {
                            // This is a direct cast, so a NULL LineItemMasterID in a row throws
                            // here rather than giving an empty Guid.
                            Guid theID = (Guid)read["LineItemMasterID"];
                            clsLineItemMaster oIM = new clsLineItemMaster();
                            oIM.LineItemMasterID = theID;

                            // Not part of new operation so just provide empty list here to avoid problems.
                            oIM.AssociatedProductGroups = new List<string>();

                            bool requiredOldCodePath = false;
                            // FillLineItemMasterObject fills the rest of the master from the
                            // current reader row, so it must be called before read.Read() moves
                            // on.
                            FillLineItemMasterObject(oIM, read, ref requiredOldCodePath);
                            linesRead.Add(oIM);
                            // The indexer assignment means a repeated ID replaces the earlier
                            // entry in lineMapping, while linesRead keeps both objects.
                            lineMapping[theID] = oIM;
                        }
                    }
                }
            });

            // A quote with no masters returns the empty list at once and runs none of the
            // follow-up queries below.
            if (linesRead.Count == 0)
            {
                return rc;
            }

            // Execute separate query for drawings
            if (!loadingOptions.SkipLoadingUnitDrawings)
            {
                // Drawing hashes are skipped when the options ask for it; GetAllLineItemMasters
                // sets this for the Reports context.
                LoadQuoteLineItemMasterHashDrawings(QuoteID, lineMapping);
            }
            // This loader returns a flag, and the hash drawings for additional drawings are loaded
            // only when that flag is true.
            var configTrackLineAdditionalDrawing = LoadQuoteLineItemMasterAdditionalDrawings(QuoteID, lineMapping);
            if (configTrackLineAdditionalDrawing)
            {
                LoadQuoteLineItemMasterAdditionalDrawingHashDrawings(QuoteID, lineMapping);
            }

            // These master-level loaders run on every call and attach their data to the objects
            // already held in lineMapping.
            LoadQuoteLineItemMasterTouchQuoteTabletInformation(QuoteID, lineMapping);
            LoadQuoteLineItemMasterTouchQuoteTakeoffData(QuoteID, lineMapping);
            LoadQuoteLineItemMasteri360LineInformation(QuoteID, lineMapping);
            LoadQuoteLineItemMasterMyBuildLineInformation(QuoteID, lineMapping);
            LoadQuoteLineItemMasterViewInformation(QuoteID, lineMapping);
            LoadQuoteLineItemMasterReorderDetails(QuoteID, lineMapping);
            LoadQuoteLineItemMasterAssociatedProductGroups(QuoteID, lineMapping);

            // The metadata dictionary is keyed by line item ID and wraps each line item object;
            // the line-item loaders below and the final loop all work through it.
            Dictionary<Guid, LineItemMetaData> lineItemMetaData = LoadAllLineItemsForQuote(QuoteID, lineMapping);
            LineItemTables lineItemsTableInUse = LineItemTables.None;

            // First we need to find out what line item tables are in use
            m_oRetry.ExecuteWithRetry((conn) =>
            {
                lineItemsTableInUse = GetLineItemTablesInUse(conn);
            });


            if (!loadingOptions.SkipLoadingUnitDrawings)
            {
                LoadQuoteLineItemHashDrawings(QuoteID, lineItemMetaData);
            }
            if ((lineItemsTableInUse & LineItemTables.LineItemDiscounts) != LineItemTables.None) LoadQuoteLineItemDiscounts(QuoteID, lineItemMetaData);
            // The false argument loads the normal price mods on every call; the same method with
            // true loads customer price mods, and only when that table flag is set.
            LoadQuoteLineItemPriceMods(QuoteID, lineItemMetaData, false);
            if ((lineItemsTableInUse & LineItemTables.LineItemDiscountCodes) != LineItemTables.None) LoadQuoteLineItemDiscountCodes(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemCustomerPriceMods) != LineItemTables.None) LoadQuoteLineItemPriceMods(QuoteID, lineItemMetaData, true);
            if ((lineItemsTableInUse & LineItemTables.LineItemAccessoryManagement) != LineItemTables.None) LoadQuoteLineItemManagedAccessoriesInformation(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemCostMods) != LineItemTables.None) LoadQuoteLineItemCostMods(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemTwoStepCompanyDiscounts) != LineItemTables.None) LoadQuoteLineItemTwoStepCompanyDiscounts(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemPromotions) != LineItemTables.None) LoadQuoteLineItemPromotions(QuoteID, lineItemMetaData);
            // Applied customer promotions need the table flag and also
            // AppConfig.ShowPromotionalCustomerPricing; a null AppConfig skips them.
            if (AppConfig != null && AppConfig.ShowPromotionalCustomerPricing && (lineItemsTableInUse & LineItemTables.LineItemCustomerPromotions) != LineItemTables.None) LoadQuoteLineItemAppliedCustomerPromotions(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.POLineItems) != LineItemTables.None) LoadQuotePOLineItem(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemDates) != LineItemTables.None) LoadQuoteLineItemProductGroupDates(QuoteID, lineItemMetaData);
            // The additional-drawing hash drawings are nested under two gates: the table flag, and
            // the flag returned by LoadQuoteLineItemAdditionalDrawings.
            if ((lineItemsTableInUse & LineItemTables.LineItemAdditionalDrawings) != LineItemTables.None)
            {
                var configTrackLineAdditionalDrawing1 = LoadQuoteLineItemAdditionalDrawings(QuoteID, lineItemMetaData);
                if (configTrackLineAdditionalDrawing1)
                    LoadQuoteLineItemAdditionalDrawingHashDrawings(QuoteID, lineItemMetaData);
            }
            if ((lineItemsTableInUse & LineItemTables.LineitemEDIString) != LineItemTables.None) LoadQuoteEDIString(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemsSpecialOrderAttachment) != LineItemTables.None) LoadQuoteLineItemSpecialOrderAttachment(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemsTaxes) != LineItemTables.None) LoadQuoteLineItemsTaxes(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemTouchTimes) != LineItemTables.None) LoadQuoteLineItemTouchTimes(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemWarranties) != LineItemTables.None) LoadQuoteLineItemWarranties(QuoteID, lineItemMetaData);            
            // Installation charges and their dimension overrides share one table flag, so either
            // both are loaded or neither is.
            if ((lineItemsTableInUse & LineItemTables.LineItemInstallationCharges) != LineItemTables.None)
            {
                LoadQuoteLineLevelInstallationCharges(QuoteID, lineItemMetaData);
                LoadQuoteLineLevelInstallationChargeDimensionOverrides(QuoteID, lineItemMetaData);
            }
            if ((lineItemsTableInUse & LineItemTables.LineItemRetentions) != LineItemTables.None) LoadQuoteLineItemRetentions(QuoteID, lineItemMetaData);
            if ((lineItemsTableInUse & LineItemTables.LineItemHeldItems) != LineItemTables.None) LoadQuoteLineItemHeldItems(QuoteID, lineItemMetaData);            

            // The quote type is queried only when AppConfig turns on storing two-step customer
            // pricing in extra fields; if not, the value stays false and the per-master copy below
            // is skipped.
            bool StoreTwoStepCustomerPricingInExtraFields = false;
            if (AppConfig != null && AppConfig.TwoStepStoresCustomerPricingInExtraFields)
            {
                m_oRetry.ExecuteWithRetry((conn, trans) =>
                {
                    // IsQuoteTwoStep is true only when the quote's QuoteType is 1.
                    StoreTwoStepCustomerPricingInExtraFields = IsQuoteTwoStep(QuoteID, conn, trans);
                });
            }            

            // This scans the ClientSKUID values already filled from the reader, and stops at the
            // first nonzero one; if all are zero, the stock unit query is not run.
            bool anyLims = false;
            foreach (var item in linesRead)
            {
                if (item.ClientSKUID != 0) { anyLims = true; break; }
            }

            Dictionary<Guid, StockUnitDescription> skus;
            if (anyLims)
            {
                // Descriptions are keyed by line item master ID, so the lookup in the final loop
                // can match them to each master.
                skus = m_oSKUDataAccess.GetQuoteLineItemMasterStockUnitDescriptions(QuoteID);
            }
            else
            {
                skus = new Dictionary<Guid, StockUnitDescription>();
            }

            // Determine if any line items with the quote use a SKU
            bool anyLineItems = false;


            // The same scan is done for line items through the metadata, and it decides whether
            // their stock unit query runs.
            foreach (LineItemMetaData meta in lineItemMetaData.Values)
            {
                if (meta.LineItemObject.ClientSKUID != 0) { anyLineItems = true; break; }
            }

            Dictionary<Guid, StockUnitDescription> lineItemSKUs;
            if (anyLineItems)
            {
                lineItemSKUs = m_oSKUDataAccess.GetQuoteLineItemStockUnitDescriptions(QuoteID);
            }
            else
            {
                lineItemSKUs = new Dictionary<Guid, StockUnitDescription>();
            }

            // temp is shared by both lookups below and is only read when TryGetValue returns true.
            StockUnitDescription temp = null;
            // Now finalize the list of line item masters
            foreach (clsLineItemMaster item in linesRead)
            {
                item.SortGreaterThanZero();
                // The stock unit found here replaces the SKU fields read from the row. A master
                // with no entry in skus has its SKU fields reset to zero and null, even if its row
                // held a nonzero ClientSKUID.
                bool lineItemMasterHasSKU = skus.TryGetValue(item.LineItemMasterID, out temp);
                if (lineItemMasterHasSKU)
                {
                    item.ClientSKUID = temp.SKUID;
                    item.ClientSKUVersion = temp.Version;
                    item.ClientSKU = temp;
                }
                else
                {
                    item.ClientSKUID = 0;
                    item.ClientSKUVersion = 0;
                    item.ClientSKU = null;
                }

				if (StoreTwoStepCustomerPricingInExtraFields)
				{
					// The single master is wrapped in a new list because the helper takes a
					// LineItemMasterList; the master itself is still added to rc below.
					TwoStepCopyExtraFieldsToCustomerPrices(new LineItemMasterList() { item });
				}

				// The master's own StopType is passed to SetStopTypeForAll.
				item.SetStopTypeForAll(item.StopType);
                // Masters go into rc in the order the stored procedure returned them.
                rc.Add(item);
            }

            // Take what we did above and populate backing line item properties where required
            foreach (LineItemMetaData meta in lineItemMetaData.Values)
            {
                clsLineItem itemToFinalize = meta.LineItemObject;

                // Do StockUnit handling
                bool lineItemHasSku = lineItemSKUs.TryGetValue(meta.LineItemID, out temp);
                if (lineItemHasSku)
                {
                    itemToFinalize.ClientSKUID = temp.SKUID;
                    itemToFinalize.ClientSKUVersion = temp.Version;
                    itemToFinalize.ClientSKU = temp;
                }
                else
                {
                    itemToFinalize.ClientSKUID = 0;
                    itemToFinalize.ClientSKUVersion = 0;
                    itemToFinalize.ClientSKU = null;
                }

                // The null members are replaced with an empty clsPOLineItem and empty arrays, so
                // code reading a loaded line item gets an empty value here instead of null.
                if (itemToFinalize.POLineItem == null)
                {
                    itemToFinalize.POLineItem = new clsPOLineItem();
                }

                if (itemToFinalize.SpecialOrderAttachmentFileNameMulti == null)
                {
                    itemToFinalize.SpecialOrderAttachmentFileNameMulti = new string[0];
                }

                if (itemToFinalize.SpecialOrderAttachmentDataMulti == null)
                {
                    itemToFinalize.SpecialOrderAttachmentDataMulti = new byte[0][];
                }
            }

            return rc;
        }


        /// <summary>
        /// Gets all <see cref="clsLineItemMaster"/>s for
        /// a quote
        /// </summary>
        /// <param name="QuoteID">Quote reference</param>
        /// <returns><see cref="LineItemMasterList" />.</returns>
        public override LineItemMasterList GetAllLineItemMasters(Guid QuoteID)
        {
            // Callers that pass no options get drawings skipped only in the Reports context; every
            // other option keeps its default.
            return GetAllLineItemMasters(QuoteID, new LineLoadingOptions
            {
                SkipLoadingUnitDrawings = Context == RemoteDataAccessSQLContext.Reports
            });
        }
        /// <summary>
        /// Gets all <see cref="clsLineItemMaster"/>s for a quote.
        /// </summary>
        /// <param name="quoteID">Quote reference</param>
        /// <param name="loadingOptions">quote loading options</param>
        public override LineItemMasterList GetAllLineItemMasters(Guid quoteID, LineLoadingOptions loadingOptions)
        {
            LineItemMasterList rc = new LineItemMasterList();
            string cmdString;

            // A null options argument is replaced by a default LineLoadingOptions, so the code
            // below can read its flags without a null check.
            if (loadingOptions == null) loadingOptions = new LineLoadingOptions();

            // The schema version decides the path: V2 uses the batched loader, and every other
            // version uses the per-row legacy procedure.
            QuoteRowSchemaVersions quoteSchemaVersion = GetQuoteSchemaVersion(quoteID);

            if (quoteSchemaVersion == QuoteRowSchemaVersions.V2)
            {
                rc = GetAllLineItemMastersV2(quoteID, loadingOptions);
            }
            else
            {
                m_oRetry.ExecuteWithRetry((conn) =>
                {
                    // rc is created again inside the delegate so that a repeated run does not add
                    // the same masters twice.
                    rc = new LineItemMasterList();
                    cmdString = "dbo.GetAllLineItemMasters";

                    using (SqlCommand cmd = new SqlCommand(cmdString, (SqlConnection)conn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.StoredProcedure;

                        cmd.Parameters.AddWithValue("@QuoteID", quoteID);

                        using (SqlDataReader read = cmd.ExecuteReader())
                        {
                            while (read.Read())
                            {
                                // Only the first column, a Guid, is read; LoadLineItemMaster then
                                // loads each master in full while the reader is still open.
                                rc.Add(LoadLineItemMaster(read.GetGuid(0), loadingOptions, quoteSchemaVersion));
                            }
                        }
                    }
                });
            }

            // Load all the unit configurations
            if (loadingOptions.LoadUnitConfigurations)
            {
                // Unit configurations are loaded after either path has finished, so this option
                // works the same way for V2 and legacy quotes.
                foreach (clsLineItemMaster lim in rc)
                {
                    lim.EnsureUnitConfigurationLoaded(true);
                }
            }

            return rc;
        }

		private static void TwoStepCopyExtraFieldsToCustomerPrices(LineItemMasterList lineItemMasterList)
		{
			foreach (clsLineItemMaster lim in lineItemMasterList)
			{
				Stack<clsLineItem> items = new Stack<clsLineItem>();
				foreach (clsLineItem item in lim.LineItems)
				{
					items.Push(item);
				}

				while (items.Count > 0)
				{
					clsLineItem li = items.Pop();

					if (!string.IsNullOrEmpty((string)li.ExtraFields[(int)LineItemExtraFields.ExtraField11]))
					{
						li.CustomerPrice = Convert.ToDouble(li.ExtraFields[(int)LineItemExtraFields.ExtraField11]);
						li.CustomerExtendedPrice = li.CustomerPrice * li.Quantity;

					}

					if (!string.IsNullOrEmpty((string)li.ExtraFields[(int)LineItemExtraFields.ExtraField12]))
					{
						li.MarkupPct = Convert.ToDouble(li.ExtraFields[(int)LineItemExtraFields.ExtraField12]);
					}

					foreach (clsLineItem item in li.LineItems)
					{
						items.Push(item);
					}
				}
			}

		}

		/// <summary>
		/// This does the reverse of TwoStepCopyExtraFieldsToCustomerPrices on one master's tree. It
		/// first saves the current customer price and markup as strings in ExtraField11 and
		/// ExtraField12, then overwrites them with the two-step values. The saving must come before
		/// the overwrite, or the customer values would be lost. Both the ToString and the later
		/// parse use the current culture.
		/// </summary>
		private void TwoStepCopyCustomerPricesToExtraFields(clsLineItemMaster lineItemMaster)
		{
			Stack<clsLineItem> items = new Stack<clsLineItem>();
			foreach (clsLineItem item in lineItemMaster.LineItems)
			{
				items.Push(item);
			}

			while (items.Count > 0)
			{
				clsLineItem li = items.Pop();
				li.ExtraFields[(int)LineItemExtraFields.ExtraField11] = li.CustomerPrice.ToString();
				li.ExtraFields[(int)LineItemExtraFields.ExtraField12] = li.MarkupPct.ToString();

				// Overwrite with the TwoStep equivalents
				li.CustomerPrice = li.TwoStepPrice;
				li.CustomerExtendedPrice = li.TwoStepExtendedPrice;
				// TwoStepMarkupPct is converted to a string and then parsed to a double, whatever
				// its declared type is.
				li.MarkupPct = Convert.ToDouble(li.TwoStepMarkupPct.ToString());

				foreach (clsLineItem item in li.LineItems)
				{
					items.Push(item);
				}
			}
		}

		/// <summary>
		/// The query runs on the caller's connection and transaction, with NOLOCK. A missing quote
		/// row gives null from ExecuteScalar and a NULL QuoteType gives DBNull, and both yield
		/// false, as does any QuoteType other than 1.
		/// </summary>
		private bool IsQuoteTwoStep(Guid quoteID, SqlConnection pplusConn, SqlTransaction trans)
		{
			bool rc = false;
			using (SqlCommand cmd = new SqlCommand(@"SELECT QuoteType FROM Quotes WITH(NOLOCK) WHERE QuoteID=@QuoteID", pplusConn, trans))
			{
				cmd.CommandTimeout = CommandTimeOut;
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@QuoteID", quoteID);

				var dbObj = cmd.ExecuteScalar();
				rc = (dbObj != null && dbObj != DBNull.Value && Convert.ToInt32(dbObj) == 1);
			}

			return rc;
		}

		/// <summary>
		/// This gives the same QuoteType test as IsQuoteTwoStep, but it finds the quote by joining
		/// through the line item master and uses no transaction. A master ID that matches no row
		/// yields false.
		/// </summary>
		private bool IsLIMOnATwoStepQuote(Guid lineItemMasterID, SqlConnection conn)
		{
			bool rc = false;
			using (SqlCommand cmd = new SqlCommand(@"SELECT Q.QuoteType FROM Quotes Q WITH(NOLOCK) JOIN LineItemMaster LIM WITH(NOLOCK) ON Q.QuoteID = LIM.QuoteID WHERE LIM.LineItemMasterID=@LineItemMasterID", conn))
			{
				cmd.CommandTimeout = CommandTimeOut;
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

				var dbObj = cmd.ExecuteScalar();
				rc = (dbObj != null && dbObj != DBNull.Value && Convert.ToInt32(dbObj) == 1);
			}

			return rc;
		}

		public override void DeleteCreditMemo(Guid ID)
        {
            // The delete runs inside the transaction that ExecuteWithRetry supplies.
            m_oRetry.ExecuteWithRetry((conn, trans) =>
            {
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteCreditMemo",
                    (SqlConnection)conn, (SqlTransaction)trans))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);

                    cmd.ExecuteNonQuery();
                }
            });

            // The ERP delete message is sent only after the delete delegate returns, and only when
            // AppConfig is set and its data sync setting asks for discounts and charges to be
            // synced.
            if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
            {
                SendDeleteMessage(ApiMessageKeyType.CreditMemoID, ID.ToString(), "fenmero/v1/creditmemo/" + ID.ToString());
            }
        }

        /// <summary>
        /// If no row is found, this returns a new CreditMemo with nothing set, not null. The
        /// required columns are cast directly, so NULLs in them throw; Description, QuoteID, Status
        /// and CreditMemoTypeID are set only when they are not NULL.
        /// </summary>
        public override CreditMemo GetCreditMemo(Guid ID)
        {
            return m_oRetry.ExecuteWithRetry((conn) => {
                CreditMemo cm = new CreditMemo();

                using (SqlCommand cmd = new SqlCommand("dbo.GetCreditMemo",
                    (SqlConnection)conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@CreditMemoID", ID);

                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        if (read.Read())
                        {
                            cm.CreditMemoID = ID;
                            cm.ClientID = (Guid)read["ClientID"];
                            cm.Amount = Convert.ToDouble(read["Amount"]);
                            cm.DateEntered = (DateTime)read["DateEntered"];
                            if (read["Description"] != DBNull.Value)
                            {
                                cm.Description = (string)read["Description"];
                            }
                            cm.EnteredBy = (Guid)read["EnteredBy"];
                            if (read["QuoteID"] != DBNull.Value)
                            {
                                cm.QuoteID = (Guid)read["QuoteID"];
                            }
                            if (read["Status"] != DBNull.Value)
                            {
                                // Status is stored as an integer and cast to the enum, so a number
                                // with no named member still converts without error.
                                cm.Status = (CreditMemoStatus)Convert.ToInt32(read["Status"]);
                            }
                            if (read["CreditMemoTypeID"] != DBNull.Value)
                            {
                                cm.CreditMemoTypeID = (Guid)read["CreditMemoTypeID"];
                            }
                        }
                    }
                }

                return cm;
            });
        }

        /// <summary>
        /// This deletes every note for the client in one stored procedure call, inside the supplied
        /// transaction.
        /// </summary>
        public override void DeleteClientNotes(Guid ClientID)
        {
            m_oRetry.ExecuteWithRetry((conn, trans) =>
            {
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteClientNotes",
                    (SqlConnection)conn, (SqlTransaction)trans))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ClientID", ClientID);

                    cmd.ExecuteNonQuery();
                }
            });
        }

        public override void DeleteClientNote(Guid ID)
        {
            m_oRetry.ExecuteWithRetry((conn, trans) =>
            {
                using (SqlCommand cmd = new SqlCommand("dbo.DeleteClientNote",
                    (SqlConnection)conn, (SqlTransaction)trans))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);

                    cmd.ExecuteNonQuery();
                }
            });
        }

        /// <summary>
        /// SaveClientNote is called once per note, in list order, with the same client ID; an empty
        /// list does nothing.
        /// </summary>
        public override void SaveClientNotes(ClientNoteList alClientNotes, Guid ClientID)
        {
            foreach (ClientNote cn in alClientNotes)
            {
                this.SaveClientNote(cn, ClientID);
            }
        }

        /// <summary>
        /// An ID with no matching row returns an empty ClientNote, not null. NoteType is stored as
        /// an int and mapped through GetClientNoteType.
        /// </summary>
        public override ClientNote GetClientNote(Guid ID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                ClientNote cliNote = new ClientNote();
                using (SqlCommand cmd = new SqlCommand("dbo.GetClientNote",
                    (SqlConnection)conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    cmd.Parameters.AddWithValue("@ID", ID);

                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        if (read.Read())
                        {
                            cliNote.NoteType = this.GetClientNoteType((int)read["NoteType"]);
                            cliNote.EntryDate = (DateTime)read["EntryDate"];
                            cliNote.ID = (Guid)read["ID"];
                            cliNote.Note = (string)read["Note"];
                            if (read["ExtraField1"] != DBNull.Value) cliNote.ExtraField1 = (string)read["ExtraField1"];
                        }
                    }
                }

                return cliNote;
            });
        }

        public override int ClientNoteCount(Guid ClientID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                int intCount = 0;

                // An empty client ID returns 0 without querying the database.
                if (ClientID != Guid.Empty)
                {
                    using (SqlCommand cmd = new SqlCommand("dbo.GetClientNoteCount",
                        (SqlConnection)conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@ClientID", ClientID);
                        using (SqlDataReader read = cmd.ExecuteReader())
                        {
                            if (read.Read())
                            {
                                // A NULL count is read as 0.
                                if (!read.IsDBNull(0)) intCount = read.GetInt32(0);
                            }
                        }
                    }
                }

                return intCount;
            });
        }

        public override int ClientNoteCount(Guid ClientID, ClientNoteTypes NoteType)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                int intCount = 0;

                using (SqlCommand cmd = new SqlCommand("dbo.GetClientNoteCount",
                    (SqlConnection)conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    cmd.Parameters.AddWithValue("@NoteType", Convert.ToInt32(NoteType));
                    cmd.Parameters.AddWithValue("@UseNoteTypeFilter", true);
                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        if (read.Read())
                        {
                            if (!read.IsDBNull(0)) intCount = read.GetInt32(0);
                        }
                    }
                }

                return intCount;
            });
        }

        public override ClientNoteTypeList GetClientNoteTypes(bool IncludeEnum)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                ClientNoteTypeList cntl = new ClientNoteTypeList();

                // With IncludeEnum, two fixed entries with IDs 0 and 1 are added before the
                // database rows, so they always come first in the list.
                if (IncludeEnum)
                {
                    ClientNoteType cnt = new ClientNoteType(0,
                        ClientNoteTypes.Notes.ToString(), ClientNoteTypes.Notes);
                    cntl.Add(cnt);

                    cnt = new ClientNoteType(1,
                        ClientNoteTypes.Attachment.ToString(), ClientNoteTypes.Attachment);
                    cntl.Add(cnt);
                }

                using (SqlCommand cmd = new SqlCommand("dbo.GetClientNoteTypesInOrder",
                    (SqlConnection)conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        while (read.Read())
                        {
                            ClientNoteType cnt = new ClientNoteType();
                            // The stored int is cast straight to ClientNoteTypes, so a value with
                            // no named member still converts without error.
                            cnt.NoteType = (ClientNoteTypes)(int)read["NoteType"];
                            cnt.ID = (int)read["ID"];
                            cnt.Name = (string)read["Name"];
                            cntl.Add(cnt);
                        }
                    }
                }

                return cntl;
            });
        }

        public override ClientNoteList GetClientNotes(Guid ClientID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                ClientNoteList nl = new ClientNoteList();

                // Notes are added in the order the procedure returns them; a client with no notes
                // gets an empty list.
                using (SqlCommand cmd = new SqlCommand("dbo.GetClientNotesInOrder",
                    (SqlConnection)conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    using (SqlDataReader read = cmd.ExecuteReader())
                    {
                        while (read.Read())
                        {
                            ClientNote cn = new ClientNote();
                            cn.NoteType = this.GetClientNoteType((int)read["NoteType"]);
                            cn.EntryDate = (DateTime)read["EntryDate"];
                            cn.ID = (Guid)read["ID"];
                            cn.Note = (string)read["Note"];
                            if (read["ExtraField1"] != DBNull.Value) cn.ExtraField1 = (string)read["ExtraField1"];

                            nl.Add(cn);
                        }
                    }
                }

                return nl;
            });
        }

        #endregion
    }
}
