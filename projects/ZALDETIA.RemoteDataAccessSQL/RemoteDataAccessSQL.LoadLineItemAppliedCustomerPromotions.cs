/*
 * Reads and writes a line item's applied customer promotions and their translated descriptions,
 * the sales territories for a user, line-item status fields, limited-action security rows, global
 * settings, a client's two-step companies with their discounts, a client's install and warranty
 * info, and reorder details. Most calls run stored procedures through ADO.NET. Methods that take a
 * SqlConnection run on the caller's connection, while the others obtain their own through
 * GetSqlConnection or the sDataBaseLocation string. The save paths for promotions, companies and
 * discounts delete the existing rows before inserting the current set, so callers must pass the
 * complete set every time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Transactions;
using System.Timers;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;
using System.Diagnostics.Contracts;
using System.Security.Cryptography;
using Newtonsoft.Json;
using System.Security.Authentication;
using ZALDETIA.User;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL 
	{
		#region Added to load applied customer promotions.
		/// <summary>
		/// Builds oLI.AppliedCustomerPromotions from a result set that can hold several rows per
		/// promotion, one for each translation. Rows are merged by PromotionID, so each promotion
		/// appears once. When lineItemIDInt is null, nothing is queried and oLI's existing list is
		/// left untouched.
		/// </summary>
		private void LoadLineItemAppliedCustomerPromotions(clsLineItem oLI, SqlConnection conn, long? lineItemIDInt)
		{
			if (lineItemIDInt != null)
			{
				AppliedCustomerPromotionList appliedPromos = new AppliedCustomerPromotionList();
				SqlCommand cmd = new SqlCommand("LoadLineItemAppliedCustomerPromotions", conn);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
				using (SqlDataReader aReader = cmd.ExecuteReader())
				{
					while (aReader.Read())
					{
						// PromotionID is the merge key. For example, rows (5, LCID 1033), (5, LCID
						// 1036) and (7, no LCID) yield two promotions, and promotion 5 carries two
						// translated descriptions.
						int iPromotionID = Convert.ToInt32(aReader["PromotionID"]);

						// A linear search over the promotions built so far, so the work grows with
						// promotions times rows.
						AppliedCustomerPromotion appliedPromo = appliedPromos.Find(li => li.PromotionID == iPromotionID);

						// Scalar fields are read only from the first row seen for a promotion, and
						// later rows with the same ID contribute only translations. Description,
						// StartDate, EndDate and Savings are converted without a DBNull check, so
						// those columns must always be non-null.
						if (appliedPromo == null)
						{
							appliedPromo = new AppliedCustomerPromotion();
							// Created here so the translation step below can add entries without a
							// null check.
							appliedPromo.TranslatedDescriptions = new Dictionary<int, string>();
							appliedPromo.PromotionID = iPromotionID;
							appliedPromo.DefaultDescription = aReader["Description"].ToString();
							appliedPromo.StartDate = Convert.ToDateTime(aReader["StartDate"]);
							appliedPromo.EndDate = Convert.ToDateTime(aReader["EndDate"]);
							appliedPromo.Savings = Convert.ToDouble(aReader["Savings"]);
							// For each nullable column, a DBNull leaves the property at whatever
							// value a new AppliedCustomerPromotion gives it.
							if (aReader["IsTieredPromotion"] != DBNull.Value)
							{
								appliedPromo.IsTieredPromotion = Convert.ToBoolean(aReader["IsTieredPromotion"]);
							}
							if (aReader["ExtraDataString"] != DBNull.Value)
							{
								appliedPromo.ExtraDataString = aReader["ExtraDataString"].ToString();
							}
							if (aReader["ExtraDataDouble"] != DBNull.Value)
							{
								appliedPromo.ExtraDataDouble = Convert.ToDouble(aReader["ExtraDataDouble"]);
							}
							if (aReader["TieredDiscountType"] != DBNull.Value)
							{
								// Unboxes the column value straight into the enum, so the column's
								// type must match the enum's underlying type or the cast throws.
								appliedPromo.TieredDiscountType = (CustomerPriceItem.TieredDiscountTypes)aReader["TieredDiscountType"];
							}
							if (aReader["TieredDiscountValue"] != DBNull.Value)
							{
								appliedPromo.TieredDiscountValue = Convert.ToDouble(aReader["TieredDiscountValue"]);
							}
						}
						else
						{
							appliedPromo = appliedPromos.Find(li => li.PromotionID == iPromotionID);
						}

						// A translation is recorded only when both LCID and text are present. A
						// row lacking either still supplies the promotion's base fields if it is
						// the first row for that ID.
						if (aReader["LCID"] != DBNull.Value && aReader["TranslatedDescription"] != DBNull.Value)
						{
							int iLCID = Convert.ToInt32(aReader["LCID"]);
							string strTranslatedDescription = aReader["TranslatedDescription"].ToString();
							// A repeated LCID for the same promotion overwrites the earlier text,
							// so the last row read wins.
							if (!appliedPromo.TranslatedDescriptions.ContainsKey(iLCID))
							{
								appliedPromo.TranslatedDescriptions.Add(iLCID, strTranslatedDescription);
							}
							else
							{
								appliedPromo.TranslatedDescriptions[iLCID] = strTranslatedDescription;
							}
						}

						// On a promotion's first row the new object is added here. On later rows
						// the object came from the list, so it is already contained and is not
						// added again.
						if (!appliedPromos.Contains(appliedPromo))
						{
							appliedPromos.Add(appliedPromo);
						}
					}
				}
				// Assigned even when the reader returned no rows, giving the line item an empty
				// list rather than null.
				oLI.AppliedCustomerPromotions = appliedPromos;
			}
		}
		#endregion
		#region Added to save applied customer promotions.
		/// <summary>
		/// Replaces the stored promotions for a line item: it deletes them all, then inserts each
		/// promotion in lineitem.AppliedCustomerPromotions followed by its translations, stamping
		/// every row with quoteLastModified. It runs on the caller's connection, does nothing when
		/// lineItemIDInt is null, and requires AppliedCustomerPromotions to be non-null.
		/// </summary>
		private void SaveLineItemAppliedCustomerPromotions(clsLineItem lineitem, SqlConnection conn,
			long? lineItemIDInt, bool newLineItem, DateTime quoteLastModified)
		{
			if (lineItemIDInt != null)
			{
				SqlCommand aCommand = null;

				aCommand = new SqlCommand("DeleteLineItemAppliedCustomerPromotions", conn);
				aCommand.CommandType = CommandType.StoredProcedure;
				aCommand.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
				aCommand.ExecuteNonQuery();

				// With an empty list, the delete alone runs, so saving an empty list clears every
				// stored promotion for the line item.
				if (lineitem.AppliedCustomerPromotions.Count > 0)
				{
					// Both commands are built once with typed, valueless parameters, and only
					// their values are reassigned per promotion, so one command object serves
					// every row.
					aCommand = new SqlCommand("SaveLineItemAppliedCustomerPromotion", conn);
					aCommand.CommandType = CommandType.StoredProcedure;
					aCommand.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
					aCommand.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
					aCommand.Parameters.Add("@PromotionID", SqlDbType.Int);
					aCommand.Parameters.Add("@Description", SqlDbType.NVarChar);
					aCommand.Parameters.Add("@StartDate", SqlDbType.SmallDateTime);
					aCommand.Parameters.Add("@EndDate", SqlDbType.SmallDateTime);
					aCommand.Parameters.Add("@Savings", SqlDbType.Money);
					aCommand.Parameters.Add("@IsTieredPromotion", SqlDbType.Bit);
					aCommand.Parameters.Add("@ExtraDataString", SqlDbType.NVarChar);
					aCommand.Parameters.Add("@ExtraDataDouble", SqlDbType.Float);
					aCommand.Parameters.Add("@TieredDiscountType", SqlDbType.Int);
					aCommand.Parameters.Add("@TieredDiscountValue", SqlDbType.Float);

					SqlCommand aCommandTranslation = new SqlCommand("SaveLineItemAppliedCustomerPromotionTranslation", conn);
					aCommandTranslation.CommandType = CommandType.StoredProcedure;
					aCommandTranslation.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
					aCommandTranslation.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
					aCommandTranslation.Parameters.Add("@PromotionID", SqlDbType.Int);
					aCommandTranslation.Parameters.Add("@LCID", SqlDbType.Int);
					aCommandTranslation.Parameters.Add("@TranslatedDescription", SqlDbType.NVarChar);

					foreach (AppliedCustomerPromotion appliedPromo in lineitem.AppliedCustomerPromotions)
					{
						aCommand.Parameters["@PromotionID"].Value = appliedPromo.PromotionID;
						aCommand.Parameters["@Description"].Value = appliedPromo.DefaultDescription;
						// Clamps each date to the smalldatetime maximum returned by the
						// MaxValueForSmallDateTime extension. An open-ended date such as
						// DateTime.MaxValue therefore becomes that maximum instead of overflowing
						// the column. Only the upper bound is clamped.
						aCommand.Parameters["@StartDate"].Value = appliedPromo.StartDate > appliedPromo.StartDate.MaxValueForSmallDateTime() ? appliedPromo.StartDate.MaxValueForSmallDateTime() : appliedPromo.StartDate;
						aCommand.Parameters["@EndDate"].Value = appliedPromo.EndDate > appliedPromo.EndDate.MaxValueForSmallDateTime() ? appliedPromo.EndDate.MaxValueForSmallDateTime() : appliedPromo.EndDate;
						aCommand.Parameters["@Savings"].Value = appliedPromo.Savings;
						aCommand.Parameters["@IsTieredPromotion"].Value = appliedPromo.IsTieredPromotion;
						aCommand.Parameters["@ExtraDataString"].Value = appliedPromo.ExtraDataString;
						aCommand.Parameters["@ExtraDataDouble"].Value = appliedPromo.ExtraDataDouble;
						// The enum is stored as its integer value, matching the Int parameter and
						// the cast used when loading.
						aCommand.Parameters["@TieredDiscountType"].Value = (int)appliedPromo.TieredDiscountType;
						aCommand.Parameters["@TieredDiscountValue"].Value = appliedPromo.TieredDiscountValue;

						aCommand.ExecuteNonQuery();

						// Translations are inserted after their promotion's row. A null or empty
						// dictionary simply skips this step.
						if (appliedPromo.TranslatedDescriptions != null && appliedPromo.TranslatedDescriptions.Count > 0)
						{
							foreach (int iLCID in appliedPromo.TranslatedDescriptions.Keys)
							{
								string strTranslatedDescription = appliedPromo.TranslatedDescriptions[iLCID];

								aCommandTranslation.Parameters["@PromotionID"].Value = appliedPromo.PromotionID;
								aCommandTranslation.Parameters["@LCID"].Value = iLCID;
								aCommandTranslation.Parameters["@TranslatedDescription"].Value = strTranslatedDescription;

								aCommandTranslation.ExecuteNonQuery();
							}
						}
					}
				}
			}
		}
		#endregion 
		#region Sales Territory Assignments
		
		/// <summary>
		/// Returns the territories for a user, reading column 0 as a required int ID and column 1
		/// as an optional name. When no rows match, the result is an empty list, never null.
		/// </summary>
		public override SalesTerritoryList GetSalesTerritoriesForUser(Guid userID, bool isManufacturer)
		{
			SalesTerritoryList salesTerritories = new SalesTerritoryList();
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("GetSalesTerritoriesForUser", conn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@UserID", userID);
					cmd.Parameters.AddWithValue("@IsManufacturer", isManufacturer);
					using (SqlDataReader dr = cmd.ExecuteReader())
					{
						while (dr.Read())
						{
							SalesTerritory st = new SalesTerritory();

							st.ID = dr.GetInt32(0);
							if (!dr.IsDBNull(1))
							{
								st.Name = dr.GetString(1);
							}
							
							salesTerritories.Add(st);
						}
					}
				}
			}
			return salesTerritories;
		}
		#endregion
		#region Status Entry
		/// <summary>
		/// Passes only oLI.LineItemID to the stored procedure, so no other in-memory field of the
		/// line item affects the update.
		/// </summary>
		private void UpdateLIManufacturingStatus(clsLineItem oLI, SqlConnection pplusConn)
		{
			using (SqlCommand StatusUpdate = new SqlCommand("UpdateLIManufacturingStatus", pplusConn))
			{
				StatusUpdate.CommandTimeout = CommandTimeOut;
				StatusUpdate.CommandType = CommandType.StoredProcedure;
				StatusUpdate.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
				StatusUpdate.ExecuteNonQuery();
			}
		}
		private void UpdateCalnoVioLineItemStatuses(clsLineItem oLI, SqlConnection connection)
		{
			using (SqlCommand cmd = new SqlCommand(@"UPDATE LineItems
                               SET ManufacturingStatus = @ManufacturingStats,
                               ProductionStatus = @ProductionStatus
                               WHERE LineItemID = @LineItemID", connection))
			{
				cmd.CommandTimeout = CommandTimeOut;
				cmd.CommandType = CommandType.Text;
				cmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
				cmd.Parameters.AddWithValue("@ManufacturingStats", oLI.ManufacturingStatus);
				cmd.Parameters.AddWithValue("@ProductionStatus", oLI.productionStatus);
				cmd.ExecuteNonQuery();
			}
		}
		#endregion
		#region Manage Security

		/// <summary>
		/// Loads the limited-action rows for one security setting on a connection it opens itself
		/// from sDataBaseLocation. Each column is cast directly, so a DBNull in any of them throws
		/// InvalidCastException.
		/// </summary>
		public override WeltaRia.WebCommon.LimitedActionsList GetAllLimitedActionInformation(string sAssociatedSecurity)
		{
			WeltaRia.WebCommon.LimitedActionsList lsList = new WeltaRia.WebCommon.LimitedActionsList(0);

			using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
			{
				pplusConn.Open();

				using (SqlCommand ACommand = new SqlCommand("GetAllLimitedActionInformation ", pplusConn))
				{
					ACommand.CommandType = CommandType.StoredProcedure;
					ACommand.Parameters.AddWithValue("@SecuritySetting", sAssociatedSecurity);

					using (SqlDataReader ADataReader = ACommand.ExecuteReader())
					{
						while (ADataReader.Read())
						{
							WeltaRia.WebCommon.LimitedActions aLimitedAction = new WeltaRia.WebCommon.LimitedActions();

							aLimitedAction.GroupName = (string)ADataReader["GroupName"];
							aLimitedAction.AssociatedSecurity = (string)ADataReader["AssociatedSecurity"];
							aLimitedAction.StatusName = (string)ADataReader["StatusName"];
							aLimitedAction.StatusLevel = (int)ADataReader["StatusLevel"];
							// Unboxes the column straight into the enum, so the column type must
							// match the enum's underlying type.
							aLimitedAction.AcceptedActions = (WeltaRia.WebCommon.LimitedActionsAcceptedActions)ADataReader["AcceptedActions"];

							lsList.Add(aLimitedAction);
						}
					}
				}
			}
			return lsList;
		}

		/// <summary>
		/// Saves every limited action, then updates the users' last-server-update marker, all
		/// inside one transaction, so either all rows and the marker commit or none do. Any
		/// exception rolls back and is rethrown. BeginTransaction requires an open connection, so
		/// this relies on GetSqlConnection returning one.
		/// </summary>
		public override void SaveAllLimitedActionInformation(WeltaRia.WebCommon.LimitedActionsList lal)
		{
			using (SqlConnection cn = GetSqlConnection())
			{
				using (SqlTransaction transaction = cn.BeginTransaction())
				{
					try
					{
						foreach (WeltaRia.WebCommon.LimitedActions la in lal)
						{
							using (SqlCommand cmd = CreateCommand(cn, "SaveAllLimitedActionInformation", CommandType.StoredProcedure))
							{

								cmd.Parameters.AddWithValue("@GroupName", la.GroupName);
								cmd.Parameters.AddWithValue("@AssociatedSecurity", la.AssociatedSecurity);
								cmd.Parameters.AddWithValue("@StatusName", la.StatusName);
								cmd.Parameters.AddWithValue("@StatusLevel", la.StatusLevel);
								cmd.Parameters.AddWithValue("@AcceptedActions", la.AcceptedActions);
								// SqlClient rejects a command that runs on a connection with a
								// pending local transaction unless the command is enlisted in it,
								// so each command is assigned the transaction here.
								cmd.Transaction = transaction;
								cmd.ExecuteNonQuery();
							}
						}
						UpdateUsersLastServerUpdate(cn, false, transaction);
						transaction.Commit();
					}
					catch
					{
						transaction.Rollback();
						throw;
					}
				}
			}
		}
		#endregion
		#region Global Settings
		/// <summary>
		/// Reads every GlobalSettings row into a collection keyed by SettingName. Rows whose name
		/// or value is null are skipped, so a setting stored with a null value is absent from the
		/// result.
		/// </summary>
		public override GlobalSettings GetGlobalSettings()
		{
			GlobalSettings gsSettings = new GlobalSettings();

			using (SqlConnection pplusConn = GetSqlConnection())
			{
				using (SqlCommand ACommand = new SqlCommand("SELECT * FROM GlobalSettings", pplusConn))
				{
					using (SqlDataReader ADataReader = ACommand.ExecuteReader())
					{
						while (ADataReader.Read())
						{
							if (ADataReader["SettingName"] != DBNull.Value)
							{
								if (ADataReader["SettingValue"] != DBNull.Value)
								{
									string strName = ADataReader["SettingName"].ToString();
									string strValue = ADataReader["SettingValue"].ToString();

									gsSettings.Add(strName, new GlobalSetting(strName, strValue));
								}
							}
						}
					}
				}
			}
			return gsSettings;
		}
		#endregion
		#region Integrated BaseCamp
        /// <summary>
        /// Removes all two-step companies for the client on the caller's connection, passing the ID
        /// to the procedure as a string.
        /// </summary>
        private void DeleteClientCompanies(Guid ClientID, SqlConnection conn)
		{
			SqlCommand cmd = new SqlCommand("dbo.DeleteClientCompanies", conn);
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.Parameters.AddWithValue("@ClientID", ClientID.ToString());
			cmd.ExecuteNonQuery();

		}
		/// <summary>
		/// Replaces all of a client's two-step companies. It deletes the existing ones, builds rows
		/// in a DataTable shaped by a schema-only query, lets the adapter push each new row through
		/// the dbo.SaveCompanies procedure, and then replaces each company's discounts on the same
		/// connection.
		/// </summary>
		public void SaveCompanies(Guid ClientID, WeltaRia.WebCommon.TwoStepCompanyDataList companies, SqlConnection conn)  
		{
			SqlDataAdapter myAdapter = null;
			DataSet ds = new DataSet();

			DeleteClientCompanies(ClientID, conn);


			// The always-false condition returns no rows but still gives Fill the table's column
			// layout for building new rows.
			myAdapter = new SqlDataAdapter("SELECT * FROM TwoStepCompany WHERE 1=0", conn);

			SqlCommandBuilder sqlCommand = new SqlCommandBuilder(myAdapter);
			myAdapter.Fill(ds, "TwoStepCompany");
			// A batch size of 0 places no limit on how many inserts the adapter groups together.
			myAdapter.UpdateBatchSize = 0;

			// Selects the string parameter type for this database. It applies to every text column
			// except CompanyEmail, which stays VarChar.
			SqlDbType varCharType = WeltaRia.DetermineI18NStatus.GetVarCharType(base.ConnectionString);

			myAdapter.InsertCommand = new SqlCommand("dbo.SaveCompanies", conn);
			myAdapter.InsertCommand.CommandType = CommandType.StoredProcedure;
			// Batched commands cannot map returned records back to rows, so none are read back.
			myAdapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
			// Each parameter's source column binds it to the DataRow column of the same name, and
			// the sizes cap the lengths sent.
			myAdapter.InsertCommand.Parameters.AddRange(new SqlParameter[]
			{
				new SqlParameter("@CompanyID", SqlDbType.UniqueIdentifier, 8, "CompanyID"),
				new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier, 8, "ClientID"),
				new SqlParameter("@CompanyName", varCharType, 100, "CompanyName"),
				new SqlParameter("@CompanyAddress1", varCharType, 100, "CompanyAddress1"),
				new SqlParameter("@CompanyAddress2", varCharType, 100, "CompanyAddress2"),
				new SqlParameter("@CompanyAddress3", varCharType, 100, "CompanyAddress3"),
				new SqlParameter("@CompanyCity", varCharType, 50, "CompanyCity"),
				new SqlParameter("@CompanyState", varCharType, 50, "CompanyState"),
				new SqlParameter("@CompanyFax", varCharType, 50, "CompanyFax"),
				new SqlParameter("@CompanyPhone", varCharType, 50, "CompanyPhone"),
				new SqlParameter("@CompanyZip", varCharType, 50, "CompanyZip"),
				new SqlParameter("@CompanyCountry", varCharType, 50, "CompanyCountry"),
				new SqlParameter("@CompanyEmail", SqlDbType.VarChar, 100, "CompanyEmail"),
				new SqlParameter("@IntegrationID", varCharType, 50, "IntegrationID"),
				new SqlParameter("@OrderAckType", SqlDbType.Int, 4, "OrderAckType"),
				new SqlParameter("@PresetMarkupAmount", SqlDbType.Money, 8, "PresetMarkupAmount"),
				new SqlParameter("@PresetMarkupPercentage", SqlDbType.Decimal, 18, "PresetMarkupPercentage"),
				new SqlParameter("@MinMarkupAmount", SqlDbType.Money, 8, "MinMarkupAmount"),
				new SqlParameter("@MinMarkupPercentage", SqlDbType.Decimal, 18, "MinMarkupPercentage"),
				new SqlParameter("@MaxMarkupAmount", SqlDbType.Money, 8, "MaxMarkupAmount"),
				new SqlParameter("@MaxMarkupPercentage", SqlDbType.Decimal, 18, "MaxMarkupPercentage"),
				new SqlParameter("@MarkupType", SqlDbType.TinyInt, 1, "MarkupType"),
				new SqlParameter("@MarkupPriceType", SqlDbType.TinyInt, 1, "MarkupPriceType"),
				new SqlParameter("@IntegrationID2", varCharType, 50, "IntegrationID2"),
				new SqlParameter("@TwoStepMarkupAmt", SqlDbType.Money, 8, "TwoStepMarkupAmt"),
				new SqlParameter("@TwoStepMarkupPct", SqlDbType.Decimal, 9, "TwoStepMarkupPct")
			});

			// Add new rows to the company table
			foreach (WeltaRia.WebCommon.TwoStepCompanyData company in companies)
			{

				// Optional text fields are set only when non-empty. Otherwise the column stays at
				// the new row's default, which for a layout filled from a query is DBNull.
				DataRow myRow = ds.Tables[0].NewRow();

				myRow["CompanyID"] = company.CompanyID;
				myRow["ClientID"] = ClientID;
				myRow["CompanyName"] = company.CompanyName;

				if (company.CompanyAddress1 != null && company.CompanyAddress1.Length > 0)
				{
					myRow["CompanyAddress1"] = company.CompanyAddress1;
				}

				if (company.CompanyAddress2 != null && company.CompanyAddress2.Length > 0)
				{
					myRow["CompanyAddress2"] = company.CompanyAddress2;
				}

				if (company.CompanyAddress3 != null && company.CompanyAddress3.Length > 0)
				{
					myRow["CompanyAddress3"] = company.CompanyAddress3;
				}

				if (company.CompanyCity != null && company.CompanyCity.Length > 0)
				{
					myRow["CompanyCity"] = company.CompanyCity;
				}

				if (company.CompanyState != null && company.CompanyState.Length > 0)
				{
					myRow["CompanyState"] = company.CompanyState;
				}

				if (company.CompanyFax != null && company.CompanyFax.Length > 0)
				{
					myRow["CompanyFax"] = company.CompanyFax;
				}

				if (company.CompanyPhone != null && company.CompanyPhone.Length > 0)
				{
					myRow["CompanyPhone"] = company.CompanyPhone;
				}

				if (company.CompanyZip != null && company.CompanyZip.Length > 0)
				{
					myRow["CompanyZip"] = company.CompanyZip;
				}

				if (company.CompanyCountry != null && company.CompanyCountry.Length > 0)
				{
					myRow["CompanyCountry"] = company.CompanyCountry;
				}

				if (company.CompanyEmail != null && company.CompanyEmail.Length > 0)
				{
					myRow["CompanyEmail"] = company.CompanyEmail;
				}

				// Unlike the fields above, the integration IDs set DBNull explicitly in the else
				// branch, with the same stored result.
				if (company.CompanyIntegrationID != null && company.CompanyIntegrationID.Length > 0)
				{
					myRow["IntegrationID"] = company.CompanyIntegrationID;
				}
				else
				{
					myRow["IntegrationID"] = DBNull.Value;
				}
				if (company.CompanyIntegrationID2 != null && company.CompanyIntegrationID2.Length > 0)
				{
					myRow["IntegrationID2"] = company.CompanyIntegrationID2;
				}
				else
				{
					myRow["IntegrationID2"] = DBNull.Value;
				}

				// A negative OrderAckType is stored as null: -1 becomes DBNull, while 0 is stored
				// as 0.
				if (company.OrderAckType >= 0)
				{
					myRow["OrderAckType"] = company.OrderAckType;
				}
				else
				{
					myRow["OrderAckType"] = DBNull.Value;
				}

				myRow["PresetMarkupAmount"] = company.PresetMarkupAmount;
				myRow["PresetMarkupPercentage"] = company.PresetMarkupPercentage;
				myRow["MaxMarkupAmount"] = company.MaxMarkupAmount;
				myRow["MaxMarkupPercentage"] = company.MaxMarkupPercentage;
				myRow["MinMarkupAmount"] = company.MinMarkupAmount;
				myRow["MinMarkupPercentage"] = company.MinMarkupPercentage;
				myRow["MarkupType"] = company.MarkupType;
				myRow["MarkupPriceType"] = company.MarkupPriceType;
				// A null or zero two-step markup is left as DBNull, so on reload zero and unset
				// cannot be told apart.
				if (company.TwoStepMarkupAmt != null && company.TwoStepMarkupAmt != 0)
				{
					myRow["TwoStepMarkupAmt"] = company.TwoStepMarkupAmt;
				};
				if (company.TwoStepMarkupPct != null && company.TwoStepMarkupPct != 0)
				{
					myRow["TwoStepMarkupPct"] = company.TwoStepMarkupPct;
				};

				ds.Tables[0].Rows.Add(myRow);

			}

            // Sends every Added row through InsertCommand. The command builder is not consulted
            // for inserts because InsertCommand was set explicitly.
            myAdapter.Update(ds, "TwoStepCompany");

			// Runs after the company rows are inserted and reuses the caller's connection.
			SaveTwoStepCompanyDiscounts(companies, conn);
        }


        /// <summary>
        /// For each company, deletes its stored discounts and then inserts the current ones, so
        /// company.Discounts must be non-null. A null connection falls back to one from
        /// GetSqlConnection.
        /// </summary>
        private void SaveTwoStepCompanyDiscounts(WeltaRia.WebCommon.TwoStepCompanyDataList companies, SqlConnection conn)
		{
			conn = (conn == null) ? GetSqlConnection() : conn;

			foreach (WeltaRia.WebCommon.TwoStepCompanyData company in companies)
			{
				//delete existing discounts
				using (SqlCommand cmd = new SqlCommand("dbo.DeleteTwoStepCompanyDiscounts", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@TwoStepCompanyID", company.CompanyID);
					cmd.ExecuteNonQuery();
				}

				//insert new discounts
				foreach (WeltaRia.WebCommon.TwoStepCompanyDiscount discount in company.Discounts)
				{
					using (SqlCommand cmd = new SqlCommand("dbo.AddTwoStepCompanyDiscount", conn))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.Parameters.AddWithValue("@TwoStepCompanyID", company.CompanyID);
						cmd.Parameters.AddWithValue("@DiscountID", discount.DiscountID);
						cmd.Parameters.AddWithValue("@DiscountPercentage", discount.DiscountPercentage);
						cmd.ExecuteNonQuery();
					}
				}
			}
		}
		#endregion

		#region Fulfillment Type Warranty
		/// <summary>
		/// Returns -1 and false when the procedure yields no row or null columns. Only the first
		/// row is read, with column 0 as the fulfillment type and column 1 as the eligibility flag.
		/// </summary>
		public override void GetClientInstallWarrantyInfo(Guid clientID, out int fulfillmentType, out bool isEligibleForWarranty)
		{
			fulfillmentType = -1;
			isEligibleForWarranty = false;

			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("GetClientInstallWarrantyInfo", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@ClientID", clientID);
					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							if (!reader.IsDBNull(0))
							{
								fulfillmentType = reader.GetInt32(0);
							}
							if (!reader.IsDBNull(1))
							{
								isEligibleForWarranty = reader.GetBoolean(1);
							}
						}
					}
				}
			}
		}
		#endregion

		#region Reorder Line Items
		/// <summary>
		/// Returns null when no details row exists. Otherwise it reads columns 0 to 8 by position.
		/// Columns 2, 4, 6 and 7 are optional, while 0, 1, 3, 5 and 8 must be non-null or the Get
		/// call throws.
		/// </summary>
		private LineItemMasterReorderDetails LineItemMasterReorderDetailsLoad(Guid lineItemMasterID, SqlConnection conn)
		{
			LineItemMasterReorderDetails reorderDetails = null;
			using (SqlCommand cmd = new SqlCommand("LineItemMasterReorderDetailsLoad", conn))
			{
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
				using (SqlDataReader reader = cmd.ExecuteReader())
				{
					if (reader.Read())
					{
						reorderDetails = new LineItemMasterReorderDetails();
						reorderDetails.ReorderDetailsID = reader.GetInt32(0);
						reorderDetails.PreviousOrderNumber = reader.GetString(1);
						if (!reader.IsDBNull(2))
						{
							reorderDetails.SerialNumber = reader.GetString(2);
						}
						reorderDetails.DefectDescription = reader.GetString(3);
						if (!reader.IsDBNull(4))
						{
							reorderDetails.AdditionalComments = reader.GetString(4);
						}
						reorderDetails.ContactPerson = reader.GetString(5);
						if (!reader.IsDBNull(6))
						{
							reorderDetails.OfficePhone = reader.GetString(6);
						}
						if (!reader.IsDBNull(7))
						{
							reorderDetails.CellPhone = reader.GetString(7);
						}
						reorderDetails.Email = reader.GetString(8);
					}
				}
			}
			// The reorder lines are loaded only after the reader is disposed, because a connection
			// without multiple active result sets allows just one open reader at a time.
			if (reorderDetails != null)
			{
				reorderDetails.ReorderLines = LineItemMasterReorderLinesLoad(reorderDetails.ReorderDetailsID, conn);
			}
			return reorderDetails;
		}
		/// <summary>
		/// Saves the details on a connection of its own. ExecuteScalar returns the details ID,
		/// which is used to save the reorder lines on the same connection. Optional strings that
		/// are null or empty are omitted as parameters, so the procedure must declare defaults for
		/// them.
		/// </summary>
		private void LineItemMasterReorderDetailsSave(LineItemMasterReorderDetails reorderDetails, Guid lineItemMasterID)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				using (SqlCommand cmd = new SqlCommand("LineItemMasterReorderDetailsSave", conn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
					cmd.Parameters.AddWithValue("@PreviousOrderNumber", reorderDetails.PreviousOrderNumber);
					cmd.Parameters.AddWithValue("@DefectDescription", reorderDetails.DefectDescription);
					cmd.Parameters.AddWithValue("@ContactPerson", reorderDetails.ContactPerson);
					cmd.Parameters.AddWithValue("@Email", reorderDetails.Email);
					if (!string.IsNullOrEmpty(reorderDetails.SerialNumber))
					{
						cmd.Parameters.AddWithValue("@SerialNumber", reorderDetails.SerialNumber);
					}
					if (!string.IsNullOrEmpty(reorderDetails.AdditionalComments))
					{
						cmd.Parameters.AddWithValue("@AdditionalComments", reorderDetails.AdditionalComments);
					}
					if (!string.IsNullOrEmpty(reorderDetails.OfficePhone))
					{
						cmd.Parameters.AddWithValue("@OfficePhone", reorderDetails.OfficePhone);
					}
					if (!string.IsNullOrEmpty(reorderDetails.CellPhone))
					{
						cmd.Parameters.AddWithValue("@CellPhone", reorderDetails.CellPhone);
					}
					object result = cmd.ExecuteScalar();
					// When no ID comes back, the reorder lines are not saved.
					if (result != null && result != DBNull.Value)
					{
						int reorderDetailsID = Convert.ToInt32(result);
						LineItemMasterReorderLinesSave(reorderDetailsID, reorderDetails.ReorderLines, conn);
					}
				}
			}
		}
		#endregion 
	}
}
