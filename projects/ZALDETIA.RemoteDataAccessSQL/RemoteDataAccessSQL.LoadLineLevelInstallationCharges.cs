/*
 * Reads and writes installation charges, special-order attachments, quote dates and warranty data
 * for quotations and line items, using SQL Server stored procedures, text queries and data
 * adapters. Load methods run a command, walk the data reader and copy columns into objects; when a
 * checked column is DBNull, the property keeps its default. Save methods either fill a DataSet
 * through a SqlDataAdapter with a SqlCommandBuilder and call Update, or delete the existing rows
 * and insert new ones from in-memory arrays. Methods that take a SqlConnection run their commands
 * on it without opening it, while the others create their own connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Globalization;

using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using ZALDETIA.StockUnitDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// A SQL implementation of IDataAccess.
	/// </summary>
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		#region Load/Save Installation Charges
		/// <summary>
		/// Builds the charge list for one line item in three passes on the caller's open
		/// connection: the charge rows, then the width and height overrides for the list, then the
		/// ranges for each charge. The result is stored on oLI through Clone. Columns are read by
		/// position, so the result order of InstallationLineLevelChargesGet must match the ordinals
		/// used here.
		/// </summary>
		public override void LoadLineLevelInstallationCharges(clsLineItem oLI, SqlConnection pplusConn)
		{
            var invariantCulture = CultureInfo.InvariantCulture;
            var oLIC = new ChargeList();

            // The command stays bound to pplusConn, and the reader from it must be closed before
            // the next command runs. A SqlConnection without MARS allows only one open reader at a
            // time.
            var oCmdLIIC = new SqlCommand("InstallationLineLevelChargesGet", pplusConn) { CommandType = CommandType.StoredProcedure };
            oCmdLIIC.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

            var rdr = oCmdLIIC.ExecuteReader();
			while(rdr.Read())
			{
                // Ordinals 0 through 20 are read without a DBNull check, and typed getters such as
                // GetInt32 and GetBoolean throw on a null column. The integer columns are cast
                // straight to the enums without validation. The tax columns go through ToString
                // and Double.Parse, so they are parsed with the current culture.
                var oIC = new Charge
				{
					ChargeID = rdr.GetInt32(0),
					UserContext = (UserContexts)rdr.GetInt32(1),
					PriceType = (ChargePriceType)rdr.GetInt32(2),
					IsOverrideCharge = rdr.GetBoolean(3),
					Discountable = rdr.GetBoolean(4),
					ListPrice = Convert.ToDouble(rdr[5]),
					DealerPrice = Convert.ToDouble(rdr[6]),
					CustomerPrice = Convert.ToDouble(rdr[7]),
					MarkupPct = Convert.ToDouble(rdr[8]),
					MarkupAmt = Convert.ToDouble(rdr[9]),
					DealerMarkupPct = Convert.ToDouble(rdr[10]),
					DealerMarkupAmt = Convert.ToDouble(rdr[11]),
					Tax1 = Double.Parse(rdr[12].ToString()),
					Tax2 = Double.Parse(rdr[STD_LIM_FIELDS].ToString()),
					Tax3 = Double.Parse(rdr[14].ToString()),
					Tax4 = Double.Parse(rdr[15].ToString()),
					DealerExtendedPrice = Convert.ToDecimal(rdr[16]),
					CustomerExtendedPrice = Convert.ToDecimal(rdr[17]),
					CustomerIsTaxable = rdr.GetBoolean(18),
					DealerIsTaxable = rdr.GetBoolean(19),
					CustomerChargeQuantity = rdr.GetDecimal(20)
				};


                // Formatting to "yyyy-MM-dd HH:mm:ss" and parsing back drops everything below
                // whole seconds and yields a DateTime of unspecified kind. For example, a stored
                // time of 10:15:30.250 becomes 10:15:30.
                if (rdr[21] != DBNull.Value) {
					oIC.CreateDate = DateTime.ParseExact(((DateTime)rdr[21]).ToString("yyyy-MM-dd HH:mm:ss", invariantCulture), "yyyy-MM-dd HH:mm:ss", invariantCulture);
				}
				if (rdr[22] != DBNull.Value) {
					oIC.LastEditDate = DateTime.ParseExact(((DateTime)rdr[22]).ToString("yyyy-MM-dd HH:mm:ss", invariantCulture), "yyyy-MM-dd HH:mm:ss", invariantCulture);
				}

				// These tax selections and the markup flags below have no null check, so the
				// procedure must always return values for them.
				oIC.DealerTaxSelection		= (InstallationTaxSelections)rdr.GetInt32(23);
				oIC.CustomerTaxSelection	= (InstallationTaxSelections)rdr.GetInt32(24);

                oIC.ApplyMarkups = rdr.GetBoolean(NumberOfExtraFields);
                oIC.ApplyDealerMarkups = rdr.GetBoolean(26);

				oIC.TotalDealerPrice = Convert.ToDecimal(rdr[27]);
				oIC.TotalCustomerPrice = Convert.ToDecimal(rdr[28]);
				oIC.Invoiceable = rdr.GetBoolean(29);

                // From here on, every column is optional. A DBNull leaves the Charge property at
                // whatever the constructor set.
                if (rdr[STD_QUOTE_FIELDS] != DBNull.Value) { oIC.NeedsIntegration = rdr.GetBoolean (STD_QUOTE_FIELDS); } 
				if (rdr[31] != DBNull.Value) {oIC.Deleted = rdr.GetBoolean(31);}
				if (rdr[32] != DBNull.Value) {oIC.ChargeName = rdr.GetString(32);}
				if (rdr[33] != DBNull.Value) {oIC.CategoryName = rdr.GetString(33);}

				// The charge, material, labor and quantity type columns are read with GetByte, so
				// they must be tinyint in the result set before the cast to the enum.
				if (rdr[34] != DBNull.Value) {oIC.DealerChargeType = (InstallationChargeTypes)rdr.GetByte(34);}
				if (rdr[35] != DBNull.Value) {oIC.DealerMaterialType = (InstallationMaterialTypes)rdr.GetByte(35);}	
				if (rdr[36] != DBNull.Value) {oIC.DealerMaterialPrice = rdr.GetDecimal(36);}	
				if (rdr[37] != DBNull.Value) {oIC.DealerMaterialPercent = rdr.GetDecimal(37);}	
				if (rdr[38] != DBNull.Value) {oIC.DealerMaterialUsesChargeQty = rdr.GetBoolean(38);}	
				if (rdr[39] != DBNull.Value) {oIC.DealerLaborType = (InstallationLaborTypes)rdr.GetByte(39);}
				if (rdr[40] != DBNull.Value) {oIC.DealerLaborPrice = rdr.GetDecimal(40);}
				if (rdr[41] != DBNull.Value) {oIC.DealerLaborPercent = rdr.GetDecimal(41);}
				if (rdr[42] != DBNull.Value) {oIC.DealerLaborUsesChargeQty = rdr.GetBoolean(42);}
				if (rdr[43] != DBNull.Value) {oIC.DealerQuantityType	= (InstallationQuantityTypes)rdr.GetByte(43);}
				if (rdr[44] != DBNull.Value) {oIC.DealerChargeQuantity = rdr.GetDecimal(44);}

				if (rdr[STD_LI_FIELDS] != DBNull.Value) {oIC.CustomerChargeType = (InstallationChargeTypes)rdr.GetByte(STD_LI_FIELDS);}
				if (rdr[46] != DBNull.Value) {oIC.CustomerMaterialType = (InstallationMaterialTypes)rdr.GetByte(46);}	
				if (rdr[47] != DBNull.Value) {oIC.CustomerMaterialPrice = rdr.GetDecimal(47);}	
				if (rdr[48] != DBNull.Value) {oIC.CustomerMaterialPercent = rdr.GetDecimal(48);}	
				if (rdr[49] != DBNull.Value) {oIC.CustomerMaterialUsesChargeQty = rdr.GetBoolean(49);}	
				if (rdr[50] != DBNull.Value) {oIC.CustomerLaborType = (InstallationLaborTypes)rdr.GetByte(50);}
				if (rdr[51] != DBNull.Value) {oIC.CustomerLaborPrice = rdr.GetDecimal(51);}
				if (rdr[52] != DBNull.Value) {oIC.CustomerLaborPercent = rdr.GetDecimal(52);}
				if (rdr[53] != DBNull.Value) {oIC.CustomerLaborUsesChargeQty = rdr.GetBoolean(53);}
				if (rdr[54] != DBNull.Value) {oIC.CustomerQuantityType	= (InstallationQuantityTypes)rdr.GetByte(54);}

				if (rdr[55] != DBNull.Value) {oIC.OriginalChargeName = rdr.GetString(55);}
				if (rdr[56] != DBNull.Value) {oIC.OriginalCategoryName = rdr.GetString(56);}

				// Without an AppConfig, ChargeUsesImperialUnits keeps its default. Otherwise it is
				// the inverse of the metric setting.
				if (AppConfig != null)
					oIC.ChargeUsesImperialUnits = !AppConfig.InstallationChargesUseMetricUnits;

				oLIC.Add(oIC);
			}
			// Closing the reader here frees the connection for the override command and for
			// InstallationRangesForLineLevelChargeGet.
			rdr.Close();

			//-------------------------------------------------------------
			//handle line level charge dimensions overrides
			//-------------------------------------------------------------

			using (var oCmdLnLvlChg = new SqlCommand())
			{
				oCmdLnLvlChg.CommandText = "LineItemInstallationChargeDimensionOverridesGet";
				oCmdLnLvlChg.Connection = pplusConn;
				oCmdLnLvlChg.CommandType = CommandType.StoredProcedure;
				oCmdLnLvlChg.Parameters.AddWithValue("@LineItemID",oLI.LineItemID);

				// The overrides belong to the whole list, not to single charges. If several rows
				// come back, each non-null value overwrites the previous one, so the last non-null
				// width and height win. A null column keeps the earlier value.
				using (var rdr2 = oCmdLnLvlChg.ExecuteReader())
				{
					while(rdr2.Read())
					{
						// The columns are read as decimal and converted, so the stored SQL type
						// must be decimal or numeric for GetDecimal to succeed.
						if (rdr2[0] != DBNull.Value) {oLIC.WidthOverride = Convert.ToDouble(rdr2.GetDecimal(0));}
						if (rdr2[1] != DBNull.Value) {oLIC.HeightOverride = Convert.ToDouble(rdr2.GetDecimal(1));}
					}
				}
			}

			foreach (var oIC in oLIC)
            {
				// This runs only after both readers are finished, because each call issues its own
				// command on the same connection.
				InstallationRangesForLineLevelChargeGet(oIC, pplusConn);
			}

			// The line item receives the result of Clone rather than the working list built above.
			oLI.InstallationCharges = oLIC.Clone();
		}
		#endregion

		#region Job Line Item Details
		/// <summary>
		/// Gets data for installation line item additional charges
		/// </summary>
		/// <param name="gLineItemID">Line Item ID</param>
		/// <returns>Charges</returns>
		public override List<LineItemAdditionalCharge> GetLineItemAdditionalChargesByLineItemID(Guid gLineItemID)
		{
			// Every column is looked up by name and checked for DBNull, so a null column leaves
			// the LineItemAdditionalCharge default. No rows gives an empty list.
			var oChargesList = new List<LineItemAdditionalCharge>();

			using (var conn = GetSqlConnection()) 
			using (var cmd = new SqlCommand("GetLineItemAdditionalChargesByLineItemID", conn)) {
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.CommandTimeout = CommandTimeOut;

				cmd.Parameters.Add("@LineItemID", System.Data.SqlDbType.UniqueIdentifier);
				cmd.Parameters["@LineItemID"].Value = gLineItemID;

				using (var rdr = cmd.ExecuteReader()) {
					while (rdr.Read()) {
						var oCharge = new LineItemAdditionalCharge();

						if (rdr["LineItemAdditionalChargeID"] != DBNull.Value) {
							oCharge.LineItemAdditionalChargeID = Convert.ToInt32(rdr["LineItemAdditionalChargeID"]);
						}
						if (rdr["AppointmentID"] != DBNull.Value) {
							oCharge.AppointmentID = Convert.ToInt32(rdr["AppointmentID"]);
						}
						if (rdr["LineItemID"] != DBNull.Value) {
							// LineItemID and QuoteID go through ToString and the Guid constructor,
							// which accepts both a uniqueidentifier column and a string column in
							// a Guid format.
							oCharge.LineItemID = new Guid(rdr["LineItemID"].ToString());
						}
						if (rdr["Description"] != DBNull.Value) {
							oCharge.Description = rdr["Description"].ToString();
						}
						if (rdr["Amount"] != DBNull.Value) {
							oCharge.Amount = Convert.ToDecimal(rdr["Amount"]);
						}
						if (rdr["QuoteID"] != DBNull.Value) {
							oCharge.QuoteID = new Guid(rdr["QuoteID"].ToString());
						}

						oChargesList.Add(oCharge);
					}
				}
			}

			return oChargesList;
		}

		/// <summary>
		/// Tests a return for an item (by LineItemID) to see if the UnitDollarPrice is not equal to the UnitDollarPriceAdjusted
		/// </summary>
		/// <param name="LineItemID">Line Item ID of the item returned</param>
		/// <param name="Price">Actual Price of the item</param>
		/// <returns>True if adjusted amount isn't equal to the actual price.. false if they are equal or DBNull</returns>
		public override bool WorkOrderPricingAdjusted(Guid LineItemID, double Price)
		{
			// Opens its own connection from sDataBaseLocation, independent of any connection the
			// caller holds.
			using (var conn = new SqlConnection())
			{
				conn.ConnectionString = sDataBaseLocation;
				conn.Open();

				using (var cmd = new SqlCommand("GetReturnedUnitsAdjustedPriceByLineItemID", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@LineItemID", LineItemID);

					using (var rdr = cmd.ExecuteReader())
					{
						// Returns true at the first row whose non-null value differs from Price as
						// an exact double comparison. With Price 10.0 and rows 10.0 then 9.5, the
						// second row returns true. No rows, all nulls or all equal values fall
						// through to false.
						while (rdr.Read())
						{
							if (rdr[0] != DBNull.Value && Convert.ToDouble(rdr[0]) != Price)
								return true;
						}
					}
				}
			}
			return false;
		}
		#endregion

		/// <summary>
		/// Upserts the single QuoteDates row for a quotation. It returns without writing anything
		/// if any of the six dates is still DateTime.MinValue.
		/// </summary>
		private void SaveQuoteProductGroupDates(clsQuotation oQD, SqlConnection pplusConn)
		{
			if ((oQD.StartQuoteDate == DateTime.MinValue) || (oQD.StartOrderDate == DateTime.MinValue) || (oQD.StartShipDate == DateTime.MinValue) ||
				(oQD.StopQuoteDate == DateTime.MinValue) || (oQD.StopOrderDate == DateTime.MinValue) || (oQD.StopShipDate == DateTime.MinValue))
			{
				return;
			}

			string sSql = "select ID, QuoteID, StartQuoteDate, StartOrderDate, StartShipDate, StopQuoteDate, StopOrderDate, StopShipDate " + 
				"from QuoteDates where QuoteID = @QuoteID";
			var cmd = new SqlCommand(sSql, pplusConn);  
			SqlParameter param = new SqlParameter("@QuoteID",SqlDbType.UniqueIdentifier);
			param.Value = oQD.QuotationID;
			cmd.Parameters.Add(param);
			cmd.CommandType = CommandType.Text;
			SqlDataAdapter daQD = new SqlDataAdapter(cmd);
			// AddWithKey loads the primary key into the table schema. SqlCommandBuilder needs that
			// key to generate the UPDATE command used when a row already exists.
			daQD.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			SqlCommandBuilder cmdQD = new SqlCommandBuilder(daQD);
			daQD.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			DataSet dsQD = new DataSet();
			daQD.Fill(dsQD, "QuoteDates");
				
			DataRow rowQD;
			bool bNewRow = false;
			// No stored row means a new DataRow is created here and added just before Update, so
			// Update issues an INSERT. Otherwise the first fetched row is modified and updated in
			// place.
			if (dsQD.Tables[0].Rows.Count == 0)
			{
				bNewRow = true;
				rowQD = dsQD.Tables[0].NewRow();
				rowQD["QuoteID"] = oQD.QuotationID;
			}
			else
			{
				rowQD = dsQD.Tables[0].Rows[0];
			}

			if (oQD.StartQuoteDate != DateTime.MinValue)
				rowQD["StartQuoteDate"] = oQD.StartQuoteDate;
			else
				rowQD["StartQuoteDate"] = DBNull.Value;

			if (oQD.StartOrderDate != DateTime.MinValue)
				rowQD["StartOrderDate"] = oQD.StartOrderDate;
			else
				rowQD["StartOrderDate"] = DBNull.Value;

			if (oQD.StartShipDate != DateTime.MinValue)
				rowQD["StartShipDate"] = oQD.StartShipDate;
			else
				rowQD["StartShipDate"] = DBNull.Value;


			if (oQD.StopQuoteDate != DateTime.MinValue)
				rowQD["StopQuoteDate"] = oQD.StopQuoteDate;
			else
				rowQD["StopQuoteDate"] = DBNull.Value;

			if (oQD.StopOrderDate != DateTime.MinValue)
				rowQD["StopOrderDate"] = oQD.StopOrderDate;
			else
				rowQD["StopOrderDate"] = DBNull.Value;

			if (oQD.StopShipDate != DateTime.MinValue)
				rowQD["StopShipDate"] = oQD.StopShipDate;
			else
				rowQD["StopShipDate"] = DBNull.Value;

			if (bNewRow)
				dsQD.Tables[0].Rows.Add(rowQD);

			// Update runs whichever command the row state calls for: an INSERT for an added row or
			// an UPDATE for a modified one.
			daQD.Update(dsQD, "QuoteDates");
		}

		/// <summary>
		/// Replaces all attachments of the quote. It deletes every stored row first, then inserts
		/// one row per entry in SpecialOrderAttachmentFileNameMulti. If that array is null, the
		/// quote ends up with no attachments.
		/// </summary>
		private void SaveQuoteSpecialOrderAttachment(clsQuotation oQD, SqlConnection pplusConn)
		{
			// Delete existing records for this Quote
			var cmdDelete = new SqlCommand("delete from QuoteSpecialOrderAttachment where QuoteID = @QuoteID", pplusConn);  
			SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
			param.Value = oQD.QuotationID;
			cmdDelete.Parameters.Add(param);
			cmdDelete.CommandType = CommandType.Text;
			cmdDelete.ExecuteNonQuery();

			// Fill a new Data Set
			var cmd = new SqlCommand("select * from QuoteSpecialOrderAttachment where 1 = 0", pplusConn);
			cmd.CommandType = CommandType.Text;
			SqlDataAdapter da = new SqlDataAdapter(cmd);
			da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			SqlCommandBuilder cmdBuild = new SqlCommandBuilder(da);
			da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			DataSet ds = new DataSet();
			da.Fill(ds, "QuoteSpecialOrderAttachment");

			// Create a row for each attachment in the Quote
			if (oQD.SpecialOrderAttachmentFileNameMulti != null)
			{
				// SpecialOrderAttachmentDataMulti is indexed in step with the file name array, so
				// it must be at least as long. Otherwise the indexer throws.
				for (int i=0; i<oQD.SpecialOrderAttachmentFileNameMulti.Length; i++)
				{
					DataRow rowQSOA;
					rowQSOA = ds.Tables["QuoteSpecialOrderAttachment"].NewRow();

					rowQSOA["QuoteID"] = oQD.QuotationID;
					rowQSOA["SpecialOrderAttachmentFileName"] = oQD.SpecialOrderAttachmentFileNameMulti[i];
					rowQSOA["SpecialOrderAttachmentData"] = oQD.SpecialOrderAttachmentDataMulti[i];

					ds.Tables["QuoteSpecialOrderAttachment"].Rows.Add(rowQSOA);
				}
			}

			// Cause the IO of data
			da.Update(ds, "QuoteSpecialOrderAttachment");
		}

		/// <summary>
		/// Same delete-then-insert replacement as for quote attachments, but for a line item. The
		/// deletion and the insertion both go through stored procedures, and the inserts are
		/// batched.
		/// </summary>
		private void SaveLineItemSpecialOrderAttachment(clsLineItem oLI, SqlConnection pplusConn)
		{
			// Delete existing records for this Line Item
			var cmdDelete = new SqlCommand("dbo.DeleteLineItemsSpecialOrderAttachment", pplusConn);
			cmdDelete.CommandType = CommandType.StoredProcedure;
			cmdDelete.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
			cmdDelete.ExecuteNonQuery();

			// Use this as a template to create dataset
			var cmd = new SqlCommand("select * from LineItemsSpecialOrderAttachment where 1 = 0", pplusConn);
			cmd.CommandType = CommandType.Text;
			SqlDataAdapter da = new SqlDataAdapter(cmd);
			SqlCommandBuilder cmdBuild = new SqlCommandBuilder(da);
			DataSet ds = new DataSet();
			da.Fill(ds, "LineItemsSpecialOrderAttachment");

			// Set update commands
			da.UpdateBatchSize = 0; // unlimited
			da.InsertCommand = new SqlCommand("dbo.SaveLineItemSpecialOrderAttachment", pplusConn);
			da.InsertCommand.CommandType = CommandType.StoredProcedure;
			// ADO.NET batching requires UpdatedRowSource to be None or OutputParameters. None also
			// means no values are read back into the rows.
			da.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
			da.InsertCommand.Parameters.AddRange(new SqlParameter[] {
				new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier, 8, "LineItemID"),
				new SqlParameter("@SpecialOrderAttachmentFileName", SqlDbType.VarChar, 100, "SpecialOrderAttachmentFileName"),
				new SqlParameter("@SpecialOrderAttachmentData", SqlDbType.Image)});
			// The image parameter is built without a source column, so the column mapping is set
			// separately. Each parameter then takes its value from the matching DataRow column.
			da.InsertCommand.Parameters["@SpecialOrderAttachmentData"].SourceColumn = "SpecialOrderAttachmentData";

			// Create a row for each attachment on the LineItem
			if (oLI.SpecialOrderAttachmentFileNameMulti != null)
			{
				for (int i=0; i<oLI.SpecialOrderAttachmentFileNameMulti.Length; i++)
				{
					DataRow r;
					r = ds.Tables["LineItemsSpecialOrderAttachment"].NewRow();

					r["LineItemID"] = oLI.LineItemID;
					r["SpecialOrderAttachmentFileName"] = oLI.SpecialOrderAttachmentFileNameMulti[i];
					r["SpecialOrderAttachmentData"] = oLI.SpecialOrderAttachmentDataMulti[i];

					ds.Tables["LineItemsSpecialOrderAttachment"].Rows.Add(r);
				}
			}

			da.Update(ds, "LineItemsSpecialOrderAttachment");
		}

		/// <summary>
		/// Saves the warranty header of the quote and then syncs its line items. The header is
		/// upserted and its ID is fetched back for a new insert. Stored line items absent from the
		/// in-memory list are deleted, the remaining ones are inserted or updated, and after any
		/// insert the list is reloaded.
		/// </summary>
		private void SaveQuoteWarrantyInfo(clsQuotation Quote, SqlConnection pplusConn)
		{
			var cmd = new SqlCommand(QuoteWarrantyInfo.CommandString(true), pplusConn);
			SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
			param.Value = Quote.QuotationID;
			cmd.Parameters.Add(param);
			cmd.CommandTimeout = CommandTimeOut;
			cmd.CommandType = CommandType.Text;

			var daWarrInfo = new SqlDataAdapter(cmd);
			var dsWarrInfo = new DataSet();

			SqlCommandBuilder cmdWarrInfo = new SqlCommandBuilder(daWarrInfo);
			daWarrInfo.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			daWarrInfo.Fill(dsWarrInfo, "QuoteWarrantyInfo");

			// handle header: first see if we're updating/inserting
			DataRow rowWarrInfo = null;
			bool bNewRow = false;
			int ID = 0;
			if (dsWarrInfo.Tables[0].Rows.Count == 0)
			{
				rowWarrInfo = dsWarrInfo.Tables[0].NewRow();
				rowWarrInfo["QuoteID"] = Quote.QuotationID;
				bNewRow = true;
			}
			else
			{
				rowWarrInfo = dsWarrInfo.Tables[0].Rows[0];
				// An existing header supplies its ID here. ID stays 0 only when a new header row
				// is inserted.
				ID = int.Parse(dsWarrInfo.Tables[0].Rows[0]["ID"].ToString());
			}

			// set values in header
			Quote.WarrantyInfo.FillWarrantyInfoRow(ref rowWarrInfo);

			// insert/update anything if we're no new
			if (bNewRow)
				dsWarrInfo.Tables[0].Rows.Add(rowWarrInfo);
			daWarrInfo.Update(dsWarrInfo, "QuoteWarrantyInfo");

			// pull id & dataset again if we're new (to get returned ID)
			if (ID == 0)
			{
				dsWarrInfo = new DataSet();
				daWarrInfo.Fill(dsWarrInfo, "QuoteWarrantyInfo");
				ID = int.Parse(dsWarrInfo.Tables[0].Rows[0]["ID"].ToString());

				Quote.WarrantyInfo.ID = ID;
			}

			// do Line Items
			cmd = new SqlCommand(QuoteWarrantyLineItem.CommandString(true), pplusConn);
			SqlParameter param2 = new SqlParameter("@QuoteWarrantyInfoID", SqlDbType.Int);
			param2.Value = ID;
			cmd.Parameters.Add(param2);
			cmd.CommandTimeout = CommandTimeOut;
			cmd.CommandType = CommandType.Text;

			daWarrInfo = new SqlDataAdapter(cmd);
			dsWarrInfo = new DataSet();

			cmdWarrInfo = new SqlCommandBuilder(daWarrInfo);
			daWarrInfo.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			daWarrInfo.Fill(dsWarrInfo, "QuoteWarrantyInfoLineItems");

			// handle line items: add all to dictonary
			var dicExisting = new Dictionary<int, int>();
			foreach (DataRow row in dsWarrInfo.Tables[0].Rows)
			{
				// A probe item carrying only the ID is tested with Contains, so the match depends
				// on how QuoteWarrantyLineItem defines equality. Unmatched items are deleted
				// straight away with their own command, while their DataRows stay unchanged in the
				// DataSet.
				var li = new QuoteWarrantyLineItem();
				li.ID = int.Parse(row["ID"].ToString());

				if (Quote.WarrantyInfo.LineItems.Contains(li))
				{
					dicExisting[li.ID] = dsWarrInfo.Tables[0].Rows.IndexOf(row);
				}
				else
				{
					DeleteQuoteWarrantyInfoLineItem(pplusConn, li.ID);
				}
			}

			// handle insert/updates
			int index = 0;
			bool bNewLI = false;
			// An ID of 0 marks a new item that gets a fresh row under the header. Any other ID
			// must be in dicExisting, or the lookup throws KeyNotFoundException.
			foreach (QuoteWarrantyLineItem li in Quote.WarrantyInfo.LineItems)
			{
				bNewRow = false;

				// figure out if we're new or not
				if (li.ID == 0)
				{
					// new
					rowWarrInfo = dsWarrInfo.Tables[0].NewRow();
					rowWarrInfo["QuoteWarrantyInfoID"] = ID;
					bNewRow = bNewLI = true;
				}
				else
				{
					index = dicExisting[li.ID];
					rowWarrInfo = dsWarrInfo.Tables[0].Rows[index];
				}

				// set values
				li.FillWarrantyInfoLineItemRow(ref rowWarrInfo);

				// handle
				if (bNewRow)
					dsWarrInfo.Tables[0].Rows.Add(rowWarrInfo);
			}

			// Inserts the added rows and updates the modified ones through the builder-generated
			// commands.
			daWarrInfo.Update(dsWarrInfo, "QuoteWarrantyInfoLineItems");

			// need to reload line items if we inserted something (to get IDs)
			// re-add all as if we're new
			if (bNewLI)
			{
				Quote.WarrantyInfo.LineItems.Clear();

				SqlDataReader rdr = cmd.ExecuteReader();
				while (rdr.Read())
				{
					var li = new QuoteWarrantyLineItem();
					li.LoadWarrantyInfoLineItem(rdr);
					Quote.WarrantyInfo.LineItems.Add(li);
				}
				rdr.Close();
			}

		}

		/// <summary>
		/// With a null connection, opens one from sDataBaseLocation and calls itself again with it.
		/// That way the delete always runs on an open connection, either the caller's or its own.
		/// </summary>
		public override void DeleteQuoteWarrantyInfoLineItem(SqlConnection pplusConn, int ID)
		{
			if (pplusConn == null)
			{
				using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
				{
					conn.Open();
					DeleteQuoteWarrantyInfoLineItem(conn, ID);
					conn.Close();
				}
			}
			else
			{
				string sSql = "delete from QuoteWarrantyInfoLineItems where ID = @ID";
				using (var cmd = new SqlCommand(sSql, pplusConn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.Parameters.AddWithValue("@ID", ID);
					cmd.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// Looks up a quote by PO number and reads only the first row. It returns true whenever a
		/// row exists, even if both columns are null. The out values default to Guid.Empty and
		/// string.Empty.
		/// </summary>
		public override bool FindQuoteForWarrantyInfo(string poNumber, out Guid quoteID, out string originalWarrantyInfoOrderNumber)
		{
			bool result = false;
			quoteID = Guid.Empty;
			originalWarrantyInfoOrderNumber = string.Empty;

			using (var conn = new SqlConnection(sDataBaseLocation))
			using (var cmd = new SqlCommand("FindQuoteForWarrantyInfo", conn))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@PONumber", poNumber);
				conn.Open();

				using (var rdr = cmd.ExecuteReader())
				{
					if (rdr.Read())
					{
						// The direct casts require QuoteID to be a uniqueidentifier and
						// OriginalOrderNumber to be a string type in the result.
						if (rdr["QuoteID"] != DBNull.Value) { quoteID = (Guid)rdr["QuoteID"]; }
						if (rdr["OriginalOrderNumber"] != DBNull.Value) { originalWarrantyInfoOrderNumber = (string)rdr["OriginalOrderNumber"]; }
						result = true;
					}
					rdr.Close();
				}
			}
			return result;
		}



		/// <summary>
		/// Reads only the first row of FindQuoteByDesignName. It returns Guid.Empty when there are
		/// no rows or when QuoteID is null.
		/// </summary>
		public override Guid FindQuoteByDesignName(string DesignName, bool SetReadOnly)
		{
			Guid quoteId = Guid.Empty;

			using (var conn = new SqlConnection(sDataBaseLocation))
			using (var cmd = new SqlCommand("FindQuoteByDesignName", conn))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@DesignName", DesignName);
				conn.Open();

				using (var rdr = cmd.ExecuteReader())
				{
					if (rdr.Read())
					{
						if (rdr["QuoteID"] != DBNull.Value) { quoteId = (Guid)rdr["QuoteID"]; }
					}
					rdr.Close();
				}
			}

			return quoteId;
		}

		/// <summary>
		/// Opens a connection from sDataBaseLocation and delegates to the overload that takes a
		/// connection. The connection is disposed once the string is returned.
		/// </summary>
		public override string LoadEDIString(Guid lineItemID)
		{
			using (var conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();
				return LoadEDIString(lineItemID, conn);
			}
		}

		private string LoadEDIString(Guid lineItemID, SqlConnection connection)
		{
			string edi = string.Empty;

			using (var cmd = new SqlCommand("LoadLineItemEDIString", connection))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@LineItemID", lineItemID);

				using (var rdr = cmd.ExecuteReader())
				{
					// Every row is read and each non-null EDIString overwrites the previous one,
					// so the last non-null value is returned. Without one, the result is the empty
					// string.
					while (rdr.Read())
					{
						if (rdr["EDIString"] != DBNull.Value) { edi = rdr["EDIString"].ToString(); }
					}
					rdr.Close();
				}
			}

			return edi;
		}

		/// <summary>
		/// Builds one QuoteWarrantyLineItemInfo per returned row. Nulls leave the defaults, and no
		/// rows gives an empty list.
		/// </summary>
		public override QuoteWarrantyLineItemInfoList GetAllLinesForWarrantyInfo(Guid quoteID)
		{
			var list = new QuoteWarrantyLineItemInfoList();

			using (var conn = new SqlConnection(sDataBaseLocation))
			using (var cmd = new SqlCommand("GetAllLinesForWarrantyInfo", conn))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@QuoteID", quoteID);
				conn.Open();

				using (SqlDataReader rdr = cmd.ExecuteReader())
				{
					while (rdr.Read())
					{
						var item = new QuoteWarrantyLineItemInfo();

						// The direct casts require exact SQL types: int for the number columns,
						// uniqueidentifier for the IDs and a string type for the text columns. Any
						// other type throws InvalidCastException.
						if (rdr["LineNumber"] != DBNull.Value) { item.LineNumber = (int)rdr["LineNumber"]; }
						if (rdr["LineItemID"] != DBNull.Value) { item.LineItemID = (Guid)rdr["LineItemID"]; }
						if (rdr["LIMItemID"] != DBNull.Value) { item.LIMItemID = (int)rdr["LIMItemID"]; }
						if (rdr["LIMLineNumber"] != DBNull.Value) { item.LIMLineNumber = (int)rdr["LIMLineNumber"]; }
						if (rdr["Description"] != DBNull.Value) { item.Description = (string)rdr["Description"]; }
						if (rdr["Series"] != DBNull.Value) { item.Series = (string)rdr["Series"]; }
						if (rdr["Category1"] != DBNull.Value) { item.Category1 = (string)rdr["Category1"]; }
						// Field7 and Field8 are stored in the ExtraField7 and ExtraField8
						// properties.
						if (rdr["Field7"] != DBNull.Value) { item.ExtraField7 = (string)rdr["Field7"]; }
						if (rdr["Field8"] != DBNull.Value) { item.ExtraField8 = (string)rdr["Field8"]; }
						if (rdr["LineItemMasterID"] != DBNull.Value) { item.LineItemMasterID = (Guid)rdr["LineItemMasterID"]; }
						// Convert.ToBoolean accepts bit or numeric values, so ReorderFlag is more
						// lenient about its SQL type than the cast columns.
						if (rdr["ReorderFlag"] != DBNull.Value) { item.ReorderFlag = Convert.ToBoolean(rdr["ReorderFlag"]); }

						list.Add(item);
					}

					rdr.Close();
				}
			}

			return list;
		}
	}
}
