/*
 * Saves purchase-order line items and reads lookup data from SQL Server: business segments, order
 * types, tax codes, color codes, reason codes and a sales rep's window store. Saving starts in
 * SavePOLineItem on a connection the caller passes in. It calls dbo.SavePOLineItem, then
 * SavePOLineItemTables, which saves or deletes the line's special notes and its integration errors
 * depending on whether any text is present. The lookup methods open their own connection from
 * sDataBaseLocation or GetSqlConnection, run a query or stored procedure and turn each reader row
 * into a list item, mostly setting nullable columns only when the value isn't DBNull. Where a
 * public override and a private overload share a name, the public one owns the connection and the
 * private one does the reading on it.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Data;
using System.Globalization;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.IDataAccess;
using Newtonsoft.Json;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.UpdatePKBusinessLogic;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
        /// <summary>
        /// Sends the line item's fields to dbo.SavePOLineItem, then writes its notes and errors,
        /// all on pplusConn, which the caller must already have opened. Both
        /// poLineItem.POLineItemID and the separate lineItemID are sent, and this method does not
        /// compare them. Values such as Shipped, Invoiced and RapidResponse go through
        /// Convert.ToInt32, so a bool true is sent as 1 and false as 0. No CommandTimeout is set,
        /// so the command uses SqlCommand's default.
        /// </summary>
        private void SavePOLineItem(clsPOLineItem poLineItem, Guid lineItemID, SqlConnection pplusConn)
        {
            SqlCommand savePOLineItem = new SqlCommand("dbo.SavePOLineItem", pplusConn);
            savePOLineItem.CommandType = CommandType.StoredProcedure;
            savePOLineItem.Parameters.AddWithValue("@POLineItemID", poLineItem.POLineItemID);
            savePOLineItem.Parameters.AddWithValue("@LineItemID", lineItemID);
            savePOLineItem.Parameters.AddWithValue("@StatusCode1", poLineItem.StatusCode1);
            savePOLineItem.Parameters.AddWithValue("@StatusCode2", poLineItem.StatusCode2);
            savePOLineItem.Parameters.AddWithValue("@IntegrationStatus1", Convert.ToInt32(poLineItem.IntegrationStatus1));
            savePOLineItem.Parameters.AddWithValue("@IntegrationStatus2", Convert.ToInt32(poLineItem.IntegrationStatus2));
            savePOLineItem.Parameters.AddWithValue("@Shipped", Convert.ToInt32(poLineItem.Shipped));
            savePOLineItem.Parameters.AddWithValue("@Invoiced", Convert.ToInt32(poLineItem.Invoiced));
            savePOLineItem.Parameters.AddWithValue("@Shippable", Convert.ToInt32(poLineItem.Shippable));
            savePOLineItem.Parameters.AddWithValue("@OrderQty", Convert.ToInt32(poLineItem.OrderQty));
            savePOLineItem.Parameters.AddWithValue("@RapidResponse", Convert.ToInt32(poLineItem.RapidResponse));
            savePOLineItem.Parameters.AddWithValue("@RapidResponseAllowed", Convert.ToInt32(poLineItem.RapidResponseAllowed));
            savePOLineItem.Parameters.AddWithValue("@OriginalTranslatedNumber", poLineItem.OrginalTranslatedNumber);
            savePOLineItem.Parameters.AddWithValue("@RelatedLineNumber", poLineItem.RelatedLineNumber);
            savePOLineItem.Parameters.AddWithValue("@RelatedInfoFromCopy", poLineItem.RelatedInfoFromCopy);
            savePOLineItem.Parameters.AddWithValue("@ShippingLabelNote", poLineItem.ShippingLabelNote);
            savePOLineItem.Parameters.AddWithValue("@BookDateDirty", poLineItem.BookDateDirty);

            //	Only add when value is something other than null
            if (poLineItem.RelatedOrderNumber != null && poLineItem.RelatedOrderNumber.Length > 0) 
            {
                // The length check also skips an empty string, so both null and "" leave
                // @RelatedOrderNumber unsent and the procedure sees whatever default it declares
                // for it.
                savePOLineItem.Parameters.AddWithValue("@RelatedOrderNumber", poLineItem.RelatedOrderNumber);
            }
            //	Only add when value is something other than 0
            if (poLineItem.RapidResponseCategoryID > 0)
            {
                // A negative ID is left off as well as zero, because the test is "> 0". Only a
                // positive ID is sent, and the same rule applies to the reason and type IDs below.
                savePOLineItem.Parameters.AddWithValue("@RapidResponseCategoryID", Convert.ToInt32(poLineItem.RapidResponseCategoryID));
            }
            //	Only add when value is something other than 0
            if (poLineItem.RapidResponseReasonID > 0)
            {
                savePOLineItem.Parameters.AddWithValue("@RapidResponseReasonID", Convert.ToInt32(poLineItem.RapidResponseReasonID));
            }
            //	Only add when value is something other than 0
            if (poLineItem.RapidResponseTypeID > 0)
            {
                savePOLineItem.Parameters.AddWithValue("@RapidResponseTypeID", Convert.ToInt32(poLineItem.RapidResponseTypeID));
            }
            //	Only add when value is something other than DateTime.MinValue
            if (poLineItem.BookDate != DateTime.MinValue)
            {
                // DateTime.MinValue is read as "no date" and left unsent. Any other value goes
                // through GetValidSQLDateTime before it is sent, and EstimatedArrivalDate below
                // follows the same pattern.
                savePOLineItem.Parameters.AddWithValue("@BookDate", GetValidSQLDateTime(poLineItem.BookDate));
            }
            //	Only add when value is something other than DateTime.MinValue
            if (poLineItem.EstimatedArrivalDate != DateTime.MinValue)
            {
                savePOLineItem.Parameters.AddWithValue("@EstimatedArrivalDate", GetValidSQLDateTime(poLineItem.EstimatedArrivalDate));
            }

            // The child tables are written only after this call returns, so the notes and error
            // procedures always run after the line row is saved for the same POLineItemID. If
            // ExecuteNonQuery throws, they are skipped.
            savePOLineItem.ExecuteNonQuery();
            SavePOLineItemTables(poLineItem, pplusConn);
        }

        /// <summary>
        /// Keeps both child tables in step with the item. Each one is either written or has its
        /// delete procedure called, so emptying the notes or errors on the item clears them on the
        /// next save instead of leaving earlier values behind.
        /// </summary>
        private void SavePOLineItemTables(clsPOLineItem poLineItem, SqlConnection pplusConn)
        {
            SavePOSpecialNotes(poLineItem, pplusConn);
            SavePOIntegrationErrors(poLineItem, pplusConn);
        }

        private void SavePOSpecialNotes(clsPOLineItem poLineItem, SqlConnection pplusConn)
        {
            if ((poLineItem.SpecialNotes != null && poLineItem.SpecialNotes.Length > 0) ||
                (poLineItem.SpecialNotesSystem != null && poLineItem.SpecialNotesSystem.Length > 0))
            {
                SavePOSpecialNotes(poLineItem.SpecialNotes, poLineItem.SpecialNotesSystem, poLineItem.POLineItemID, pplusConn);
            }
            else
            {
                DeletePOSpecialNotes(poLineItem.POLineItemID, pplusConn);
            }
        }
        
        /// <summary>
        /// Uses the same rule for the error messages. ErrorMessage1 = null with ErrorMessage2 = ""
        /// counts as no errors and calls the delete, while one message with text is enough to save.
        /// </summary>
        private void SavePOIntegrationErrors(clsPOLineItem poLineItem, SqlConnection pplusConn)
        {
            if ((poLineItem.ErrorMessage1 != null && poLineItem.ErrorMessage1.Length > 0) ||
                (poLineItem.ErrorMessage2 != null && poLineItem.ErrorMessage2.Length > 0))
            {
                SavePOIntegrationErrors(poLineItem, poLineItem.POLineItemID, pplusConn);
            }
            else
            {
                DeletePOIntegrationErrors(poLineItem.POLineItemID, pplusConn);
            }
        }

        /// <summary>
        /// Calls dbo.SavePOIntegrationErrors keyed by the poLineItemID argument, not the ID on
        /// poLineItem. Each message is added only when it has text, so an empty one is left off
        /// rather than sent as an empty string.
        /// </summary>
        private void SavePOIntegrationErrors(clsPOLineItem poLineItem, Guid poLineItemID, SqlConnection pplusConn)
        {
            SqlCommand savePOIntegrationErrors = new SqlCommand("dbo.SavePOIntegrationErrors", pplusConn);
            savePOIntegrationErrors.CommandType = CommandType.StoredProcedure;
            savePOIntegrationErrors.Parameters.AddWithValue("@POLineItemID", poLineItemID);
            if (poLineItem.ErrorMessage1 != null && poLineItem.ErrorMessage1.Length > 0)
            {
                savePOIntegrationErrors.Parameters.AddWithValue("@ErrorMessage1", poLineItem.ErrorMessage1);
            }
            if (poLineItem.ErrorMessage2 != null && poLineItem.ErrorMessage2.Length > 0)
            {
                savePOIntegrationErrors.Parameters.AddWithValue("@ErrorMessage2", poLineItem.ErrorMessage2);
            }
            savePOIntegrationErrors.ExecuteNonQuery();
        }

        /// <summary>
        /// Sends the notes for one line to dbo.SavePOSpecialNotes. Each non-empty note is passed
        /// through Zip.ZipData and the result is sent as the parameter value. A null or empty note
        /// is not sent at all, so with the caller's check at least one of the two parameters is
        /// always present.
        /// </summary>
        private void SavePOSpecialNotes(string specialNotes, string specialNotesSystem, Guid poLineItemID, SqlConnection pplusConn)
        {
            SqlCommand savePOSpecialNotes = new SqlCommand("dbo.SavePOSpecialNotes", pplusConn);

            savePOSpecialNotes.CommandType = CommandType.StoredProcedure;
            savePOSpecialNotes.Parameters.AddWithValue("@POLineItemID", poLineItemID);
            if (specialNotes != null && specialNotes.Length > 0)
            {
                savePOSpecialNotes.Parameters.AddWithValue("@SpecialNotes", Zip.ZipData(specialNotes));
            }
            if (specialNotesSystem != null && specialNotesSystem.Length > 0)
            {
				savePOSpecialNotes.Parameters.AddWithValue("@SpecialNotesSystem", Zip.ZipData(specialNotesSystem));
            }
            savePOSpecialNotes.ExecuteNonQuery();
        }
        
        /// <summary>
        /// Reached only when both note fields on the item are null or empty; the line is identified
        /// by its POLineItemID alone.
        /// </summary>
        private void DeletePOSpecialNotes(Guid poLineItemID, SqlConnection pplusConn)
        {
            SqlCommand deletePOSpecialNotes;
            deletePOSpecialNotes = new SqlCommand("dbo.DeletePOSpecialNotes", pplusConn);
            deletePOSpecialNotes.CommandType = CommandType.StoredProcedure;
            deletePOSpecialNotes.Parameters.AddWithValue("@POLineItemID", poLineItemID);
            
            deletePOSpecialNotes.ExecuteNonQuery();
        }
        
        /// <summary>
        /// Reached only when both error messages on the item are null or empty; like the notes
        /// delete, it sends only the line's ID.
        /// </summary>
        private void DeletePOIntegrationErrors(Guid poLineItemID, SqlConnection pplusConn)
        {
            SqlCommand deletePOIntegrationErrors;
            deletePOIntegrationErrors = new SqlCommand("dbo.DeletePOIntegrationErrors", pplusConn);
            deletePOIntegrationErrors.CommandType = CommandType.StoredProcedure;
            deletePOIntegrationErrors.Parameters.AddWithValue("@POLineItemID", poLineItemID);
            
            deletePOIntegrationErrors.ExecuteNonQuery();
        }

        public override bool UpdateUserRecentQuotesTable(Guid gQuoteID, Guid gUserID)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #region Lookups
        /// <summary>
        /// Returns the segments linked to UserID through UsersToBusinessSegments, sorted by segment
        /// name. The inner select keeps only that user's link rows, and the inner join then drops
        /// any link whose BusinessSegmentID has no matching segment. A user with no links gets an
        /// empty list, not null.
        /// </summary>
        public override BusinessSegmentList GetBusinessSegmentsForUser(Guid UserID)
		{
			BusinessSegmentList list = new BusinessSegmentList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

			    using (SqlCommand commandGetBusinessSegments = new SqlCommand("SELECT BusinessSegments.* FROM (SELECT * FROM UsersToBusinessSegments where @UserID = UsersToBusinessSegments.UserID) as BSEG INNER JOIN BusinessSegments ON BSEG.BusinessSegmentID = BusinessSegments.ID ORDER BY BusinessSegments.Name", pplusConn))
			    {
			        SqlParameter userIDParam = new SqlParameter(); ;
			        userIDParam.ParameterName = "@UserID";
			        userIDParam.SqlDbType = SqlDbType.UniqueIdentifier;
			        userIDParam.Value = UserID;

			        commandGetBusinessSegments.Parameters.Add(userIDParam);
			        commandGetBusinessSegments.CommandTimeout = CommandTimeOut;
			        commandGetBusinessSegments.CommandType = CommandType.Text;
			        using (SqlDataReader reader = commandGetBusinessSegments.ExecuteReader())
			        {
			            while (reader.Read())
			            {
			                try
			                {
			                    BusinessSegment businessSegment = new BusinessSegment();
			                    businessSegment.ID = Int32.Parse(reader["ID"].ToString());
			                    businessSegment.Name = reader["Name"].ToString();
			                    businessSegment.Code = reader["Code"].ToString();
                                // IsDefault is assigned only when the column isn't null, so a null
                                // leaves whatever value a new BusinessSegment starts with.
                                if(reader["IsDefault"] != DBNull.Value)
                                {
                                    businessSegment.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
                                }
			                    list.Add(businessSegment);
			                }
			                catch
			                {
			                }
			            }
			        }
			    }
			}

			return list;
		}

        private BusinessSegmentList GetBusinessSegments(string Code, SqlConnection pplusConn)
		{
            SqlCommand commandGetBusinessSegments;
			BusinessSegmentList list = new BusinessSegmentList();

			commandGetBusinessSegments = new SqlCommand("dbo.GetBusinessSegments", pplusConn);
			commandGetBusinessSegments.CommandType = CommandType.StoredProcedure;
			commandGetBusinessSegments.CommandTimeout = CommandTimeOut;
			
			if (!String.IsNullOrEmpty(Code))
			{
				commandGetBusinessSegments.Parameters.AddWithValue("@UseCode", true);
				commandGetBusinessSegments.Parameters.AddWithValue("@Code", Code);
			}
			
			using (SqlDataReader segmentsReader = commandGetBusinessSegments.ExecuteReader())
			{
				while (segmentsReader.Read())
				{
					try
					{
						BusinessSegment businessSegment = new BusinessSegment();
						businessSegment.ID = Int32.Parse(segmentsReader["ID"].ToString());
						businessSegment.Name = segmentsReader["Name"].ToString();
						businessSegment.Code = segmentsReader["Code"].ToString();
                        if(segmentsReader["IsDefault"] != DBNull.Value)
                        {
                            businessSegment.IsDefault = Convert.ToBoolean(segmentsReader["IsDefault"]);
                        }
						if (segmentsReader["SecuritySetting"] != DBNull.Value)
						{
							businessSegment.SecuritySetting = segmentsReader["SecuritySetting"].ToString();
						}
					list.Add(businessSegment);
					}
					catch
					{
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Owns the connection. GetSqlConnection supplies it, and the using block disposes it only
		/// after the private overload has read every row and returned the finished list.
		/// </summary>
		public override BusinessSegmentList GetBusinessSegments(string Code)
		{
			using (SqlConnection pplusConn = GetSqlConnection())
			{
				return GetBusinessSegments(Code, pplusConn);
			}
		}

		/// <summary>
		/// Maps each row of dbo.GetOrderTypes to an OrderType on the caller's connection. ID and
		/// Name are read without a DBNull check, while IsDefault, HardcodedType and SecuritySetting
		/// are set only when present. HardcodedType is read as an int and cast, so the stored
		/// number becomes the OrderTypeHardcodedType member with that underlying value.
		/// </summary>
		private OrderTypeList GetOrderTypes(SqlConnection pplusConn)
		{
            SqlCommand GetOrderTypeCommand;
			OrderTypeList orderTypes = new OrderTypeList();

			GetOrderTypeCommand = new SqlCommand("dbo.GetOrderTypes", pplusConn);
			GetOrderTypeCommand.CommandType = CommandType.StoredProcedure;
			GetOrderTypeCommand.CommandTimeout = CommandTimeOut;
			

			using (SqlDataReader drGetOrderTypes = GetOrderTypeCommand.ExecuteReader())
			{
				while (drGetOrderTypes.Read())
				{
					OrderType orderType = new OrderType();
					orderType.ID = Convert.ToInt32(drGetOrderTypes["ID"]);
					// This is a direct cast, so a DBNull name throws InvalidCastException instead
					// of mapping to an empty string.
					orderType.DisplayName = (string)drGetOrderTypes["Name"];
					if (drGetOrderTypes["IsDefault"] != DBNull.Value)
					{
						orderType.IsDefault = Convert.ToBoolean(drGetOrderTypes["IsDefault"]);
					}
					if (drGetOrderTypes["HardcodedType"] != DBNull.Value)
					{
						orderType.HardcodedType = (OrderTypeHardcodedType)Convert.ToInt32(drGetOrderTypes["HardcodedType"]);
					}
					if (drGetOrderTypes["SecuritySetting"] != DBNull.Value)
					{
						orderType.SecuritySetting = drGetOrderTypes["SecuritySetting"].ToString();
					}
					orderTypes.Add(orderType);
				}
			}
			return orderTypes;
		}

		public override OrderTypeList GetOrderTypes()
		{
			using (SqlConnection pplusConn = GetSqlConnection())
			{
				return GetOrderTypes(pplusConn);
			}
		}

		/// <summary>
		/// Builds the list of tax codes a client can bill today, sorted with
		/// TaxCodeBillingComparer. The query keeps active, undeleted codes linked to ClientID that
		/// either have an undeleted schedule row covering today or appear in TaxCodeGroup2.
		/// DISTINCT removes the repeats the two outer joins produce when a code has several
		/// schedule or group rows. Each resulting ID is then loaded in full through
		/// GetTaxCodeBilling, which opens a second connection for every row while this reader stays
		/// open.
		/// </summary>
		public override TaxCodeBillingList GetTaxCodeBillingList(Guid ClientID)
		{
			TaxCodeBillingList list = new TaxCodeBillingList();
			string sql;
			TaxCodeBilling t = null;
			// Today's date in yyyy-MM-dd form is compared with StartDate and EndDate, so a
			// schedule counts as current when it starts on or before today and ends on or after
			// today.
			string dDate = DateTime.Today.ToString("yyyy-MM-dd");
			
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

            sql="SELECT DISTINCT TaxCode2.TaxCodeID, TaxCodeClient2.DisplayTaxCode " +
				"FROM TaxCode2 INNER JOIN TaxCodeClient2 ON TaxCodeClient2.TaxCodeID = TaxCode2.TaxCodeID " +
				"LEFT OUTER JOIN TaxCodeSchedule2 ON TaxCodeSchedule2.TaxCodeID = TaxCode2.TaxCodeID " +
				"LEFT OUTER JOIN TaxCodeGroup2 ON TaxCodeGroup2.TaxCodeID = TaxCode2.TaxCodeID " +
				"WHERE TaxCodeClient2.ClientID = '" + ClientID.ToString() +"' " +
				"AND TaxCode2.Active = 1 " +
                "AND TaxCode2.Deleted = 0 " +
				"AND ((TaxCodeSchedule2.Deleted = 0 AND TaxCodeSchedule2.TaxCodeID = TaxCode2.TaxCodeID AND TaxCodeSchedule2.StartDate <= '" + dDate +"' " +
				"AND TaxCodeSchedule2.EndDate >= '" + dDate +"')" +
				"OR (TaxCodeGroup2.TaxCodeID = TaxCode2.TaxCodeID ))";			
			using (SqlCommand GetTaxCodeBillingListCommand = new SqlCommand(sql, pplusConn) )
			{
				GetTaxCodeBillingListCommand.CommandType = CommandType.Text;
				GetTaxCodeBillingListCommand.CommandTimeout = CommandTimeOut;

				using (SqlDataReader CodeBillingReader = GetTaxCodeBillingListCommand.ExecuteReader())
				{
                    while (CodeBillingReader.Read())
                    {
                        int Code = Convert.ToInt32(CodeBillingReader["TaxCodeID"]);
                        bool displayTaxCode;

                        // A null DisplayTaxCode on the client link means the code is shown; only
                        // an explicit false hides it.
                        if (CodeBillingReader["DisplayTaxCode"] == DBNull.Value)
                        {
                            displayTaxCode = true;
                        }
                        else
                        {
                            displayTaxCode = Convert.ToBoolean(CodeBillingReader["DisplayTaxCode"]);
                        }

                        // The code's details come from GetTaxCodeBilling, but DisplayTaxCode comes
                        // from this client's link row and replaces whatever that object holds.
                        t = GetTaxCodeBilling(Code);
                        if (t != null)
                        {
                            t.DisplayTaxCode = displayTaxCode;
                            list.Add(t);
                        }

                    }
				}
			}
			}

			TaxCodeBillingComparer c = new TaxCodeBillingComparer();
			// Sorting happens once, after both the reader and the connection are closed, on the
			// finished list.
			list.Sort(c);

			return list;
		}

		/// <summary>
		/// Loads one tax code through dbo.GetTaxCodeBilling, reading only the first row. When the
		/// procedure returns no row, a new TaxCodeBilling with default field values is returned,
		/// not null. TaxCodeID is unboxed with (int), so that column must come back as an int. The
		/// other fields are set only when not null: Deleted is parsed as an integer, and GroupCode,
		/// Active and MustTax become booleans.
		/// </summary>
		public override TaxCodeBilling GetTaxCodeBilling(int iTaxCodeID)
		{
            TaxCodeBilling t = new TaxCodeBilling();
			
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

			
				using(SqlCommand GetOneTaxCodeBilling = new SqlCommand("dbo.GetTaxCodeBilling", pplusConn))
				{
					GetOneTaxCodeBilling.CommandType = CommandType.StoredProcedure;

					GetOneTaxCodeBilling.Parameters.AddWithValue("@TaxCodeID", iTaxCodeID);

					using (SqlDataReader GetBillingReader = GetOneTaxCodeBilling.ExecuteReader() )
					{
						if (GetBillingReader.Read() )
						{
							t.TaxCodeID = (int)GetBillingReader["TaxCodeID"];
							if (GetBillingReader["Deleted"] != DBNull.Value) { t.Deleted = Int32.Parse(GetBillingReader["Deleted"].ToString()); }
							if (GetBillingReader["Description"] != DBNull.Value) { t.Description = GetBillingReader["Description"].ToString(); }
							if (GetBillingReader["Type"] != DBNull.Value) { t.Type = GetBillingReader["Type"].ToString(); }
							if (GetBillingReader["BasisCode"] != DBNull.Value) { t.BasisCode = GetBillingReader["BasisCode"].ToString(); }
							if (GetBillingReader["Code"] != DBNull.Value) { t.Code = GetBillingReader["Code"].ToString(); }
							if (GetBillingReader["GroupCode"] != DBNull.Value) { t.GroupCode = Convert.ToBoolean(GetBillingReader["GroupCode"]); }
							if (GetBillingReader["Active"] != DBNull.Value) { t.Active = Convert.ToBoolean(GetBillingReader["Active"]); }
							if (GetBillingReader["MustTax"] != DBNull.Value) { t.MustTax = Convert.ToBoolean(GetBillingReader["MustTax"]); }	
						}
					}
				}
			}				
					

			return t;
		}

		/// <summary>
		/// Uses today's date as the effective date for the overload below.
		/// </summary>
		public override DataSet GetTaxCodeSchedule(int iTaxCodeID)
		{
			return GetTaxCodeSchedule(iTaxCodeID, DateTime.Today);
		}

		/// <summary>
		/// Fills a DataSet table named TaxCodeSchedule2 with the undeleted schedule rows for the
		/// code whose StartDate to EndDate range contains EffectiveDate, both ends inclusive.
		/// </summary>
		public override DataSet GetTaxCodeSchedule(int iTaxCodeID, DateTime EffectiveDate)
		{
			DataSet ds;
			
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
			
				using (SqlCommand GetTaxCodeSchedule = new SqlCommand("SELECT TaxCodeSchedule2.* FROM TaxCodeSchedule2  WHERE TaxCodeID = @TaxCodeID AND Deleted = 0 AND StartDate <= @EffectiveDate AND EndDate >= @EffectiveDate ORDER BY StartDol", pplusConn))
				{
					SqlParameter taxCodeIDParam = new SqlParameter();
					taxCodeIDParam.ParameterName = "@TaxCodeID";
					taxCodeIDParam.SqlDbType = SqlDbType.Int;
					taxCodeIDParam.Value = iTaxCodeID;
					GetTaxCodeSchedule.Parameters.Add(taxCodeIDParam);

					SqlParameter effectiveDateParam = new SqlParameter();
					effectiveDateParam.ParameterName = "@EffectiveDate";
					effectiveDateParam.SqlDbType = SqlDbType.DateTime;
					// Formatting to yyyy-MM-dd and parsing back drops the time of day, so an
					// EffectiveDate at 15:30 is compared as 00:00 of the same day. The invariant
					// culture on both sides keeps this round trip independent of the machine's
					// date settings.
					effectiveDateParam.Value = DateTime.ParseExact(EffectiveDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
					GetTaxCodeSchedule.Parameters.Add(effectiveDateParam);

					GetTaxCodeSchedule.CommandType = CommandType.Text;

					SqlDataAdapter da = new SqlDataAdapter(GetTaxCodeSchedule);
					ds = new DataSet();
					da.Fill(ds, "TaxCodeSchedule2");
				}
			}
			return ds;
		}

		/// <summary>
		/// Fills a DataSet table named TaxCodeGroup2 with the group rows for the code, ordered by
		/// SeqNum.
		/// </summary>
		public override DataSet GetTaxCodeGroup(int iTaxCodeID)
		{
			DataSet ds;
			
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				
			
				using(SqlCommand GetTaxCodeGrouo = new SqlCommand("SELECT TaxCodeGroup2.* FROM TaxCodeGroup2  WHERE TaxCodeID = '" + iTaxCodeID.ToString() + "' ORDER BY SeqNum", pplusConn))
				{
					GetTaxCodeGrouo.CommandType = CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(GetTaxCodeGrouo);
					ds = new DataSet();
					da.Fill(ds,"TaxCodeGroup2");
				}
			}
			return ds;
		}


        /// <summary>
        /// Returns the default window store of the user behind a sales rep, or 0 when there is
        /// none. The LEFT JOIN keeps the rep row even when no user matches; WindowStoreDefaultID is
        /// then null and 0 comes back. An unknown SalesRepID gives no row and also returns 0. Only
        /// the first row is read.
        /// </summary>
        public override int GetSalesRepWindowStore(System.Guid SalesRepID)
        {
            int iWindowStoreID = 0;

            //No sales rep, no window store. Exit early.
            if (SalesRepID == System.Guid.Empty) { return iWindowStoreID; }

            using (SqlConnection sqlConnection = new SqlConnection(sDataBaseLocation))
            {
                sqlConnection.Open();

                using (SqlCommand commandGetSalesRep = new SqlCommand("SELECT Users.WindowStoreDefaultID FROM SalesRep LEFT JOIN Users ON SalesRep.UserID = Users.UserID where SalesRep.SalesRepID = @SalesRepID", sqlConnection))
                {
                    SqlParameter SalesRepIDParam = new SqlParameter();
                    SalesRepIDParam.ParameterName = "@SalesRepID";
                    SalesRepIDParam.SqlDbType = SqlDbType.UniqueIdentifier;
                    SalesRepIDParam.Value = SalesRepID;

                    commandGetSalesRep.Parameters.Add(SalesRepIDParam);

                    commandGetSalesRep.CommandTimeout = CommandTimeOut;
                    commandGetSalesRep.CommandType = CommandType.Text;

                    using (SqlDataReader reader = commandGetSalesRep.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (reader["WindowStoreDefaultID"] != DBNull.Value)
                            {
                                iWindowStoreID = Int32.Parse(reader["WindowStoreDefaultID"].ToString());
                            }
                        }
                    }
                }
            }

            return iWindowStoreID;
        }
        #endregion


        #region Color Codes
        public override ColorCodeList GetColorCodes(string ColorCodeType, string Field, string SearchString)
        {
            ColorCodeList list = new ColorCodeList();

            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();

                string sql = "select ID, ColorCode, Description, ColorFlag, ColorType from ColorCodes where ";
                bool whereAdded = false;
                bool colorTypeAdded = false;

                if (ColorCodeType.ToUpper() == "CS1")
                {
                    sql += " (ColorType = 'PR' OR ColorType = 'SC') ";
                    whereAdded = true;
                }
                else if (ColorCodeType.ToUpper() == "CS2")
                {
                    sql += " (ColorType = 'EW' OR ColorType = 'E2') ";
                    whereAdded = true;
                }
                else if (ColorCodeType.Length <= 2)
                {
                    sql += " (ColorType = @ColorType) ";
                    whereAdded = true;
                    colorTypeAdded = true;
                }

                // If no type condition was added and SearchString is empty, an always-true
                // condition follows "where ".
                if (SearchString != string.Empty)
                {
                    if (whereAdded == true)
                    {
                        sql += " and ";
                    }

                    if (Field != string.Empty)
                    {
                        // A column name can't be passed as a parameter, so Field is wrapped in
                        // brackets with each ] doubled, which keeps the whole value inside one
                        // bracketed name.
                        sql += " [" + Field.Replace("]", "]]") + "] ";
                    }
                    else
                    {
                        sql += " ColorCode ";
                    }

                    // A * turns the search into a LIKE pattern: "AB*" becomes "AB%" and matches
                    // codes that start with AB. Without a *, the value must match exactly.
                    if (SearchString.Contains("*") )
                    {
                        SearchString = SearchString.Replace("*", "%");
                        sql += " Like @SearchString";
                    }
                    else
                    {
                        sql += " = @SearchString";
                    }
                }
                else if (whereAdded == false)
                {
                    sql += " 1 = 1 ";
                }

                
                using (SqlCommand commandGetColorCodes = new SqlCommand(sql, pplusConn))
                {
                    commandGetColorCodes.CommandTimeout = CommandTimeOut;
                    commandGetColorCodes.CommandType = CommandType.Text;

                    // @ColorType is added only in the branch whose SQL refers to it.
                    if (colorTypeAdded)
                    {
                        commandGetColorCodes.Parameters.AddWithValue("@ColorType", ColorCodeType);
                    }
                    if (SearchString != string.Empty)
                    {
                        // SearchString was already rewritten with % above, so the LIKE pattern is
                        // the value that gets sent.
                        commandGetColorCodes.Parameters.AddWithValue("@SearchString", SearchString);
                    }

                    using (SqlDataReader GetReader = commandGetColorCodes.ExecuteReader())
                    {
                        while (GetReader.Read())
                        {
                            ColorCode colorCode = new ColorCode();

                            if (GetReader["ID"] != DBNull.Value) { colorCode.ID = Int32.Parse(GetReader["ID"].ToString()); }
                            if (GetReader["ColorCode"] != DBNull.Value) { colorCode.Code = GetReader["ColorCode"].ToString(); }
                            if (GetReader["Description"] != DBNull.Value) { colorCode.Description = GetReader["Description"].ToString(); }
                            if (GetReader["ColorType"] != DBNull.Value) { colorCode.ColorType = GetReader["ColorType"].ToString(); }

                            list.Add(colorCode);
                        }
                    }
                }

            }
            return list;
        }
        #endregion

		#region Reason Codes

		/// <summary>
		/// Builds a ReasonCodes query from two sets of flags. OnlyActive and AllowDeleted choose
		/// the base condition: active and undeleted, active only, undeleted only, or no condition
		/// when OnlyActive is false and AllowDeleted is true. The four usage flags then add an OR
		/// list, so a code passes if it is allowed in any of the chosen areas. With none of them
		/// set, no usage filter applies, and results are always ordered by Code.
		/// </summary>
		public override ReasonCodeList GetReasonCodes(bool OnlyActive, bool OnCreditMemo, bool OnReturns, bool OnOrderEntry, bool OnService, bool AllowDeleted)
		{
			ReasonCodeList list = new ReasonCodeList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				bool IsJoinFilter = false;
				string sqlStatement = string.Empty;

				if (OnlyActive == true && AllowDeleted == false)
				{
					sqlStatement = "SELECT ReasonCodes.* FROM ReasonCodes WHERE IsActive = 1 AND Deleted = 0";
				}
				else if (OnlyActive == true)
				{
					sqlStatement = "SELECT ReasonCodes.* FROM ReasonCodes WHERE IsActive = 1";
				}
				else if (AllowDeleted == false)
				{
					sqlStatement = "SELECT ReasonCodes.* FROM ReasonCodes WHERE Deleted = 0";
				}
				else
				{
					sqlStatement = "SELECT ReasonCodes.* FROM ReasonCodes";
					// This is the only base statement without a WHERE, so the flag tells the usage
					// filter to start one rather than join on with AND.
					IsJoinFilter = true;
				}

				string Filter = string.Empty;

				if (OnCreditMemo == true)
				{
					Filter = Filter + " AllowOnCreditMemo = 1 OR";
				}
				if (OnReturns == true)
				{
					Filter = Filter + " AllowOnReturns = 1 OR";
				}
				if (OnOrderEntry == true)
				{
					Filter = Filter + " AllowOnOrderEntry = 1 OR";
				}
				if (OnService == true)
				{
					Filter = Filter + " AllowOnService = 1 OR";
				}
				if (Filter != string.Empty)
				{
					// Drops the trailing OR. With OnCreditMemo and OnService set, "
					// AllowOnCreditMemo = 1 OR AllowOnService = 1 OR" loses its last two
					// characters and ends in "= 1 ", ready to follow WHERE or go inside AND (...).
					Filter = Filter.Substring(0, Filter.Length - 2);

					if (IsJoinFilter == true)
					{
						sqlStatement = sqlStatement + " WHERE " + Filter;
					}
					else
					{
						// The parentheses keep the ORs together, so "IsActive = 1 AND (A OR B)" is
						// not read as "(IsActive = 1 AND A) OR B".
						sqlStatement = sqlStatement + " AND (" + Filter + ")";
					}

				}

				sqlStatement += " ORDER BY Code ASC";

				using (SqlCommand commandGetReasonsCode = new SqlCommand(sqlStatement, pplusConn))
				{
					commandGetReasonsCode.CommandType = CommandType.Text;

					using (SqlDataReader GetReader = commandGetReasonsCode.ExecuteReader())
					{
						while (GetReader.Read())
						{
							ReasonCode reasonCode = new ReasonCode();

							// ID has no DBNull check, unlike the other columns, so every row is
							// expected to carry one.
							reasonCode.ID = Int32.Parse(GetReader["ID"].ToString());
							if (GetReader["Code"] != DBNull.Value) { reasonCode.Code = GetReader["Code"].ToString(); }
							if (GetReader["Description"] != DBNull.Value) { reasonCode.Description = GetReader["Description"].ToString(); }
							// StartDate and EndDate are turned into strings and parsed back with
							// DateTime.Parse, so both steps follow the current culture.
							if (GetReader["StartDate"] != DBNull.Value) { reasonCode.StartDate = DateTime.Parse(GetReader["StartDate"].ToString()); }
							if (GetReader["EndDate"] != DBNull.Value) { reasonCode.EndDate = DateTime.Parse(GetReader["EndDate"].ToString()); }
							if (GetReader["AllowOnCreditMemo"] != DBNull.Value) { reasonCode.AllowOnCreditMemo = Convert.ToBoolean(GetReader["AllowOnCreditMemo"].ToString()); }
							if (GetReader["AllowOnReturns"] != DBNull.Value) { reasonCode.AllowOnReturns = Convert.ToBoolean(GetReader["AllowOnReturns"].ToString()); }
							if (GetReader["AllowOnOrderEntry"] != DBNull.Value) { reasonCode.AllowOnOrderEntry = Convert.ToBoolean(GetReader["AllowOnOrderEntry"].ToString()); }
							if (GetReader["AllowOnService"] != DBNull.Value) { reasonCode.AllowOnService = Convert.ToBoolean(GetReader["AllowOnService"].ToString()); }
							if (GetReader["DiscountPct"] != DBNull.Value) { reasonCode.DiscountPct = Double.Parse(GetReader["DiscountPct"].ToString()); }
							if (GetReader["DiscountType"] != DBNull.Value) { reasonCode.DiscountType = GetReader["DiscountType"].ToString(); }
							if (GetReader["MfgDateRequired"] != DBNull.Value) { reasonCode.MfgDateRequired = Convert.ToBoolean(GetReader["MfgDateRequired"].ToString()); }
							if (GetReader["ReferenceRequired"] != DBNull.Value) { reasonCode.ReferenceRequired = Convert.ToBoolean(GetReader["ReferenceRequired"].ToString()); }
							if (GetReader["GLCode"] != DBNull.Value) { reasonCode.GLCode = GetReader["GLCode"].ToString(); }
							// CommentRequired is parsed as an integer before it becomes a bool, so
							// 0 is false and any other number is true. The other flags go through
							// Convert.ToBoolean on the column's string form, which takes "True" or
							// "False".
							if (GetReader["CommentRequired"] != DBNull.Value) { reasonCode.CommentRequired = Convert.ToBoolean(Int32.Parse(GetReader["CommentRequired"].ToString())); }
							if (GetReader["IsActive"] != DBNull.Value) { reasonCode.IsActive = Convert.ToBoolean(GetReader["IsActive"].ToString()); }
							if (GetReader["Deleted"] != DBNull.Value) { reasonCode.Deleted = Convert.ToBoolean(GetReader["Deleted"].ToString()); }
							list.Add(reasonCode);

						}
					}
				}
			}
			return list;
		}

		#endregion


    }
}
