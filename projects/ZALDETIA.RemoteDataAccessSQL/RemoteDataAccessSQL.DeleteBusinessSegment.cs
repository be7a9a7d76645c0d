/*
 * Data-access methods on the SQL Server implementation read and delete lookup data for business
 * segments, rapid response categories, reasons and types, client tax codes, upcharges, dealer
 * payment terms and pay terms, and gather the data a quote header needs. Most public methods open
 * their own connection from sDataBaseLocation and dispose it before returning. Some instead take a
 * connection from GetSqlConnection and never call Open on it, so they depend on it already being
 * open. GetBaseQuoteHeaderAvailableData shares one such connection across many lookups, including
 * the private GetPayTerms overload. Deletes of business segments and client tax codes are followed
 * by an ERP notification when the matching AppConfig sync flag is set.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using WeltaRia;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region Business Segments

		/// <summary>
		/// Deletes the segment through a stored procedure, then optionally tells the ERP side; if
		/// the delete throws, the ERP notification is never sent.
		/// </summary>
		public override void DeleteBusinessSegment(int businessSegmentID)
		{
			// No Open call is made here, so ExecuteNonQuery only succeeds if GetSqlConnection
			// hands back an already opened connection.
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmdDeleteBusinessSegment = new SqlCommand("DeleteBusinessSegments", conn))
				{
					cmdDeleteBusinessSegment.CommandType = CommandType.StoredProcedure;
					cmdDeleteBusinessSegment.Parameters.AddWithValue("@ID", businessSegmentID);
					cmdDeleteBusinessSegment.ExecuteNonQuery();
				}
			}

			// The ERP call runs after the connection is disposed and is gated by the quote header
			// sync flag, not the client data flag used for tax codes.
			if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
				SendBusinessSegmentDelete(businessSegmentID);
		}

		#endregion Business Segments

		#region Rapid Response Categories

		/// <summary>
		/// Builds the category list from every row of RapidResponseCategories, sorted by name; an
		/// empty table gives an empty list rather than null.
		/// </summary>
		public override RapidResponseCategoryList GetRapidResponseCategories()
		{
			var categories = new RapidResponseCategoryList();
			using (SqlConnection conn = new SqlConnection  { ConnectionString = sDataBaseLocation} )
			{
				conn.Open();

				if (conn != null)
				{

					using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM RapidResponseCategories ORDER BY Name", conn))
					{
						cmd.CommandType = CommandType.Text;
						cmd.CommandTimeout = CommandTimeOut;
						using (SqlDataReader oReader = cmd.ExecuteReader())
						{
							while (oReader.Read())
							{
								// GetInt32 and GetString read by position, so the SELECT column
								// order (ID, Name) must be kept; a NULL Name makes GetString
								// throw.
								var category = new RapidResponseCategory
								{
									ID = oReader.GetInt32(0),
									Name = oReader.GetString(1)
								};
								categories.Add(category);
							}
							oReader.Close();
							conn.Close();
						}
					}
				}
			}
			return categories;
		}

		#endregion

		#region RapidResponse Reasons

		/// <summary>
		/// Same read pattern as GetRapidResponseCategories, over RapidResponseReasons: every row,
		/// sorted by name, empty list when there are no rows.
		/// </summary>
		public override RapidResponseReasonList GetRapidResponseReasons()
		{
			var reasons = new RapidResponseReasonList();
			using (SqlConnection conn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				conn.Open();

				if (conn != null)
				{

					using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM RapidResponseReasons ORDER BY Name", conn))
					{
						cmd.CommandType = CommandType.Text;
						cmd.CommandTimeout = CommandTimeOut;
						using (SqlDataReader oReader = cmd.ExecuteReader())
						{
							while (oReader.Read())
							{
								// Columns are read by ordinal, so ID must stay first and Name
								// second in the query; NULL names are not handled.
								var reason = new RapidResponseReason
								{
									ID = oReader.GetInt32(0),
									Name = oReader.GetString(1)
								};
								reasons.Add(reason);
							}
							oReader.Close();
							conn.Close();
						}
					}
				}
			}
			return reasons;
		}

		#endregion

		#region Rapid Response Type

		/// <summary>
		/// Same read pattern again, over RapidResponseTypes, returning all rows ordered by Name.
		/// </summary>
		public override RapidResponseTypeList GetRapidResponseTypes()
		{
			var types = new RapidResponseTypeList();
			using (SqlConnection conn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				conn.Open();

				if (conn != null)
				{

					using (SqlCommand cmd = new SqlCommand("SELECT ID, Name FROM RapidResponseTypes ORDER BY Name", conn))
					{
						cmd.CommandType = CommandType.Text;
						cmd.CommandTimeout = CommandTimeOut;
						using (SqlDataReader oReader = cmd.ExecuteReader())
						{
							while (oReader.Read())
							{
								// Positional reads tie this initializer to the SELECT order; a
								// NULL Name throws instead of producing an empty name.
								var type = new RapidResponseType
								{
									ID = oReader.GetInt32(0),
									Name = oReader.GetString(1)
								};
								types.Add(type);
							}
							oReader.Close();
							conn.Close();
						}
					}
				}
			}
			return types;
		}

		#endregion

		#region Client Tax Codes

		/// <summary>
		/// Deletes one tax code row by ID, records a server update for users on the same open
		/// connection, then optionally notifies the ERP side.
		/// </summary>
		public override void DeleteClientTaxCode(int ID)
		{
			using (var sqlConn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				sqlConn.Open();

				using (SqlCommand sqlComm = new SqlCommand("delete FROM ClientsTaxCodes where ID = @ID", sqlConn))
				{
					sqlComm.Parameters.AddWithValue("@ID", ID);
					sqlComm.ExecuteNonQuery();
				}
				// Runs while sqlConn is still open, after the delete, so the update marker is
				// written only once the delete statement has completed without throwing.
				UpdateUsersLastServerUpdate(sqlConn);
				sqlConn.Close();
			}
			// Gated by the client data sync flag; deleting an ID that matches no row still reaches
			// this call.
			if (AppConfig.DataSyncConfiguration.SyncClientDataToERP)
				SendClientTaxCodeDelete(ID);
		}

		/// <summary>
		/// Returns a specified ClientTaxCode
		/// </summary>
		/// <returns>Instance of the ClientTaxCode object</returns>
		public override ClientTaxCode GetClientTaxCode(int ID)
		{
			// Results depend on the ID: zero or negative skips the database and returns this empty
			// object, while a positive ID with no matching row returns null, because
			// ConvertToClientTaxCode returns null when the reader has no rows.
			var clientTaxCode = new ClientTaxCode();
			if (ID > 0)
			{
				using (var sqlConn = new SqlConnection { ConnectionString = sDataBaseLocation })
				{
					sqlConn.Open();

					using (SqlCommand sqlComm = new SqlCommand("SELECT ID, Name, City, County, State, CityRate, StateRate, CountyRate, OtherRate, TaxExemptType, CityGroup, StateGroup, CountyGroup, OtherGroup, ShippingTaxableDefault, HandlingTaxableDefault, MiscTaxableDefault, VendorID, GroupOneName, GroupTwoName, GroupTwoMultiplicative, SurTaxRate, SurTaxLimit  FROM ClientsTaxCodes WITH (NOLOCK) WHERE ID = @ID", sqlConn))
					{
						sqlComm.CommandType = CommandType.Text;
						sqlComm.CommandTimeout = CommandTimeOut;
						sqlComm.Parameters.AddWithValue("@ID", ID);
						using (SqlDataReader oReader = sqlComm.ExecuteReader())
						{
							// The result of Read is ignored; when no row exists, HasRows is false
							// and the converter turns that into null rather than reading an empty
							// row.
							oReader.Read();
							clientTaxCode = ConvertToClientTaxCode(oReader);
							oReader.Close();
							sqlConn.Close();
						}
					}
				}
			}
			return clientTaxCode;
		}

		/// <summary>
		/// Maps the current reader row to a ClientTaxCode, or returns null when the reader is null
		/// or has no rows. Columns 0 to 9 are read by position and the rest by name, so callers
		/// must select ID through TaxExemptType in exactly that order. CityRate, StateRate and
		/// CountyRate are converted without a DBNull check, so those three columns must be
		/// non-null; every other column is optional and leaves the property at its default when
		/// NULL.
		/// </summary>
		private ClientTaxCode ConvertToClientTaxCode(SqlDataReader reader)
		{
			ClientTaxCode clientTaxCode = new ClientTaxCode();
			if (reader != null && reader.HasRows)
			{
				clientTaxCode.ID = reader.GetInt32(0);
				clientTaxCode.Name = reader.GetString(1);
				if (!reader.IsDBNull(2))
					clientTaxCode.City = reader.GetString(2);
				if (!reader.IsDBNull(3))
					clientTaxCode.County = reader.GetString(3);
				if (!reader.IsDBNull(4))
					clientTaxCode.State = reader.GetString(4);
				clientTaxCode.CityRate = Convert.ToDouble(reader[5]);
				clientTaxCode.StateRate = Convert.ToDouble(reader[6]);
				clientTaxCode.CountyRate = Convert.ToDouble(reader[7]);
				if (!reader.IsDBNull(8))
					clientTaxCode.OtherRate = Convert.ToDouble(reader[8]);
				if (!reader.IsDBNull(9))
					clientTaxCode.TaxExemptType = reader.GetString(9);
				// The group columns hold integers that are cast straight to ClientTaxCodeGroups;
				// an integer with no matching enum member still casts without error.
				if (reader["CityGroup"] != DBNull.Value)
					clientTaxCode.CityGroup = (ClientTaxCodeGroups)Convert.ToInt32(reader["CityGroup"]);
				if (reader["CountyGroup"] != DBNull.Value)
					clientTaxCode.CountyGroup = (ClientTaxCodeGroups)Convert.ToInt32(reader["CountyGroup"]);
				if (reader["StateGroup"] != DBNull.Value)
					clientTaxCode.StateGroup = (ClientTaxCodeGroups)Convert.ToInt32(reader["StateGroup"]);
				if (reader["OtherGroup"] != DBNull.Value)
					clientTaxCode.OtherGroup = (ClientTaxCodeGroups)Convert.ToInt32(reader["OtherGroup"]);
				
				if (reader["ShippingTaxableDefault"] != DBNull.Value)
					clientTaxCode.ShippingTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(reader["ShippingTaxableDefault"]);
				if (reader["HandlingTaxableDefault"] != DBNull.Value)
					clientTaxCode.HandlingTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(reader["HandlingTaxableDefault"]);
				if (reader["MiscTaxableDefault"] != DBNull.Value)
					clientTaxCode.MiscTaxableDefault = (TaxCalculationTypes)Convert.ToInt32(reader["MiscTaxableDefault"]);
				if (reader["VendorID"] != DBNull.Value)
					clientTaxCode.VendorID = reader["VendorID"].ToString();
				if (reader["GroupOneName"] != DBNull.Value)
					clientTaxCode.GroupOneName = reader["GroupOneName"].ToString();
				if (reader["GroupTwoName"] != DBNull.Value)
					clientTaxCode.GroupTwoName = reader["GroupTwoName"].ToString();
				// GetBoolean requires a bit column; GetOrdinal is used because GetBoolean only
				// accepts an ordinal.
				if (reader["GroupTwoMultiplicative"] != DBNull.Value)
					clientTaxCode.GroupTwoMultiplicative = reader.GetBoolean(reader.GetOrdinal("GroupTwoMultiplicative"));
				// Looked up by name with different casing from the SELECT list; the name indexer
				// falls back to a case-insensitive match, so "SurtaxRate" still finds
				// "SurTaxRate".
				if (reader["SurtaxRate"] != DBNull.Value)
					clientTaxCode.SurTaxRate = Convert.ToDecimal(reader["SurtaxRate"]);
				if (reader["SurtaxLimit"] != DBNull.Value)
					clientTaxCode.SurTaxLimit = Convert.ToDecimal(reader["SurtaxLimit"]);
			}
			else
				clientTaxCode = null;
			return clientTaxCode;
		}

		/// <summary>
		/// Returns ID of the DefaultClientTaxCode associated to ClientID
		/// </summary>
		/// <returns>ID of the DefaultClientTaxCode which is associated to ClientID if it exists, otherwise -1</returns>
		public override int GetDefaultClientTaxCodeID(Guid ClientID)
		{
			// -1 is returned both when no client row matches and when the client's ClientTaxCodeID
			// is NULL, so callers cannot tell those cases apart.
			int defaultClientTaxCodeID = -1;
			using (var sqlConn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				sqlConn.Open();
				using (SqlCommand sqlComm = new SqlCommand("SELECT ClientTaxCodeID FROM Clients WITH (NOLOCK) WHERE ClientID = @ClientID", sqlConn))
				{
					sqlComm.CommandType = CommandType.Text;
					sqlComm.CommandTimeout = CommandTimeOut;
					// The Guid is sent as a string, so SQL Server converts it back when comparing
					// it with ClientID.
					sqlComm.Parameters.AddWithValue("@ClientID", ClientID.ToString());

					using (SqlDataReader oReader = sqlComm.ExecuteReader())
					{
						if (oReader.Read())
                        {
							if (oReader[0] != DBNull.Value)
								defaultClientTaxCodeID = (int) oReader[0];
                        }
                        oReader.Close();
						sqlConn.Close();
					}
				}
			}
			return defaultClientTaxCodeID;
		}

		/// <summary>
		/// Returns a ClientTaxCodeList
		/// </summary>
		/// <returns>ClientTaxCodeList</returns>
		public override ClientTaxCodeList GetClientTaxCodes()
		{
			// Passing null means no county filter, so every tax code is returned ordered by name.
			return GetClientTaxCodes(null);
		}

		/// <summary>
		/// Returns all tax codes, or only those whose County equals the given value; null, empty or
		/// whitespace-only input all mean no filter. For example, "  " trims to length 0, so
		/// bHasCounty is false and the WHERE clause is not added.
		/// </summary>
		public override ClientTaxCodeList GetClientTaxCodes(string County)
		{
			ClientTaxCodeList returnList = new ClientTaxCodeList();

			using (SqlConnection cn = new SqlConnection())
			{
				cn.ConnectionString = sDataBaseLocation;
				cn.Open(); 
				// Column order here must match the positional reads in ConvertToClientTaxCode for
				// columns 0 to 9.
				string cmd = "SELECT ID, Name, City, County, State, CityRate, StateRate, CountyRate, OtherRate, TaxExemptType ,CityGroup, StateGroup, CountyGroup, OtherGroup, ShippingTaxableDefault, HandlingTaxableDefault, MiscTaxableDefault, VendorID, GroupOneName, GroupTwoName, GroupTwoMultiplicative, SurtaxRate, SurtaxLimit FROM ClientsTaxCodes WITH (NOLOCK) ";
				bool bHasCounty = (County != null && County.Trim().Length > 0);
				// The filter text is appended before "order by name", because the WHERE clause has
				// to precede ORDER BY.
				if (bHasCounty)
					cmd += " where county = @County";
				cmd += " order by name";
				using (SqlCommand oComm = new SqlCommand(cmd, cn))
				{
					oComm.CommandType = CommandType.Text;
					oComm.CommandTimeout = CommandTimeOut;
					if (bHasCounty)
						oComm.Parameters.Add("@County", DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50).Value = County;
					using (SqlDataReader oReader = oComm.ExecuteReader())
					{
						while (oReader.Read())
							returnList.Add(ConvertToClientTaxCode(oReader));
						oReader.Close();
						cn.Close();
					}
				}
			}
			return returnList;
		}

        #endregion


		/// <summary>
		/// Retrieves and returns the custom upcharge amount from
		/// the database for the client.
		/// </summary>
		/// <param name="ClientID"></param>
		/// <returns></returns>
		public override float GetCustomUpchargeForClient(Guid ClientID)
		{
			// Stays 0 when the stored procedure returns no row or a NULL first column.
			float upcharge = 0;

			using (SqlConnection sqlConn = new SqlConnection
			{
				ConnectionString = sDataBaseLocation
			}) //Set SQLString 
			{
				sqlConn.Open(); //Open SQLConnection 
				using (SqlCommand sqlComm = new SqlCommand("GetCustomUpchargeForClient", sqlConn))
				{
					sqlComm.CommandType = CommandType.StoredProcedure;
					sqlComm.CommandTimeout = CommandTimeOut;
					// The client ID is passed as a string, so the stored procedure receives it in
					// string form.
					sqlComm.Parameters.AddWithValue("@ClientID", ClientID.ToString());
					using (SqlDataReader oReader = sqlComm.ExecuteReader())
					{
						if (oReader.Read()) //only one row should be returned
						{
							if (oReader[0] != DBNull.Value)
								upcharge = Convert.ToSingle(oReader[0]);
						}
						oReader.Close();
						sqlConn.Close();
					}
				}
			}
			return upcharge;
		}

		#region Dealer Specific Methods
		/// <summary>
		/// Return list of DealerCustomerPaymentTerms
		/// </summary>
		/// <param name="ClientID">ClientID to get their PaymentTerms</param>
		/// <returns>DealerCustomerPaymentTermList</returns>
		public override DealerCustomerPaymentTermList GetDealerCustomerPaymentTerms(Guid ClientID)
		{
			// Finds the active terms linked to the client, ordered by PaymentTermCode, then loads
			// each one in full. Every ID triggers a GetDealerCustomerPaymentTerm call with its own
			// connection and stored procedure call, so five matching terms mean six round trips,
			// while this reader stays open on the first connection.
			DealerCustomerPaymentTermList returnTerms = new DealerCustomerPaymentTermList();
			using (SqlConnection conn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				conn.Open();
				using (SqlCommand cmdGetDealerCustomerPaymentTerms =
                    new SqlCommand("select DealerCustomerPaymentTerms.PaymentTermsID from DealerCustomerPaymentTerms " +
                        " inner join DealerCustomerPaymentTermsList on DealerCustomerPaymentTermsList.PaymentTermsID = DealerCustomerPaymentTerms.PaymentTermsID " +
                        " where DealerCustomerPaymentTermsList.clientID = @ClientID and DealerCustomerPaymentTermsList.Active = 1  ORDER BY DealerCustomerPaymentTerms.PaymentTermCode ASC", conn))
                {
                    cmdGetDealerCustomerPaymentTerms.CommandType = CommandType.Text;
					cmdGetDealerCustomerPaymentTerms.CommandTimeout = CommandTimeOut;
					cmdGetDealerCustomerPaymentTerms.Parameters.AddWithValue("@ClientID", ClientID.ToString());
					using (SqlDataReader oReader = cmdGetDealerCustomerPaymentTerms.ExecuteReader())
					{
						while (oReader.Read())
							returnTerms.Add(GetDealerCustomerPaymentTerm(oReader.GetInt32(0)));
						oReader.Close();
						conn.Close();
					}
				}
			}
			return returnTerms;
		}

        /// <summary>
        /// Return DealerCustomerPaymentTerm
        /// </summary>
        /// <param name="paymentTermID">Gets the payment terms for the ID in the DealerCustomerPaymentTerms table</param>
        /// <returns>DealerCustomerPaymentTerm</returns>
        public override DealerCustomerPaymentTerm GetDealerCustomerPaymentTerm(int paymentTermID)
		{
			// When the stored procedure returns no row, this empty object is returned rather than
			// null, so callers get a term whose PaymentTermsID is left at its default.
			DealerCustomerPaymentTerm returnPaymentTerm = new DealerCustomerPaymentTerm();
			using (SqlConnection conn = new SqlConnection { ConnectionString = sDataBaseLocation })
			{
				conn.Open();
				using (SqlCommand cmdGetDealerCustomerPaymentTerms = new SqlCommand("dbo.GetDealerCustomerPaymentTerm", conn))
				{
					cmdGetDealerCustomerPaymentTerms.CommandType = CommandType.StoredProcedure;
					cmdGetDealerCustomerPaymentTerms.Parameters.AddWithValue("@PaymentTermsID", paymentTermID);
					using (SqlDataReader oReader = cmdGetDealerCustomerPaymentTerms.ExecuteReader())
					{
						if (oReader.Read())
						{
							// PaymentTermsID is unboxed without a DBNull check, so the procedure
							// must always return a non-null int there; all the other columns are
							// optional.
							returnPaymentTerm.PaymentTermsID = (int)oReader["PaymentTermsID"];
							if (oReader["PaymentTermCode"] != DBNull.Value)
								returnPaymentTerm.PaymentTermCode = (string)oReader["PaymentTermCode"];
							if (oReader["PaymentTermDesc"] != DBNull.Value)
								returnPaymentTerm.PaymentTermDesc = (string)oReader["PaymentTermDesc"];
							if (oReader["StdFlag"] != DBNull.Value)
								returnPaymentTerm.StdFlag = Convert.ToBoolean(oReader["StdFlag"]);
							if (oReader["DueType"] != DBNull.Value)
								returnPaymentTerm.DueType = (DueTypes)Convert.ToInt32(oReader["DueType"]);
							if (oReader["DueValue"] != DBNull.Value)
								returnPaymentTerm.DueValue = (string)oReader["DueValue"];
							if (oReader["DiscountType"] != DBNull.Value)
								returnPaymentTerm.DiscountType = (DiscountTypes)Convert.ToInt32(oReader["DiscountType"]);
							if (oReader["DiscountValue"] != DBNull.Value)
								returnPaymentTerm.DiscountValue = (string)oReader["DiscountValue"];
							if (oReader["DiscountAmtType"] != DBNull.Value)
								returnPaymentTerm.DiscountAmtType = (DiscountAmountTypes)Convert.ToInt32(oReader["DiscountAmtType"]);
							if (oReader["DiscountAmtValue"] != DBNull.Value)
								returnPaymentTerm.DiscountAmtValue = Convert.ToDouble(oReader["DiscountAmtValue"]);
							if (oReader["PrePaid"] != DBNull.Value)
								returnPaymentTerm.PrePaid = Convert.ToBoolean(oReader["PrePaid"]);
						}
						oReader.Close();
						conn.Close();
					}
				}
			}
			return returnPaymentTerm;
		}
        #endregion

        #region PayTerms

        /// <summary>
        /// Converts the PayTerms row from the datareader into a PayTerms instance.
        /// </summary>
        /// <param name="oReader">The datareader to obtain the PayTerms information from.</param>
        /// <param name="HasClientAssociationFields">Specify true if the parameterized SQL that was executed to fill the datareader had the extra fields pertinent to association with a client.</param>
        /// <returns></returns>
        private PayTerms GetPayTermsFromDataReader(SqlDataReader oReader, bool HasClientAssociationFields, Guid? PayTermsID, string PayTermsCode)
        {
            // Builds a PayTerms from the current row. The PayTermsID and PayTermsCode arguments
            // replace the matching columns, which lets callers whose SELECT leaves out the column
            // they filtered by (GetPayTerm omits PayTermsID, GetPayTermByCode omits PayTermsCode)
            // still fill those properties.
            var payTerms = new PayTerms();
            if (PayTermsID.HasValue)
                payTerms.PayTermsID = PayTermsID.Value;
            else
                payTerms.PayTermsID = (Guid)oReader["PayTermsID"];

            if (PayTermsCode != null)
                payTerms.PayTermsCode = PayTermsCode;
            else
            {
                var tmp = oReader["PayTermsCode"];
                if (tmp != DBNull.Value)
                    payTerms.PayTermsCode = tmp.ToString();
            }

            var result = oReader["Terms"];
            if (result != DBNull.Value)
                payTerms.Terms = result.ToString();

            result = oReader["Abbrev"];
            if (result != DBNull.Value)
                payTerms.Abbrev = result.ToString();

            result = oReader["DiscountPct"];
            if (result != DBNull.Value)
                payTerms.DiscountPct = Convert.ToSingle(result);

            result = oReader["DiscountDay"];
            if (result != DBNull.Value)
                payTerms.DiscountDay = Convert.ToInt32(result);

            result = oReader["InvoiceDay"];
            if (result != DBNull.Value)
                payTerms.InvoiceDay = Convert.ToInt32(result);

            result = oReader["Notes"];
            if (result != DBNull.Value)
                payTerms.Notes = result.ToString();

            result = oReader["AlwaysVisible"];
            if (result != DBNull.Value)
                payTerms.AlwaysVisible = Convert.ToBoolean(result);

            // Only set true by the client-specific query in GetPayTerms, whose LEFT JOIN adds
            // ClientID and ExtraField1; passing true for any other query makes the name lookups
            // throw IndexOutOfRangeException.
            if (HasClientAssociationFields)
            {
                // A non-null ClientID from the LEFT JOIN means a ClientsToPayTerms row exists for
                // this client, which is what marks the term as associated.
                if (oReader["ClientID"] != DBNull.Value)
                    payTerms.IsClientAssociated = true;

                result = oReader["ExtraField1"];
                if (result != DBNull.Value)
                    payTerms.PayTermsCustom = result.ToString();
            }

            return payTerms;
        }

        public override PayTerms GetPayTerm(Guid PayTermsID)
		{
			// Stays null when no PayTerms row has the given ID.
			PayTerms returnPayTerms = null;
			using (SqlConnection conn = GetSqlConnection())
			{
				// PayTermsID is left out of the SELECT because the caller's value is passed to the
				// converter instead.
				var cmd = new SqlCommand("SELECT PT.PayTermsCode,PT.Terms,PT.Abbrev,PT.DiscountPct,PT.DiscountDay,PT.InvoiceDay,PT.Notes,PT.AlwaysVisible" +
                                         " FROM PayTerms PT WITH (NOLOCK) WHERE PT.PayTermsID = @PayTermsID", conn) {CommandType = CommandType.Text};

                var param = new SqlParameter("@PayTermsID", SqlDbType.UniqueIdentifier) {Value = PayTermsID};
                cmd.Parameters.Add(param);

				using (SqlDataReader oReader = cmd.ExecuteReader())
				{
					if (oReader.Read())
                        returnPayTerms = GetPayTermsFromDataReader(oReader, false, PayTermsID, null);
				}
			}
			return returnPayTerms;
		}

        /// <summary>
        /// A null or empty code skips the query and returns null, as does a code with no matching
        /// row.
        /// </summary>
        public override PayTerms GetPayTermByCode(string payTermsCode)
        {
            PayTerms returnPayTerms = null;
            if (!string.IsNullOrEmpty(payTermsCode))
            {
                using (var conn = GetSqlConnection())
                {
                    var cmd = new SqlCommand(
                        "SELECT PT.PayTermsID,PT.Terms,PT.Abbrev,PT.DiscountPct,PT.DiscountDay,PT.InvoiceDay,PT.Notes,PT.AlwaysVisible" +
                        " FROM PayTerms PT WITH (NOLOCK) WHERE PayTermsCode = @PayTermsCode", conn)
                    {
                        CommandType = CommandType.Text
                    };

                    // Sized to 50 characters with a varchar type chosen by DetermineI18NStatus for
                    // this database location.
                    var param = new SqlParameter("@PayTermsCode", DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50)
                    {
                        Value = payTermsCode
                    };
                    cmd.Parameters.Add(param);

                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            returnPayTerms = GetPayTermsFromDataReader(oReader, false, null, payTermsCode);
                        }
                    }
                }
            }

            return returnPayTerms;
        }

        /// <summary>
        /// Returns the pay terms linked to the given ship address through the inner join, or null
        /// when the address has no PayTermsID or does not exist.
        /// </summary>
        public override PayTerms GetPayTermsForClientShipAddress(Guid ClientShipAddressID)
		{
			PayTerms returnPayTerms = null;
            const string GET_PAY_TERMS =
                "SELECT PT.PayTermsID,PT.PayTermsCode,PT.Terms,PT.Abbrev,PT.DiscountPct,PT.DiscountDay,PT.InvoiceDay,PT.Notes,PT.AlwaysVisible" +
                " FROM PayTerms PT WITH (NOLOCK)" +
                " INNER JOIN ClientsShipAddresses WITH (NOLOCK) ON ClientsShipAddresses.PayTermsID = PT.PayTermsID" +
                " WHERE ClientsShipAddresses.ID = @ClientsShipAddressesID";

            using (var sqlConn = GetSqlConnection())
            {
                var cmdGetList = new SqlCommand(GET_PAY_TERMS, sqlConn) {CommandType = CommandType.Text};

                var param = new SqlParameter("@ClientsShipAddressesID", SqlDbType.UniqueIdentifier) {Value = ClientShipAddressID};
                cmdGetList.Parameters.Add(param);

				using (SqlDataReader oReader = cmdGetList.ExecuteReader())
				{
					if (oReader.Read())
                        returnPayTerms = GetPayTermsFromDataReader(oReader, false, null, null);
				}
			}

			return returnPayTerms;
		}

		/// <summary>
		/// Lists pay terms for a caller-supplied open connection. A null ClientID returns every
		/// term; Guid.Empty returns only AlwaysVisible terms; any other ID also adds terms linked
		/// to that client through ClientsToPayTerms and reads the association columns.
		/// </summary>
		private PayTermsList GetPayTerms(Guid? ClientID, SqlConnection pplusConn)
		{
			var payTermsList = new PayTermsList();
			// Guid.Empty counts as no client, so it gets no join and no association fields, but it
			// still passes the ClientID != null check below.
			bool bGetClientSpecific = ClientID.HasValue && ClientID.Value != Guid.Empty;

			string GET_PAY_TERMS =
				"SELECT PT.PayTermsID,PT.PayTermsCode,PT.Terms,PT.Abbrev,PT.DiscountPct,PT.DiscountDay,PT.InvoiceDay,PT.Notes,PT.AlwaysVisible";
			if (bGetClientSpecific)
				GET_PAY_TERMS += ",CTPT.ClientID,CTPT.ExtraField1";
			GET_PAY_TERMS += " FROM PayTerms PT WITH (NOLOCK)";
			if (bGetClientSpecific)
				GET_PAY_TERMS +=
					" LEFT OUTER JOIN ClientsToPayTerms CTPT WITH (NOLOCK) ON (CTPT.PayTermsID = PT.PayTermsID AND CTPT.ClientID = @ClientID)";
			if (ClientID != null)
			{
				// For a real client the filter becomes AlwaysVisible = 1 OR linked to this client,
				// so linked terms show up even when they are not always visible.
				GET_PAY_TERMS += " WHERE PT.AlwaysVisible = 1";
				if (bGetClientSpecific)
					GET_PAY_TERMS += " OR CTPT.ClientID IS NOT NULL";
			}
			GET_PAY_TERMS += " ORDER BY PT.PayTermsCode";
			SqlCommand cmdGetList = new SqlCommand(GET_PAY_TERMS, pplusConn) {CommandType = CommandType.Text};

            if (bGetClientSpecific)
			{
				var param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier) {Value = ClientID.Value};
                cmdGetList.Parameters.Add(param);
			}

			using (SqlDataReader oReader = cmdGetList.ExecuteReader())
			{
				while (oReader.Read())
                    payTermsList.Add(GetPayTermsFromDataReader(oReader, bGetClientSpecific, null, null));
			}

			// Reorders the list so client-linked terms come first, then always-visible unlinked
			// ones, each group keeping the query's code order. Example: COD (visible, linked), N30
			// (visible only) and N60 (linked only) come back as COD, N30, N60 and become COD, N60,
			// N30. One row needs no reordering, so that case is skipped.
			if (bGetClientSpecific && payTermsList.Count > 1)
			{
				var clientSpecificOnly = new PayTermsList();
				foreach (PayTerms pt in payTermsList)
					if (pt.IsClientAssociated)
						clientSpecificOnly.Add(pt);
				foreach (PayTerms pt in payTermsList)
					if (pt.AlwaysVisible && !pt.IsClientAssociated)
						clientSpecificOnly.Add(pt);
				payTermsList = clientSpecificOnly;
			}

			return payTermsList;
		}

		/// <summary>
		/// Public wrapper that supplies a connection from GetSqlConnection and disposes it once the
		/// list is built.
		/// </summary>
		public override PayTermsList GetPayTerms(Guid? ClientID)
		{
			using (SqlConnection pplusConn = GetSqlConnection())
			{
                return GetPayTerms(ClientID, pplusConn);
			}
		}

		#endregion

		#region QuoteHeader related Methods

		/// <summary>
		/// Gets all the available data needed for the quote header, and returns it
		/// </summary>
		/// <param name="ClientID"></param>
		/// <param name="ClientShippingAddressID">Client Shipping Address ID of default shipping address (empty is null, Guid.Empty OK)</param>
		/// <param name="IsManufacturer"></param>
		/// <param name="HaveQuote"></param>
		/// <param name="discountDate"></param>
		/// <param name="QuotePromotionID"></param>
		/// <returns></returns>
		public override BaseQuoteHeaderAvailableData GetBaseQuoteHeaderAvailableData(Guid ClientID, Guid ClientShippingAddressID, bool IsManufacturer, bool HaveQuote, DateTime discountDate, int QuotePromotionID)
		{
			// Collects all quote header lookups over one shared connection, so every helper below
			// must finish with its reader before the next command runs on that connection.
			BaseQuoteHeaderAvailableData headerData = new BaseQuoteHeaderAvailableData();
			using (SqlConnection conn = GetSqlConnection())
			{
				// The client defaults are read only for a real client; with Guid.Empty those
				// properties keep their defaults.
				if (ClientID != Guid.Empty)
				{
					var cmd = new SqlCommand("SELECT Installation,RetentionBillDateTimespan,DefaultHeldItemDeliveryMethod,DefaultSalesRep" +
                                             " FROM Clients WHERE ClientID = @ClientID", conn) { CommandType = CommandType.Text };

                    var param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier) { Value = ClientID };
                    cmd.Parameters.Add(param);

					// The using block closes this reader before the following lookups run, since a
					// connection allows only one open reader unless multiple active result sets
					// are enabled.
					using (SqlDataReader oReader = cmd.ExecuteReader())
					{
						if (oReader.Read())
						{
							var val = oReader["Installation"];
							if (val != DBNull.Value) headerData.ClientInstallation = Convert.ToInt32(val);
							val = oReader["RetentionBillDateTimespan"];
							if (val != DBNull.Value) headerData.ClientRetentionBillDateTimespan = Convert.ToInt32(val);
							val = oReader["DefaultHeldItemDeliveryMethod"];
							if (val != DBNull.Value) headerData.ClientHeldItemDeliveryMethod = (HeldItemDeliveryMethods)Convert.ToInt32(val);
							val = oReader["DefaultSalesRep"];
							// DefaultSalesRep is unboxed as a Guid, so that column must be a
							// uniqueidentifier.
							if (val != DBNull.Value) headerData.ClientDefaultSalesRepID = (Guid)val;
						}
                    }
				}
				// Skipped for Guid.Empty, matching the doc comment's note that an empty address ID
				// is allowed.
				if (ClientShippingAddressID != Guid.Empty)
					headerData.ClientShippingAddressDefaultShippingMethodID = GetDefaultShippingMethod(ClientShippingAddressID, conn);
				headerData.BusinessSegments = GetBusinessSegments(string.Empty, conn);
				headerData.OrderTypes = GetOrderTypes(conn);
				headerData.ShippingBranches = GetShippingBranches(true, Guid.Empty, conn);
				// The shipping method list gets the inverse of IsManufacturer, while the
				// expandable fields below get IsManufacturer itself.
				headerData.ShippingMethods = GetShippingMethods(ClientShippingAddressID, !IsManufacturer, conn);
				headerData.ShippingZones = GetShippingZoneList(conn);
				headerData.QuoteHeaderExpandableFields = GetQuoteHeaderExpandableFields(IsManufacturer, false, conn);
				headerData.Promotions = GetActivePromotionsFromDatabaseForQuoteHeader(ClientID, discountDate, QuotePromotionID, conn);
				// Sales reps and pay terms are loaded only when a quote exists; otherwise empty
				// lists are returned so callers never see null in those properties.
				if (HaveQuote)
				{
					headerData.SalesReps = GetSalesPeople(ClientID, conn);
					// Uses the private overload on the shared connection, so a Guid.Empty client
					// gets only always-visible terms.
					headerData.PayTerms = GetPayTerms(ClientID, conn);
				}
				else
				{
					headerData.SalesReps = new SalesRepList();
					headerData.PayTerms = new PayTermsList();
				}
			}
			return headerData;
		}

		#endregion
	}
}
