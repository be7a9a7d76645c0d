/*
 * Persists a quote line item's discounts, discount codes, cost modifiers and pricing modifiers,
 * plus quote-level side data, through a caller-supplied connection and transaction. Each line-item
 * collection is rewritten the same way: a delete helper first removes every stored row for the
 * line item, then one row is inserted per entry, with its position in the collection stored as the
 * order value. The EditQuote overloads all funnel into one method that hands the work to
 * AddSmartQuote. The helpers also build INSERT/UPDATE text from a command's parameter list, load,
 * create and save compressed history XML, and remove setup charges.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Data;
using System.Data.SqlClient;

using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using TormeVex;
using TormeVex.DataContracts;
using TormeVex.Payments;
using TormeVex.DataContracts.AccountsPayable;
using TormeVex.DataContracts.AccountsReceivable;
using TormeVex.NameValue;
using TormeVex.Paradigm;
using TormeVex.Quotation;
using TormeVex.Quotation.AssociatedProductItem;
using TormeVex.Quotation.Events;
using TormeVex.Location;
using TormeVex.Messages;
using TormeVex.Ordering;
using TormeVex.Picking;
using TormeVex.Product;
using TormeVex.Production;
using TormeVex.Reporting;
using TormeVex.Reporting.UI;
using TormeVex.Resources;
using TormeVex.SpecialOrder;
using TormeVex.Tablet;
using TormeVex.Tablet.Statistics;
using TormeVex.TrafficControl;
using TormeVex.Users;

using WeltaRia;
using ZALDETIA.ResourceSchedulingLibrary;
using ZALDETIA.UnitConfigurationDataAccess;
using ZALDETIA.StockUnit.DataAccess;

using IStockUnit.DataAccess;
using ZALDETIA.BaseCampIntegrationLibrary.DataContracts;
using ZALDETIA.ResourceSchedulingDataAccess;
using ProductCalendar = TormeVex.Location.ProductCalendar;
using ProductCalendarDetail = TormeVex.Location.ProductCalendarDetail;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region Private

		private void UpdateDiscounts(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified, SqlTransaction trans)
		{
			SqlCommand cmd;
			int disCount = 0;

			// Existing rows are removed first so the inserts below never mix with discounts from
			// an earlier save.
			DeleteLineItemDiscounts(oLI.LineItemID, pplusConn, trans);
			cmd = new SqlCommand("dbo.AddLineItemDiscount", pplusConn, trans);
			cmd.CommandType = CommandType.StoredProcedure;

			// Adding in the discounts that are stored in the LineItem to store in the database
			foreach (clsNameValueVisible dis in oLI.Discounts)
			{
				cmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
				cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
				cmd.Parameters.AddWithValue("@DiscountName", dis.Name);
				cmd.Parameters.AddWithValue("@DiscountValue", Convert.ToSingle(dis.Value));
				cmd.Parameters.AddWithValue("@DiscountVisible", dis.Visible);
				cmd.Parameters.AddWithValue("@DiscountOrder", disCount);
				cmd.Parameters.AddWithValue("@DiscountCustom", dis.Custom);
				cmd.Parameters.AddWithValue("@DiscountOverRide", dis.Override);
				cmd.Parameters.AddWithValue("@ModOverrideType", Convert.ToInt32(dis.ModOverrideType));

				// An empty OriginalValue falls back to the current Value. A discount with Value
				// "10" and OriginalValue "" is therefore stored with both values as 10.
				if (dis.OriginalValue.Length > 0)
					cmd.Parameters.AddWithValue("@DiscountOriginalValue", Convert.ToSingle(dis.OriginalValue));
				else
					cmd.Parameters.AddWithValue("@DiscountOriginalValue", Convert.ToSingle(dis.Value));

				// @SequenceID, @Grouper and @PromotionID are only sent when they carry a value
				// (SequenceID >= 0, a non-empty Grouper, a PromotionID other than 0). Otherwise
				// the parameter is left out of the call entirely.
				if (dis.SequenceID >= 0)
					cmd.Parameters.AddWithValue("@SequenceID", dis.SequenceID);
				
				if (dis.Grouper != null && dis.Grouper.Length > 0)
					cmd.Parameters.AddWithValue("@Grouper", dis.Grouper);

				if (dis.PromotionID != 0)
					cmd.Parameters.AddWithValue("@PromotionID", dis.PromotionID);

				cmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
				cmd.ExecuteNonQuery();

				disCount++;
				// Clearing is required because the same command is reused. Without it the next
				// iteration would add a second @ID and every other parameter again.
				cmd.Parameters.Clear();
			}
		}
		private void DeleteLineItemDiscountCodes(Guid LineItemID, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand myCommand = new SqlCommand("dbo.DeleteLineItemDiscountCodes", pplusConn, trans);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.AddWithValue("@LineItemID", LineItemID);
			myCommand.ExecuteNonQuery();
		}
		private void DeleteLineItemDiscounts(Guid LineItemID, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand myCommand = new SqlCommand("dbo.DeleteLineItemDiscounts", pplusConn, trans);
			myCommand.CommandTimeout = CommandTimeOut;
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.AddWithValue("@LineItemID", LineItemID);
			myCommand.ExecuteNonQuery();
		}
		/// <summary>
		/// Rewrites LineItemDiscountCodes for the line item, and then
		/// LineItemDiscountCodeToPriceMod when any code carries pricing modifiers. Both tables are
		/// filled with DataAdapter batches rather than per-row commands. Codes A (modifiers X, Y)
		/// and B (none) give two code rows and two mapping rows: A–X and A–Y.
		/// </summary>
		private void UpdateDiscountCodes(clsLineItem oLI, SqlConnection pplusConn, DateTime quoteLastModified, SqlTransaction trans)
		{
			SqlCommand sqlCMD;
			SqlDataAdapter dataAdapter;
			DataSet dataSet;
			DataTable dataTable;
			DataRowCollection dataRows;

			bool atLeastOnePriceModExists = false;

			// Old codes are deleted even when the new list is empty, so an empty list clears the
			// stored codes before the early return.
			DeleteLineItemDiscountCodes(oLI.LineItemID, pplusConn, trans);
			if (((ArrayList)oLI.DiscountCodes).Count == 0)
				return;

			// "1=0" returns no rows, only the table's columns. AddWithKey also loads the key
			// information, so NewRow yields a correctly shaped empty row.
			sqlCMD = new SqlCommand("Select * from LineItemDiscountCodes where 1=0", pplusConn, trans);
			sqlCMD.CommandTimeout = CommandTimeOut;
			sqlCMD.CommandType = CommandType.Text;
			dataAdapter = new SqlDataAdapter(sqlCMD);
			dataSet = new DataSet();
			// The builder is not kept in a variable, but it attaches itself to the adapter. That
			// is what gives dataAdapter.Update an insert command for the added rows.
			new SqlCommandBuilder(dataAdapter);
			dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
			dataAdapter.Fill(dataSet, "LineItemDiscountCodes");
			dataTable = dataSet.Tables[0];
			dataRows = dataTable.Rows;

			//Get the ID of the inserted lineItem                
			Guid newLineItemID = oLI.LineItemID;

			DataRow row;

			for (int index = 0; index < ((ArrayList)oLI.DiscountCodes).Count; index++)
			{
				DiscountCode dc = (DiscountCode)((ArrayList)oLI.DiscountCodes)[index];

				row = dataTable.NewRow();
				row["ID"] = Guid.NewGuid();
				row["LineItemID"] = newLineItemID;
				row["Name"] = dc.Name;
				row["AutoGenerated"] = dc.AutoGenerated;
				row["QuoteLastModified"] = quoteLastModified;
				dataRows.Add(row);
				// Only records whether the second table needs writing; the modifiers themselves
				// are collected in the second loop.
				if (dc.GetPricingModifiersCount() > 0)
				{
					atLeastOnePriceModExists = true;
				}
			}
			// Sends every row added above as inserts, in one Update call against the open
			// transaction.
			dataAdapter.Update(dataSet, "LineItemDiscountCodes");

			if (atLeastOnePriceModExists == true)
			{
				// Same schema-only fill and command-builder setup as above, for the
				// code-to-modifier mapping table.
				sqlCMD = new SqlCommand("SELECT * FROM LineItemDiscountCodeToPriceMod WHERE 1=0", pplusConn, trans);
				sqlCMD.CommandTimeout = CommandTimeOut;
				sqlCMD.CommandType = CommandType.Text;
				dataAdapter = new SqlDataAdapter(sqlCMD);
				dataSet = new DataSet();
				new SqlCommandBuilder(dataAdapter);
				dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				dataAdapter.Fill(dataSet, "LineItemDiscountCodeToPriceMod");
				dataTable = dataSet.Tables[0];
				dataRows = dataTable.Rows;


				for (int index = 0; index < ((ArrayList)oLI.DiscountCodes).Count; index++)
				{
					DiscountCode dc = (DiscountCode)((ArrayList)oLI.DiscountCodes)[index];

					string discountCodeName = dc.Name;

					ICollection<string> priceMods = dc.GetPricingModifiers();
					// Writes one mapping row per modifier of each code, keyed by the code's Name.
					// Codes without modifiers contribute no rows here.
					foreach (string priceMod in priceMods)
					{
						row = dataTable.NewRow();
						row["ID"] = Guid.NewGuid();
						row["LineItemID"] = newLineItemID;
						row["DiscountCode"] = discountCodeName;
						row["PriceMod"] = priceMod;
						row["QuoteLastModified"] = quoteLastModified;
						dataRows.Add(row);
					}
				}

				dataAdapter.Update(dataSet, "LineItemDiscountCodeToPriceMod");
			}
		}
		private void UpdateCostMods(clsLineItem oLI, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand myCommand;
			int modCount = 0;

			DeleteLineItemCostMods(oLI.LineItemID, pplusConn, trans);
			myCommand = new SqlCommand("dbo.AddLineItemCostMod", pplusConn, trans);
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
			myCommand.Parameters.Add("@ModName", DetermineI18NStatus.GetVarCharType(ConnectionString));
			myCommand.Parameters.Add("@ModValue", SqlDbType.Money);
			myCommand.Parameters.Add("@ModQuantity", SqlDbType.Float);
			myCommand.Parameters.Add("@ModVisible", SqlDbType.Int);
			myCommand.Parameters.Add("@ModOrder", SqlDbType.Int);
			myCommand.Parameters.Add("@Custom", SqlDbType.Int);
			myCommand.Parameters.Add("@OverRide", SqlDbType.Int);
			myCommand.Parameters.Add("@ModOverrideType", SqlDbType.TinyInt);
			myCommand.Parameters.Add("@ModItemNumber", DetermineI18NStatus.GetVarCharType(ConnectionString));
			myCommand.Parameters.Add("@SequenceID", SqlDbType.Int);

			foreach (clsNameValueVisible cm in oLI.CostMods)
			{
				myCommand.Parameters["@LineItemID"].Value = oLI.LineItemID;
				myCommand.Parameters["@ModName"].Value = cm.Name;
				myCommand.Parameters["@ModValue"].Value = Convert.ToSingle(cm.Value);
				myCommand.Parameters["@ModQuantity"].Value = cm.ModQuantity;
				myCommand.Parameters["@ModVisible"].Value = cm.Visible;
				myCommand.Parameters["@ModOrder"].Value = modCount;
				myCommand.Parameters["@Custom"].Value = cm.Custom;
				myCommand.Parameters["@OverRide"].Value = cm.Override;
				myCommand.Parameters["@ModOverrideType"].Value = Convert.ToInt32(cm.ModOverrideType);

				// An empty or null ModItemNumber, and a negative SequenceID, are stored as DBNull
				// rather than as "" or -1.
				if (cm.ModItemNumber != null && cm.ModItemNumber.Length > 0)
					myCommand.Parameters["@ModItemNumber"].Value = cm.ModItemNumber;
				else
					myCommand.Parameters["@ModItemNumber"].Value = DBNull.Value;

				if (cm.SequenceID >= 0)
					myCommand.Parameters["@SequenceID"].Value = cm.SequenceID;
				else
					myCommand.Parameters["@SequenceID"].Value = DBNull.Value;

				myCommand.ExecuteNonQuery();
				modCount++;
			}
		}
		/// <summary>
		/// Rewrites LineItemPriceMods for the line item. LineItemIDInt picks the key scheme: when
		/// it is null, rows are keyed by the Guid LineItemID with a fresh Guid ID; otherwise by
		/// LineItemIDInt, and no ID column is written. The delete uses the same key choice, so old
		/// rows are found by the same column the new ones are written with.
		/// </summary>
		private void UpdatePricingMods(clsLineItem oLI, SqlConnection pplusConn, long? LineItemIDInt, DateTime quoteLastModified, SqlTransaction trans)
		{
			DeleteLineItemPriceMods(oLI.LineItemID, pplusConn, LineItemIDInt, trans);
			string sql = String.Empty;

			if (LineItemIDInt == null)
			{
				sql = "INSERT LineItemPriceMods (ID,LineItemID,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified) ";
				sql += "VALUES (@ID,@LineItemID,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
			}
			else
			{
				sql = "INSERT LineItemPriceMods (LineItemIDInt,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified) ";
				sql += "VALUES (@LineItemIDInt,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
			}

			int modCount = 0;
			foreach (clsNameValueVisible pm in oLI.PricingModifiers)
			{
				// A new command is built and disposed for each modifier, so its parameter list
				// starts empty each time.
				using (SqlCommand myCommand = new SqlCommand(sql, pplusConn, trans))
				{
					if (LineItemIDInt != null)
					{
						myCommand.Parameters.AddWithValue("@LineItemIDInt", (long)LineItemIDInt);
					}
					else
					{
						myCommand.Parameters.AddWithValue("@ID", Guid.NewGuid());
						myCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
					}

					myCommand.Parameters.AddWithValue("@ModName", pm.Name);
					myCommand.Parameters.AddWithValue("@ModValue", Convert.ToSingle(pm.Value));
					myCommand.Parameters.AddWithValue("@ModVisible", pm.Visible);
					myCommand.Parameters.AddWithValue("@ModOrder", modCount);
					myCommand.Parameters.AddWithValue("@Custom", pm.Custom);
					myCommand.Parameters.AddWithValue("@OverRide", pm.Override);
					// Like UpdateDiscounts, an empty OriginalValue falls back to Value. A missing
					// ModItemNumber or Grouper, and a negative SequenceID, become DBNull.
					myCommand.Parameters.AddWithValue("@OriginalValue", pm.OriginalValue.Length > 0 ? Convert.ToSingle(pm.OriginalValue) : Convert.ToSingle(pm.Value));
					myCommand.Parameters.AddWithValue("@ModItemNumber", String.IsNullOrEmpty(pm.ModItemNumber) ? DBNull.Value : (object)pm.ModItemNumber);
					myCommand.Parameters.AddWithValue("@ModQuantity", pm.ModQuantity);
					myCommand.Parameters.AddWithValue("@ModOverrideType", (int)pm.ModOverrideType);
					myCommand.Parameters.AddWithValue("@SequenceID", pm.SequenceID >= 0 ? (object)pm.SequenceID : DBNull.Value);
					myCommand.Parameters.AddWithValue("@Grouper", String.IsNullOrEmpty(pm.Grouper) ? DBNull.Value : (object)pm.Grouper);
					myCommand.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
					myCommand.ExecuteNonQuery();
				}
				// Counts every modifier, so ModOrder follows the position in oLI.PricingModifiers
				// starting at 0.
				modCount++;
			}
		}
		/// <summary>
		/// Same process as UpdatePricingMods, but against LineItemCustomerPriceMods and
		/// oLI.PricingModifiersCustomer, with the same Guid-or-integer key choice.
		/// </summary>
		private void UpdatePricingModsCustomer(clsLineItem oLI, SqlConnection pplusConn, long? LineItemIDInt, DateTime quoteLastModified, SqlTransaction trans)
		{
			DeleteLineItemCustomerPriceMods(oLI.LineItemID, pplusConn, LineItemIDInt, trans);
			string sql = String.Empty;

			if (LineItemIDInt == null)
			{
				sql = "INSERT LineItemCustomerPriceMods (ID,LineItemID,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified)";
				sql += "VALUES (@ID,@LineItemID,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
			}
			else
			{
				sql = "INSERT LineItemCustomerPriceMods (LineItemIDInt,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified)";
				sql += "VALUES (@LineItemIDInt,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
			}

			int modCount = 0;
			foreach (clsNameValueVisible pm in oLI.PricingModifiersCustomer)
			{
				using (SqlCommand myCommand = new SqlCommand(sql, pplusConn, trans))
				{
					if (LineItemIDInt != null)
					{
						myCommand.Parameters.AddWithValue("@LineItemIDInt", (long)LineItemIDInt);
					}
					else
					{
						myCommand.Parameters.AddWithValue("@ID", Guid.NewGuid());
						myCommand.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
					}

					myCommand.Parameters.AddWithValue("@ModName", pm.Name);
					myCommand.Parameters.AddWithValue("@ModValue", Convert.ToSingle(pm.Value));
					myCommand.Parameters.AddWithValue("@ModVisible", pm.Visible);
					myCommand.Parameters.AddWithValue("@ModOrder", modCount);
					myCommand.Parameters.AddWithValue("@Custom", pm.Custom);
					myCommand.Parameters.AddWithValue("@OverRide", pm.Override);
					myCommand.Parameters.AddWithValue("@OriginalValue", pm.OriginalValue.Length > 0 ? Convert.ToSingle(pm.OriginalValue) : Convert.ToSingle(pm.Value));
					myCommand.Parameters.AddWithValue("@ModItemNumber", String.IsNullOrEmpty(pm.ModItemNumber) ? DBNull.Value : (object)pm.ModItemNumber);
					myCommand.Parameters.AddWithValue("@ModQuantity", pm.ModQuantity);
					myCommand.Parameters.AddWithValue("@ModOverrideType", (int)pm.ModOverrideType);
					myCommand.Parameters.AddWithValue("@SequenceID", pm.SequenceID >= 0 ? (object)pm.SequenceID : DBNull.Value);
					myCommand.Parameters.AddWithValue("@Grouper", String.IsNullOrEmpty(pm.Grouper) ? DBNull.Value : (object)pm.Grouper);
					myCommand.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
					myCommand.ExecuteNonQuery();
				}
				modCount++;
			}
		}

		/// <summary>
		/// Deletes price modifier rows by LineItemID when LineItemIDInt is null, otherwise by
		/// LineItemIDInt. The Guid parameter is typed explicitly as UniqueIdentifier. The integer
		/// one is inferred from its boxed long value.
		/// </summary>
		private void DeleteLineItemPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt, SqlTransaction trans)
		{
			SqlCommand myCommand = new SqlCommand();
			myCommand.Connection = pplusConn;
			myCommand.CommandType = CommandType.Text;
			myCommand.CommandTimeout = CommandTimeOut;
			myCommand.Transaction = trans;

			if (LineItemIDInt == null)
			{
				myCommand.CommandText = "DELETE FROM LineItemPriceMods WHERE LineItemID = @Line";
				myCommand.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
			}
			else
			{
				myCommand.CommandText = "DELETE FROM LineItemPriceMods WHERE LineItemIDInt = @Line";
				myCommand.Parameters.AddWithValue("@Line", LineItemIDInt);
			}
			myCommand.ExecuteNonQuery();
		}
		private void DeleteLineItemCostMods(Guid LineItemID, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand myCommand = new SqlCommand("dbo.DeleteLineItemCostMods", pplusConn, trans);
			myCommand.CommandTimeout = CommandTimeOut;
			myCommand.CommandType = CommandType.StoredProcedure;
			myCommand.Parameters.AddWithValue("@LineItemID", LineItemID);
			myCommand.ExecuteNonQuery();
		}
		/// <summary>
		/// Mirrors DeleteLineItemPriceMods for LineItemCustomerPriceMods. The key column and the
		/// parameter both follow whether LineItemIDInt is null.
		/// </summary>
		private void DeleteLineItemCustomerPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt, SqlTransaction trans)
		{
			string sql = String.Empty;
			if (LineItemIDInt == null)
			{
				sql = "DELETE FROM LineItemCustomerPriceMods WHERE LineItemID = @Line";
			}
			else
			{
				sql = "DELETE FROM LineItemCustomerPriceMods WHERE LineItemIDInt = @Line";
			}

			SqlCommand myCommand = new SqlCommand(sql, pplusConn, trans);
			myCommand.CommandType = CommandType.Text;
			myCommand.CommandTimeout = CommandTimeOut;
			if (LineItemIDInt == null)
				myCommand.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
			else
				myCommand.Parameters.AddWithValue("@Line", LineItemIDInt.Value);
			myCommand.ExecuteNonQuery();
		}
		#endregion


		/// <summary>
		/// The DeleteMissingLines argument is not passed on. This overload, like the other
		/// EditQuote overloads, ends up in the three-argument version with no history override.
		/// </summary>
		public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines)
		{
            Guid t;
			return EditQuote(oQD, DeleteMissingLines, out t);
		}

		public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines, out Guid quoteHistoryID)
		{
			return EditQuote(oQD, out quoteHistoryID);
		}

		public override bool EditQuote(clsQuotation oQD)
		{
			Guid t;
			return this.EditQuote(oQD, out t);
		}

		public override bool EditQuote(TormeVex.Quotation.clsQuotation oQD, out Guid quoteHistoryID)
		{
			return this.EditQuote(oQD, null, out quoteHistoryID);
		}

		/// <summary>
		/// All saving is done by AddSmartQuote. Only quoteHistoryID is passed back; the other
		/// outputs are dropped. The method returns true whenever AddSmartQuote returns without
		/// throwing.
		/// </summary>
		public bool EditQuote(TormeVex.Quotation.clsQuotation oQD, TormeVex.Quotation.HistoryAction? overrideHistoryAction, out Guid quoteHistoryID)
		{
			bool lineItemWFStatusONLYUpdated;
			DateTime prevQuoteLastModified;
			DateTime quoteLastModified;
			#region "Smart Quote"
			this.AddSmartQuote(oQD, overrideHistoryAction, out quoteHistoryID, out lineItemWFStatusONLYUpdated, out prevQuoteLastModified, out quoteLastModified);
			#endregion

			return true;

		}

        /// <summary>
        /// This function saves stuff that doesn't have anything to do with the quote schema changing.
        /// </summary>
        /// <param name="oQD"></param>
        /// <param name="pplusConn"></param>
        /// <param name="existingData"></param>
        /// <param name="trans"></param>
        private void SaveQuoteSchemaIndependentFunctions(clsQuotation oQD, SqlConnection pplusConn, QuoteExistingData existingData, SqlTransaction trans)
		{
			#region SaveQuoteProductGroupDates
			// Each save below runs on the same connection and transaction, so they commit or roll
			// back together with the caller's work.
			SaveQuoteProductGroupDates(oQD, pplusConn, trans);
			#endregion

			#region SaveQuoteSpecialOrderAttachment
			SaveQuoteSpecialOrderAttachment(oQD, pplusConn, trans);
			#endregion

			#region SaveQuoteNotes
			SaveQuoteNotes(oQD.QuotationID, oQD.Notes, pplusConn, existingData.NewQuoteLastModified, trans);
			#endregion

			#region SaveDealerVendorQuotes
			SaveDealerVendorQuotes(oQD, pplusConn, trans);
			#endregion

			#region SaveQuoteAttachments
			SaveQuoteAttachments(oQD, pplusConn, trans);
			#endregion

			#region SaveQuoteWFInfo
			// Save the WFInfo of the Quote only if the Quote's WFInfo is changed.
            if (oQD.QuoteWFInfo.SaveRequired)
            {
                // The false argument is passed through to SaveQuoteWFInfo unchanged, and
                // existingData.NewQuoteLastModified is used as the timestamp here, as it is for
                // the notes.
                SaveQuoteWFInfo(oQD.QuoteWFInfo, false, pplusConn, existingData.NewQuoteLastModified, trans);
            }
            #endregion

			#region SaveQuotePayments
			SaveQuotePayments(oQD.QuotationID, oQD.QuotePayments, pplusConn, trans);
			#endregion

			#region InsuranceCharges
			SaveQuoteInsuranceCharges(oQD, pplusConn, trans);

			//Custom
			SaveCustomOrderVerificationFields(oQD, pplusConn, trans);
			#endregion

            #region Discounts
            //Now Delete and Reinsert the Quote Discounts
            SaveQuoteDiscounts(oQD, pplusConn, trans);
            //Now Delete and Reinsert the Quote Discount Calculated Values
            SaveQuoteDiscountCalculatedValues(oQD, pplusConn, trans);
			#endregion

            #region SaveTouchQuoteLineGroups
            // Line groups are only saved for touch quotes of type Standard or Retail. A null
            // TouchQuote skips both this step and the product-category save below.
            if(oQD.TouchQuote != null)
            {
                if(oQD.TouchQuote.QuoteType == TabletQuoteType.Standard || oQD.TouchQuote.QuoteType == TabletQuoteType.Retail)
                    SaveTouchQuoteLineGroups(oQD, pplusConn, trans);
            }
            #endregion

            #region AssociatedProductGroups
            SaveAssociatedProductGroups(oQD, pplusConn, trans);
			if(oQD.TouchQuote != null)
				SaveTouchQuoteProductCategories(oQD.QuotationID, oQD.TouchQuote.ProductCategories, pplusConn,trans);
			#endregion
			#region testCode
			// Test codes are written only when the list exists and has at least one entry.
			if (oQD.TestCodes != null && oQD.TestCodes.Count > 0)
			{
				SaveABTestCodes(oQD.QuotationID, oQD.TestCodes, pplusConn, trans);
			}
			#endregion

		}

		private void SetInsertCommandFromParameters(string tableName, SqlCommand command)
		{
			string sql_part_1 = "INSERT INTO [";
			string sql_part_2 = "] (";
			string sql_part_3 = ") VALUES (";
			string sql_part_4 = ")";

			// The length is computed exactly, and the StringBuilder's maximum capacity is set to
			// it. For T with @A and @B: 13+3+10+1+1=28, plus (2+1)*2=6, plus 4 for brackets and 2
			// for commas, gives 40, which is exactly the output length. Any change to the appended
			// text must be matched here, or Append throws once the maximum is exceeded.
			int length = sql_part_1.Length + sql_part_2.Length + sql_part_3.Length + sql_part_4.Length + tableName.Length;

			foreach (SqlParameter p in command.Parameters)
			{
				length += p.ParameterName.Length; //size of column name
				length += p.ParameterName.Length - 1; //size of param name minus "@"
			}

			length += command.Parameters.Count * 2; //for brackets surrounding column names
			length += (command.Parameters.Count * 2) - 2; //for commas seperating column names and parameter names

			StringBuilder sb = new StringBuilder(length, length);
			sb.Append(sql_part_1);
			sb.Append(tableName);
			sb.Append(sql_part_2);

			bool first_entry = true;
			foreach (SqlParameter p in command.Parameters)
			{
				if (first_entry)
				{
					first_entry = false;
				}
				else
				{
					sb.Append(',');
				}
				sb.Append('[');
				// Skips the first character of the parameter name, so @Name becomes the column
				// [Name].
				sb.Append(p.ParameterName, 1, (p.ParameterName.Length - 1));
				sb.Append(']');
			}

			sb.Append(sql_part_3);

			first_entry = true;
			foreach (SqlParameter p in command.Parameters)
			{
				if (first_entry)
				{
					first_entry = false;
				}
				else
				{
					sb.Append(',');
				}

				sb.Append(p.ParameterName);
			}

			sb.Append(sql_part_4);

			command.CommandText = sb.ToString();
			command.CommandType = CommandType.Text;
		}

		private void SetUpdateCommandFromParameters(string tableName, SqlCommand command, SqlParameter key)
		{
			string sql_part_1 = "UPDATE [";
			string sql_part_2 = "] SET ";
			string sql_part_3 = " WHERE ";

			int length = sql_part_1.Length + sql_part_2.Length + sql_part_3.Length + tableName.Length;

			foreach (SqlParameter p in command.Parameters)
			{
				length += p.ParameterName.Length; //column size
				length += p.ParameterName.Length - 1; //size of param name minus "@"
			}

			// Worked example: table T, parameters @A and key @K. 8+6+7+1=22, plus (2+1)*2=6, plus
			// 2*3=6, plus 2-2=0, gives 34. That is the length of "UPDATE [T] SET [A]=@A WHERE
			// [K]=@K". Every parameter, including the key, needs three characters for "[", "]" and
			// "=".
			length += command.Parameters.Count * 3; //for "=" and brackets associated with column names
			length += command.Parameters.Count - 2; //for command seperating column names and parameter names

			StringBuilder sb = new StringBuilder(length, length);
			sb.Append(sql_part_1);
			sb.Append(tableName);
			sb.Append(sql_part_2);

			bool first_entry = true;
			foreach (SqlParameter p in command.Parameters)
			{
				if (p != key)
				{
					if (first_entry)
					{
						first_entry = false;
					}
					else
					{
						sb.Append(',');
					}
					sb.Append('[');
					sb.Append(p.ParameterName, 1, (p.ParameterName.Length - 1));
					sb.Append("]=");
					sb.Append(p.ParameterName);
				}
			}

			sb.Append(sql_part_3);

			sb.Append('[');
			sb.Append(key.ParameterName, 1, (key.ParameterName.Length - 1));
			sb.Append("]=");
			sb.Append(key.ParameterName);

			command.CommandText = sb.ToString();
			command.CommandType = CommandType.Text;
		}

		#region Load/Save/Create HistoryXML

		/// <summary>
		/// Loads a LineItemMaster HistoryXML from db.
		/// </summary>
		/// <param name="lineItemMasterID"></param>
		/// <param name="pplusConn"></param>
		/// <returns>null if not found</returns>
		private string LoadLineItemMasterHistoryXML(Guid lineItemMasterID, SqlConnection pplusConn)
		{
			// Runs outside any transaction. Returns null when the procedure yields no row or a
			// DBNull first column; otherwise the first column is unzipped into the XML string.
			string lineItemMasterHistoryXML = null;

			SqlCommand command = new SqlCommand("GetLineItemMasterHistoryXML", pplusConn);
			command.CommandTimeout = CommandTimeOut;
			command.CommandType = CommandType.StoredProcedure;
			command.Parameters.AddWithValue("@ID", lineItemMasterID);

			SqlDataReader reader = command.ExecuteReader();
			if (reader.Read() && !reader.IsDBNull(0))
			{
				lineItemMasterHistoryXML = Zip.UnZipData((byte[])reader[0]);
			}
			reader.Close();

			return lineItemMasterHistoryXML;
		}

		/// <summary>
		/// loads or creates a Quote's HistoryXML
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="existingData"></param>
		/// <param name="conn"></param>
		/// <param name="trans"></param>
		/// <returns>null if existingData.QuoteSeemsLikeStub to true, else a string</returns>
		private string LoadOrCreateQuoteHistoryXML(Guid quoteID, QuoteExistingData existingData, SqlConnection conn, SqlTransaction trans)
		{
			// There are three cases. Stored compressed XML is unzipped. A missing blob on a quote
			// that is not a stub is built from the loaded quote and saved within trans. A missing
			// blob on a stub quote yields null.
			string quoteHistoryXML;
			if (existingData.HistoryXMLComp == null)
			{
				if (!existingData.QuoteSeemsLikeStub)
				{
					//create the HistoryXML
					clsQuotation oQD = this.LoadQuote(quoteID);
					HistoryXMLCreation quoteHistoryXMLAccess = new HistoryXMLCreation(this, this.AppConfig);
					quoteHistoryXML = quoteHistoryXMLAccess.CreateQuoteHistoryXML(oQD, conn, trans).GetSerialization();

					this.SaveQuoteHistoryXML(quoteID, quoteHistoryXML, conn, trans);
				}
				else
				{
					quoteHistoryXML = null;
				}
			}
			else
			{
				quoteHistoryXML = Zip.UnZipData(existingData.HistoryXMLComp);
			}

			return quoteHistoryXML;
		}

		/// <summary>
		/// loads or creates a LineItemMaster's HistoryXML
		/// </summary>
		/// <param name="lineItemMasterID"></param>
		/// <param name="historyXMLComp"></param>
		/// <param name="conn"></param>
		/// <param name="trans"></param>
		/// <returns>the unzipped HistoryXML if historyXMLComp is not null, else a newly created one</returns>
		private string LoadOrCreateLIMHistoryXML(Guid lineItemMasterID, byte[] historyXMLComp, SqlConnection conn, SqlTransaction trans)
		{
			// When no compressed XML is supplied, the history is built from the freshly loaded
			// line item master and saved within trans before being returned. Otherwise the
			// supplied bytes are unzipped and nothing is written.
			string limHistoryXML = null;
			if (historyXMLComp == null)
			{
				//create the HistoryXML
				clsLineItemMaster oLIM = LoadLineItemMaster(lineItemMasterID);
				HistoryXMLCreation quoteHistoryXMLAccess = new HistoryXMLCreation(this, this.AppConfig);
				limHistoryXML = quoteHistoryXMLAccess.CreateLineItemMasterHistoryXML(oLIM, conn, trans).GetSerialization();

				this.SaveLineItemMasterHistoryXML(lineItemMasterID, limHistoryXML, conn, trans);
			}
			else
			{
				limHistoryXML = Zip.UnZipData(historyXMLComp);
			}

			return limHistoryXML;
		}

		/// <summary>
		/// Saves the given string as the lineItemMaster's HistoryXML.
		/// </summary>
		/// <param name="lineItemMasterID"></param>
		/// <param name="lineItemMasterHistoryXML"></param>
		/// <param name="pplusConn"></param>
		/// <param name="trans"></param>
		private void SaveLineItemMasterHistoryXML(Guid lineItemMasterID, string lineItemMasterHistoryXML, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand command = new SqlCommand("UpdateLineItemMasterXMLComp", pplusConn, trans);
			command.CommandTimeout = CommandTimeOut;
			command.CommandType = CommandType.StoredProcedure;
			command.Parameters.AddWithValue("@ID", lineItemMasterID);
			// The XML is stored compressed with Zip.ZipData, which is the form the loaders above
			// read back with Zip.UnZipData.
			command.Parameters.AddWithValue("@HistoryXMLComp", Zip.ZipData(lineItemMasterHistoryXML));

			command.ExecuteNonQuery();
		}

		/// <summary>
		/// SaveQuoteHistoryXML
		/// </summary>
		/// <param name="quoteID"></param>
		/// <param name="quoteHistoryXML"></param>
		/// <param name="pplusConn"></param>
		/// <param name="trans"></param>
		private void SaveQuoteHistoryXML(Guid quoteID, string quoteHistoryXML, SqlConnection pplusConn, SqlTransaction trans)
		{
			SqlCommand command = new SqlCommand("UpdateQuoteHistoryXMLComp", pplusConn, trans);
			command.CommandTimeout = CommandTimeOut;
			command.CommandType = CommandType.StoredProcedure;
			command.Parameters.AddWithValue("@ID", quoteID);
			// Stores the quote history compressed the same way; LoadOrCreateQuoteHistoryXML reads
			// it back from existingData.HistoryXMLComp.
			command.Parameters.AddWithValue("@HistoryXMLComp", Zip.ZipData(quoteHistoryXML));

			command.ExecuteNonQuery();
		}
		#endregion //Load/Save/Create HistoryXML

		private void DeleteSetupCharge(Guid SetupChargeID, SqlConnection conn, SqlTransaction trans)
		{
			// Rows linking the charge to line items are deleted before the charge row itself, so
			// no link row is left pointing at a removed charge. Both deletes share the caller's
			// transaction.
			SqlCommand myCommand = new SqlCommand("delete from QuoteSetupChargesToLineItems where setupchargeid = @SetupChargeID", conn, trans);
			SqlParameter myParam = new SqlParameter("@SetupChargeID", SqlDbType.UniqueIdentifier);

			myParam.Value = SetupChargeID;
			myCommand.Parameters.Add(myParam);
			myCommand.ExecuteNonQuery();

			myCommand = new SqlCommand("delete from QuoteSetupCharges where setupchargeid = @SetupChargeID", conn, trans);
			myParam = new SqlParameter("@SetupChargeID", SqlDbType.UniqueIdentifier);
			myParam.Value = SetupChargeID;
			myCommand.Parameters.Add(myParam);
			myCommand.ExecuteNonQuery();

		}

	}
}
