using System;
using SeparationMode = TormeVex.SeparationMode;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Newtonsoft.Json;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// Summary description for RemoteDataAccessSQL.
	/// </summary>
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		#region public

		// Saves client Ship Address to FENMERO
		public override void SaveClientShipping(WeltaRia.WebCommon.ClientShipData updateClients)
		{
            SqlDataAdapter sqlDataAdapter;
            DataSet dataSet;
            DataRow dr;
            bool rowExists = false;

			using (SqlConnection pplusConn = GetSqlConnection())
			{
				try
				{
                    // AddWithKey below loads the primary key into the schema, which
                    // SqlCommandBuilder needs to generate the UPDATE command for an existing row.
                    sqlDataAdapter = new SqlDataAdapter(new SqlCommand("Select * from ClientsShipAddresses where ID = '" + updateClients.ID.ToString() + "'", pplusConn) { CommandTimeout = CommandTimeOut, CommandType = CommandType.Text });
					dataSet = new DataSet();

					// Create the insert and update records
					SqlCommandBuilder scb = new SqlCommandBuilder(sqlDataAdapter);

					// we need to figure out what the missing data schema is, are we going to add it or just ignore it
					sqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

					//fill the dataset
					sqlDataAdapter.Fill(dataSet, "ClientsShipAddresses");

					// Zero rows means the address is new: a fresh row is made with the caller's ID
					// and only added to the table after all columns are set.
					if(dataSet.Tables[0].Rows.Count > 0)
					{
						// Get the first row, this will be the only row
						dr = dataSet.Tables[0].Rows[0];
						rowExists = true;
					}
					else
					{
						dr = dataSet.Tables[0].NewRow();
						dr["ID"] = updateClients.ID;
						rowExists = false;

					}

					dr["ClientID"] = updateClients.ClientID;

					// Text fields follow one rule: null or empty becomes NULL in the row, anything
					// else is stored as given, so an existing value is cleared when the caller
					// sends it empty.
					if(updateClients.Name != null && updateClients.Name.Length > 0)
					{
						dr["Name"] = updateClients.Name;
					}
					else
						dr["Name"] = DBNull.Value;

					if(updateClients.County != null && updateClients.County.Length > 0)
					{
						dr["County"] = updateClients.County;
					}
					else
						dr["County"] = DBNull.Value;
					

					if(updateClients.Address1 != null && updateClients.Address1.Length > 0)
					{
						dr["Address1"] = updateClients.Address1;
					}
					else
						dr["Address1"] = DBNull.Value;
					

					if(updateClients.Address2 != null && updateClients.Address2.Length > 0)
					{
						dr["Address2"] = updateClients.Address2;
					}
					else
						dr["Address2"] = DBNull.Value;
					

					if(updateClients.Address3 != null && updateClients.Address3.Length > 0)
					{
						dr["Address3"] = updateClients.Address3;
					}
					else
						dr["Address3"] = DBNull.Value;
					

					if(updateClients.City != null && updateClients.City.Length > 0)
					{
						dr["City"] = updateClients.City;
					}
					else
						dr["City"] = DBNull.Value;
					
					if(updateClients.State != null && updateClients.State.Length > 0)
					{
						dr["State"] = updateClients.State;
					}
					else
						dr["State"] = DBNull.Value;

					if(updateClients.Zip != null && updateClients.Zip.Length > 0)
					{
						dr["Zip"] = updateClients.Zip;
					}
					else
						dr["Zip"] = DBNull.Value;
					

					if(updateClients.Country != null && updateClients.Country.Length > 0)
					{
						dr["Country"] = updateClients.Country;
					}
					else
						dr["Country"] = DBNull.Value;
				
					
					if(updateClients.Phone != null && updateClients.Phone.Length > 0)
					{
						dr["Phone"] = updateClients.Phone;
					}
					else
						dr["Phone"] = DBNull.Value;
					
					if(updateClients.MobilePhone != null && updateClients.MobilePhone.Length > 0)
					{
						dr["MobilePhone"] = updateClients.MobilePhone;
					}
					else
						dr["MobilePhone"] = DBNull.Value;
					
					if(updateClients.Fax != null && updateClients.Fax.Length > 0)
					{
						dr["Fax"] = updateClients.Fax;
					}
					else
						dr["Fax"] = DBNull.Value;
					
					if(updateClients.IntegrationID != null && updateClients.IntegrationID.Length > 0)
					{
						dr["IntegrationID"] = updateClients.IntegrationID;
					}
					else
						dr["IntegrationID"] = DBNull.Value;
					
					// Tax1 and Tax2 use -1.0 as the "not set" marker; any other value, including
					// 0.0, is stored as given, and -1.0 becomes NULL.
					if(updateClients.Tax1 != -1.0)
					{
						dr["Tax1"] = updateClients.Tax1;
					}
					else
						dr["Tax1"] = DBNull.Value;
				
					if(updateClients.Tax2 != -1.0)
					{
						dr["Tax2"] = updateClients.Tax2;
					}
					else
						dr["Tax2"] = DBNull.Value;
					
					if(updateClients.ExtraData != null && updateClients.ExtraData.Length > 0)
					{
						dr["ExtraData"] = updateClients.ExtraData;
					}
					else
						dr["ExtraData"] = DBNull.Value;
					
					if(updateClients.Comment != null && updateClients.Comment.Length > 0)
					{
						dr["Comment"] = updateClients.Comment;
					}
					else
						dr["Comment"] = DBNull.Value;

					if(updateClients.ShipZone != null && updateClients.ShipZone.Length > 0)
					{
						dr["ShipZone"] = updateClients.ShipZone;
					}
					else
						dr["ShipZone"] = DBNull.Value;

					dr["ShipLeadTime"] = updateClients.ShipLeadTime;

					// RouteCode and DropNumber are checked after Trim, so a value of only spaces
					// becomes NULL, but a non-blank value is stored untrimmed.
					if(updateClients.RouteCode != null && updateClients.RouteCode.Trim().Length > 0)
					{
						dr["RouteCode"]	= updateClients.RouteCode;
					}
					else
						dr["RouteCode"] = DBNull.Value;

					if(updateClients.DropNumber != null && updateClients.DropNumber.Trim().Length > 0)
					{
						dr["DropNumber"] = updateClients.DropNumber;
					}
					else
						dr["DropNumber"] = DBNull.Value;

					if(updateClients.ShippingBranchID != Guid.Empty)
					{
						dr["ShippingBranchID"] = updateClients.ShippingBranchID;
					}
					else
						dr["ShippingBranchID"] = DBNull.Value;
					
					if(updateClients.ShippingMethodID != Guid.Empty)
					{
						dr["DefaultShippingMethodID"] = updateClients.ShippingMethodID;
					}
					else
						dr["DefaultShippingMethodID"] = DBNull.Value;
					
					if(updateClients.ClientTaxCodeID > 0)
					{
						dr["ClientTaxCodeID"] = updateClients.ClientTaxCodeID;
					}
					else
						dr["ClientTaxCodeID"] = DBNull.Value;

					// A price adjustment factor of zero is stored as NULL, which its readers take
					// as zero.
					if(updateClients.PriceAdjustmentFactor != 0)
					{
						dr["PriceAdjustmentPct"] = updateClients.PriceAdjustmentFactor;
					}
					else
						dr["PriceAdjustmentPct"] = DBNull.Value;

					dr["TwoStep"] = updateClients.TwoStep;

					if (!String.IsNullOrEmpty(updateClients.Email))
					{
						dr["Email"] = updateClients.Email;
					}
					else
						dr["Email"] = DBNull.Value;

					// The loop runs i = 1..4, so ExtraFields must hold at least four entries;
					// field ExtraFieldN takes ExtraFields[N-1], e.g. ExtraFields[0] goes to
					// ExtraField1. Empty or null entries become NULL.
					for (int i = 1; i < 5; i++)
					{
						if (!String.IsNullOrEmpty(updateClients.ExtraFields[i - 1]))
						{
							dr["ExtraField" + i] = updateClients.ExtraFields[i - 1];
						}
						else
							dr["ExtraField" + i] = DBNull.Value;
					}
					// A new row must be added to the table before Update, or the adapter sends no
					// INSERT; an existing row is already tracked as modified.
					if (!rowExists)
					{
						dataSet.Tables[0].Rows.Add(dr);
					}

					// Update the database with the new or changed row
					sqlDataAdapter.Update(dataSet, "ClientsShipAddresses");
					
					// Contacts are saved on the same open connection, after the address row is
					// written, with bForClient false so they are stored against the ship address
					// ID.
					this.SaveClientContacts(updateClients.ID, updateClients.ClientContacts,pplusConn,false);
				}
				finally
				{
				}
			}

			// The ERP send happens after the connection is disposed, so it only runs once the
			// address and contacts were saved without an exception.
			if (AppConfig.DataSyncConfiguration.SyncClientDataToERP)
				SendClientShipAddressUpdate(updateClients);
		}


		/// <summary>
		/// Updating the Quote Dirty Bit is not supported by this data access
		/// </summary>
		/// <param name="QuoteID"></param>
		/// <param name="DirtyBit"></param>
		public override void UpdateQuoteDirtyBit(Guid QuoteID, TormeVex.Quotation.LocalQuoteDirtyBit DirtyBit)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Saves Discount percents for Remote Data Access
		/// </summary>
		/// <param name="ClientID"></param>
		/// <param name="DiscountID"></param>
		/// <param name="PresetID"></param>
		/// <param name="Discount"></param>
		/// <param name="NewDiscountID"></param>
		public override void SaveClientDiscount(Guid ClientID, Guid DiscountID, Guid PresetID, float Discount, Guid NewDiscountID)
		{
			DataSet dataSet;
			DataRow dr;
			bool rowExists = false;

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				// Sometimes discounts change, so there was already a discount declared, but it's changing
				if (DiscountID != NewDiscountID)
				{
					using (SqlCommand command = new SqlCommand("DELETE FROM ClientDiscountEffectiveDates WHERE ClientID=@ClientID AND DiscountID=@DiscountID", pplusConn))
					{
						command.CommandType = CommandType.Text;
						command.Parameters.AddWithValue("@ClientID", ClientID);
						command.Parameters.AddWithValue("@DiscountID", DiscountID);
						command.ExecuteNonQuery();
					}
				}

				// The lookup uses the old DiscountID, so a changed discount updates the existing
				// row in place and moves it to NewDiscountID instead of adding a second row.
				using (SqlCommand dbCommand = new SqlCommand("SELECT * FROM Discounts2Clients WHERE ClientID = @ClientID AND DiscountID = @DiscountID", pplusConn))
				{
					dbCommand.CommandTimeout = CommandTimeOut;
					dbCommand.CommandType = CommandType.Text;
					dbCommand.Parameters.AddWithValue("@ClientID", ClientID);
					dbCommand.Parameters.AddWithValue("@DiscountID", DiscountID);

					SqlDataAdapter sqlDataAdapter = new SqlDataAdapter(dbCommand);
					dataSet = new DataSet();

					// Create the insert and update records
					SqlCommandBuilder scb = new SqlCommandBuilder(sqlDataAdapter);

					// we need to figure out what the missing data schema is, are we going to add it or just ignore it
					sqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

					//fill the dataset
					sqlDataAdapter.Fill(dataSet, "Discounts2Clients");

					if(dataSet.Tables[0].Rows.Count > 0)
					{
						// Get the first row, this will be the only row
						dr = dataSet.Tables[0].Rows[0];
						rowExists = true;
					}
					else
					{
						dr = dataSet.Tables[0].NewRow();
					}

					// The row is overwritten with NewDiscountID; when DiscountID equals
					// NewDiscountID this is a plain update of the percent and preset.
					dr["ClientID"] = ClientID;
					dr["DiscountID"] = NewDiscountID;
					dr["DiscountPercent"] = Discount;

					// An empty PresetID means no preset and is stored as NULL; the ERP message
					// below sends it as an empty string.
					if(PresetID != Guid.Empty)
					{
						dr["PresetDiscountID"] = PresetID;
					}
					else
						dr["PresetDiscountID"] = DBNull.Value;

					if (!rowExists)
					{
						dataSet.Tables[0].Rows.Add(dr);
					}
              
					// Update the database with the new or changed row
					sqlDataAdapter.Update(dataSet, "Discounts2Clients");	

					pplusConn.Close();
				}
			}

			if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
			{
				string presetID = PresetID != Guid.Empty ? PresetID.ToString() : "";
				// The ERP payload prefers the old DiscountID and falls back to NewDiscountID only
				// when the old one is empty, e.g. a brand new discount passed with DiscountID =
				// Guid.Empty.
				string discountID = DiscountID != Guid.Empty ? DiscountID.ToString() : NewDiscountID.ToString();   // Sometimes DiscountID comes in empty but NewDiscountID is populated in remote sql cache.

				string serializedData = JsonConvert.SerializeObject(new
				{
					ClientID = ClientID,
					DiscountID = discountID,
					CreatedBy = "",
					CreateSource = "",
					LastUpdatedBy = "",
					LastUpdateSource = "",
					PresetDiscountID = presetID,
					LastUpdated = "",
					CreateDate = DateTime.Now,
					ModifiedBy = "",
					ModifiedSource = "",
					Discount = Discount

				}, new JsonSerializerSettings() { Formatting = Formatting.Indented });

				// The client discount message is keyed by ClientID, while the ship address variant
				// below is keyed by the discount ID.
				SendUpdateMessage(CommonLibrary.SeparationMode.ApiMessageKeyType.Discount2Client, ClientID.ToString(), "fenmero/v1/discount2client", serializedData, "POST");
			}

		}

		/// <summary>
		/// Saves Discount percents for Remote Data Access
		/// </summary>
		/// <param name="ShipID"></param>
		/// <param name="DiscountID"></param>
		/// <param name="PresetID"></param>
		/// <param name="Discount"></param>
		/// <param name="NewDiscountID"></param>
		public override void SaveClientShipAddrDiscount(Guid ShipID, Guid DiscountID, Guid PresetID, float Discount, Guid NewDiscountID)
		{
			DataSet dataSet;
			DataRow dr;
			bool rowExists = false;

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open();

				// Sometimes discounts change, so there was already a discount declared, but it's changing
				if (DiscountID != NewDiscountID)
				{
					using (SqlCommand command = new SqlCommand("DELETE FROM ClientShipAddrDiscountEffectiveDates WHERE ClientShipAddrID=@ShipID AND DiscountID=@DiscountID", pplusConn))
					{
						command.CommandType = CommandType.Text;
						command.Parameters.AddWithValue("@ShipID", ShipID);
						command.Parameters.AddWithValue("@DiscountID", DiscountID);
						command.ExecuteNonQuery();
					}
				}

				// The row is found with the old DiscountID; if none exists a new row is inserted
				// carrying NewDiscountID.
				using(SqlCommand dbCommand = 
							new SqlCommand("SELECT * FROM Discounts2ClientsShipAddresses WHERE ClientShipAddressID=@ShipID AND DiscountID=@DiscountID", pplusConn))
				{
					dbCommand.CommandTimeout = CommandTimeOut;
					dbCommand.CommandType = CommandType.Text;
					dbCommand.Parameters.AddWithValue("@ShipID", ShipID);
					dbCommand.Parameters.AddWithValue("@DiscountID", DiscountID);

					SqlDataAdapter sqlDataAdapter = new SqlDataAdapter(dbCommand);
					dataSet = new DataSet();

					// Create the insert and update records
					SqlCommandBuilder scb = new SqlCommandBuilder(sqlDataAdapter);

					// we need to figure out what the missing data schema is, are we going to add it or just ignore it
					sqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

					//fill the dataset
					sqlDataAdapter.Fill(dataSet, "Discounts2ClientsShipAddresses");

					if(dataSet.Tables[0].Rows.Count > 0)
					{
						// Get the first row, this will be the only row
						dr = dataSet.Tables[0].Rows[0];
						rowExists = true;
					}
					else
					{
						dr = dataSet.Tables[0].NewRow();
					}


					dr["ClientShipAddressID"] = ShipID;
					dr["DiscountID"] = NewDiscountID;
					dr["DiscountPercent"] = Discount;

					if(PresetID != Guid.Empty)
					{
						dr["PresetDiscountID"] = PresetID;
					}
					else
						dr["PresetDiscountID"] = DBNull.Value;

					if (!rowExists)
					{
						dataSet.Tables[0].Rows.Add(dr);
					}

					// Update the database with the new or changed row
					sqlDataAdapter.Update(dataSet, "Discounts2ClientsShipAddresses");

					pplusConn.Close();
				}
			}

			if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
			{
				string presetID = PresetID != Guid.Empty ? PresetID.ToString() : "";
				// The old DiscountID is sent when present, otherwise NewDiscountID, and the same
				// string is used as the message key.
				string discountID = DiscountID != Guid.Empty ? DiscountID.ToString() : NewDiscountID.ToString();   // Sometimes DiscountID comes in empty but NewDiscountID is populated in remote sql cache.

				string serializedData = JsonConvert.SerializeObject(new
				{
					ClientShipAddressID = ShipID,
					DiscountID = discountID,
					DiscountPercent = Discount,
					PresetDiscountID = presetID,
					CreateDate = DateTime.Now,
					CreatedBy = "",
					CreateSource = "",
					LastUpdated = "",
					LastUpdatedBy = "",
					LastUpdateSource = ""

				}, new JsonSerializerSettings() { Formatting = Formatting.Indented });

		   	   SendUpdateMessage(CommonLibrary.SeparationMode.ApiMessageKeyType.Discounts2ClientsShipAddresses, discountID.ToString(), "fenmero/v1/discount2clientsshipaddress", serializedData, "POST");

			}

		}

		#endregion

		/// <summary>
		/// Some data synchronization scenarios wants to save the client contact also for client and for projects.
		/// </summary>
		/// <param name="gClientID"></param>
		/// <param name="alClientContacts"></param>
		/// <param name="pplusConn"></param>
		public void SaveClientContacts(Guid gClientID, WeltaRia.WebCommon.ClientContactList alClientContacts, SqlConnection pplusConn, bool bForClient)
		{
			SqlCommand cmd;
			WeltaRia.WebCommon.ClientContactList alDeletedClientContacts = new WeltaRia.WebCommon.ClientContactList();
			// Any stored contact whose ClientContactID is not in the incoming list is treated as
			// removed and collected for deletion.
			foreach (WeltaRia.WebCommon.ClientContact contact in this.GetClientContacts(gClientID,bForClient))
			{
				if (alClientContacts[contact.ClientContactID] == null)
					alDeletedClientContacts.Add(contact);
			}
			// Temp fix via FENMERO-3863. Right now we are just reusing the stored procedure UpdateClientContact
			// in SP, it expects varchar as input and when we introduce Nvarchar pass the parameters from here it failed.
			// Due to this CA and PTS test business customer export can't be completed. For FENMERO will be using current part number import into ERP.
            System.Data.SqlDbType varCharType = WeltaRia.DetermineI18NStatus.GetVarCharType(this.ConnectionString);

			// One command is built once and reused for every contact; only the parameter values
			// change between executions.
			cmd = new SqlCommand("UpdateClientContact", pplusConn);
			cmd.CommandTimeout = CommandTimeOut;
			cmd.CommandType = CommandType.StoredProcedure;
			cmd.Parameters.Add("@ID", SqlDbType.Int);
			cmd.Parameters.Add("@Name", varCharType);
			cmd.Parameters.Add("@Role", varCharType);
			cmd.Parameters.Add("@Fax", varCharType);
			cmd.Parameters.Add("@Phone", varCharType);
			cmd.Parameters.Add("@MobilePhone", varCharType);
			// Email is always sent as VarChar, while the other text parameters take the type
			// chosen for the database by GetVarCharType.
			cmd.Parameters.Add("@Email", SqlDbType.VarChar);
			cmd.Parameters.Add("@SendAck", SqlDbType.Bit);
			cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
			cmd.Parameters.Add("@Delete", SqlDbType.Bit);
			cmd.Parameters.Add("@ForClient", SqlDbType.Bit);
			cmd.Parameters["@ForClient"].Value = bForClient;

			// Deletions run before updates, and both go through the same procedure, told apart
			// only by the @Delete flag.
			foreach (WeltaRia.WebCommon.ClientContact contact in alDeletedClientContacts)
			{
				cmd.Parameters["@ID"].Value = contact.ClientContactID;
				cmd.Parameters["@Name"].Value = contact.Name;
				cmd.Parameters["@Role"].Value = contact.Role;
				cmd.Parameters["@Fax"].Value = contact.Fax;
				cmd.Parameters["@Phone"].Value = contact.Phone;
				cmd.Parameters["@MobilePhone"].Value = contact.MobilePhone;
				cmd.Parameters["@Email"].Value = contact.Email;
				cmd.Parameters["@SendAck"].Value = contact.SendOrderAckToThisFax;
				cmd.Parameters["@ClientID"].Value = gClientID;
				cmd.Parameters["@Delete"].Value = true;
				cmd.ExecuteNonQuery();
			}
			foreach (WeltaRia.WebCommon.ClientContact contact in alClientContacts)
			{
				cmd.Parameters["@ID"].Value = contact.ClientContactID;
				cmd.Parameters["@Name"].Value = contact.Name;
				cmd.Parameters["@Role"].Value = contact.Role;
				cmd.Parameters["@Fax"].Value = contact.Fax;
				cmd.Parameters["@Phone"].Value = contact.Phone;
				cmd.Parameters["@MobilePhone"].Value = contact.MobilePhone;
				cmd.Parameters["@Email"].Value = contact.Email;
				cmd.Parameters["@SendAck"].Value = contact.SendOrderAckToThisFax;
				cmd.Parameters["@ClientID"].Value = gClientID;
				cmd.Parameters["@Delete"].Value = false;
				cmd.ExecuteNonQuery();
			}

			if (this.AppConfig != null)
			{
				if (this.AppConfig.DataSyncConfiguration.SyncClientDataToERP)
				{
					SendClientContactsDelete(alDeletedClientContacts, bForClient, gClientID);


					//load to ensure contacts are repopulated with the correct keys to transmit changes
					alClientContacts = GetClientContacts(gClientID, bForClient);

					SendClientContactsUpdate(alClientContacts, bForClient, gClientID);
				}
			}

		}

		#region Code from RemoteDataAccessSOAP
		/// <summary>
		/// Get Security Xml
		/// </summary>
		/// <returns>String</returns>
		public override string GetUserSecurity()
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				return GetUserSecurity(conn, gUserID);
			}
		}


		/// <summary>
		/// Get Security Xml for given user
		/// </summary>
		/// <param name="conn"></param>
		/// <param name="userID"></param>
		/// <returns>String</returns>
		private string GetUserSecurity(SqlConnection conn, Guid userID)
		{
            string sSecurityXml;
            string sDoNotUseConfiguratorSecurityXml;
			// Only the merged user security is requested; the configurator output is left null and
			// ignored.
			LoadAndMergeSecurityXml(conn, userID, null, true, false, out sSecurityXml, out sDoNotUseConfiguratorSecurityXml);
			return sSecurityXml;
		}


		/// <summary>
		/// Get the Version ID of a PK product version
		/// </summary>
		/// <param name="PKVersion">PK Number of product</param>
		/// <param name="ConfiguratorID">Guid of the configurator for which to look up version</param>
		/// <returns></returns>
		public override Guid GetPKVersionID(int PKVersion,Guid ConfiguratorID)
		{
			// Guid.Empty is returned when no version matches the configurator and PK number.
			Guid gReturn = Guid.Empty;
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open(); 
				using (SqlCommand cmd = new SqlCommand("Select VersionID from versions WITH (NOLOCK) where ConfiguratorID = '" + ConfiguratorID.ToString() + "' and PKVersion = " + PKVersion.ToString(),pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.CommandTimeout = CommandTimeOut;
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						if (rdr.Read())
						{
							gReturn = rdr.GetGuid(0);
						}  
						rdr.Close();
						pplusConn.Close();
					}
				}
			}
			return gReturn;
		}

		/// <summary>
		/// Check to see if the version ID is valid
		/// </summary>
		/// <param name="VersionID"></param>
		/// <returns>bool</returns>
		public override bool CheckForPKVersion(Guid VersionID)
		{
			lock(m_oLockObject)
			{
				// Setup the connection and command we will use to determine
				// if the current listing revision is the most recent revision
				if (VersionID == Guid.Empty)
					return true;

				bool bValid = false;
				using (SqlConnection pplusConn = new System.Data.SqlClient.SqlConnection())
				{
					// Do all of the things necessary to create data access object
					pplusConn.ConnectionString = this.sDataBaseLocation;
					pplusConn.Open(); 
					using (SqlCommand cmd = new SqlCommand("Select VersionID from versions where versionid = '" + VersionID.ToString() + "'",pplusConn))
					{
						cmd.CommandType = CommandType.Text;
						cmd.CommandTimeout = CommandTimeOut;
						// Execute command and get a data reader
						using (SqlDataReader rdr = cmd.ExecuteReader())
						{
							// Any matching row marks the version as valid; more than one row gives
							// the same result.
							while (rdr.Read())
							{
								bValid = true;
							}  // while reader.read()

							// Do the necessary stuff to close the connections and readers
							rdr.Close();
							pplusConn.Close();
						}
					}
				}
				return bValid;
			}
		}

		/// <summary>
		/// Get the Version number of a PK product version
		/// </summary>
		/// <param name="VersionID">Version ID of product</param>
		/// <returns></returns>
		public override int GetPKVersionNumber(Guid VersionID)
		{
			// -1 is returned when the version ID is not found.
			int iReturn = -1;
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = this.sDataBaseLocation;
				pplusConn.Open(); 
				using (SqlCommand cmd = new SqlCommand("Select PKVersion from versions WITH (NOLOCK) where versionid = '" + VersionID.ToString() + "'",pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.CommandTimeout = CommandTimeOut;
					using (SqlDataReader rdr = cmd.ExecuteReader())
					{
						if (rdr.Read())
						{
							iReturn = rdr.GetInt32(0);
						}  
						rdr.Close();
						pplusConn.Close();
					}
				}
			}
			return iReturn;
		}

		/// <summary>
		/// Get User's security for given client
		/// </summary>
		/// <param name="clientID"></param>
		/// <returns>String</returns>
		public override string GetUserClientSecurity(Guid clientID)
		{
			using (SqlConnection conn = GetSqlConnection())
			{
				return GetUserClientSecurity(conn, gUserID, clientID);
			}
		}


		/// <summary>
		/// Get User's security for given client
		/// </summary>
		/// <param name="conn"></param>
		/// <param name="userID"></param>
		/// <param name="clientID"></param>
		/// <returns>String</returns>
		private string GetUserClientSecurity(SqlConnection conn, Guid userID, Guid clientID)
		{
		    string sSecurity;
			string sConfiguratorSecurityXml;
            // Only the configurator security is requested here; user-only security is not merged.
            LoadAndMergeSecurityXml(conn, userID, clientID, false, true, out sSecurity, out sConfiguratorSecurityXml);
			return sConfiguratorSecurityXml;
		}


		/// <summary>
		/// Load security xml for given user and client and, optionally, merge client-specific security.
		/// </summary>
		/// <param name="conn"></param>
		/// <param name="userID"></param>
		/// <param name="clientID">NOTE: Pass it as Guid.Empty if want to get Configurator Security</param>
		/// <param name="loadUserSecurity"></param>
		/// <param name="loadConfiguratorSecurity"></param>
		/// <param name="securityXml"></param>
		/// <param name="configuratorSecurityXml"></param>
		private void LoadAndMergeSecurityXml(SqlConnection conn, Guid userID, Guid? clientID, bool loadUserSecurity, bool loadConfiguratorSecurity, out String securityXml, out String configuratorSecurityXml)
		{
			// initialize for all cases
			securityXml = null;
			configuratorSecurityXml = null;

			// With neither flag set, both outputs stay null and no database reads are made.
			if (!loadUserSecurity && !loadConfiguratorSecurity)
			{
				return;
			}

			// Admin information for loading and evaluating the security
			string userSecurityXml = GetUserSecurityXML(conn, userID);
			string consolidatedGroupSecurityXml = GetGroupSecurityXML(conn, userID);

			if (loadUserSecurity)
			{
				// Now take the merged group security and user specific security and merge them together
				TormeVex.XMLMerger mergeUserGroupXmlUtility = new TormeVex.XMLMerger(consolidatedGroupSecurityXml, userSecurityXml);

				// Set the at client level our User's security
				securityXml = mergeUserGroupXmlUtility.MergeXML();
			}

			if (loadConfiguratorSecurity)
			{
				string clientSecurityXml = null;
				// A null or empty clientID skips the client read, and the group security is merged
				// with a null client XML.
				if(clientID.GetValueOrDefault(Guid.Empty) != Guid.Empty)
				{
					clientSecurityXml = GetClientSecurityXML(clientID.Value, conn);
				}
				// Take the merged group security and merge with the client security
				TormeVex.XMLMerger mergeClientSecurityXmlUtility = new TormeVex.XMLMerger(consolidatedGroupSecurityXml, clientSecurityXml);

				// Merge order matters: group first, then client, then user last, so user settings
				// win over client and group settings.
				configuratorSecurityXml = mergeClientSecurityXmlUtility.MergeXML();

				// lastly, user security must override anything else
				configuratorSecurityXml = new TormeVex.XMLMerger(configuratorSecurityXml, userSecurityXml).MergeXML();
			}
		}

		#endregion Code from RemoteDataAccessSOAP

		#region Procedures



		/// <summary>
		/// Executes the user defined stored procedure named in the application configuration
		/// when the project is saved.
		/// </summary>
		/// <param name="projectID"></param>
		/// <param name="parameterValue"></param>
		/// <param name="pplusConn"></param>
		private void ExecuteCustomStoredProcedureOnProjectSQLSave(int projectID, int parameterValue, SqlConnection pplusConn)
		{
			lock(m_oLockObject)
			{
				// Set the connection, parameters, items
				if (AppConfig == null)
					return;

                if (string.IsNullOrEmpty(AppConfig.CustomStoredProcedureToExecuteOnProjectSQLSave))
					return;

				// The procedure named in the configuration is called with exactly @ProjectID and
				// @CustomParam, so any procedure used must accept these two parameters.
				SqlCommand cmd = new SqlCommand(AppConfig.CustomStoredProcedureToExecuteOnProjectSQLSave, pplusConn);
				cmd.CommandType = CommandType.StoredProcedure;
				cmd.Parameters.AddWithValue("@ProjectID", projectID);
				cmd.Parameters.AddWithValue("@CustomParam", parameterValue);
				cmd.CommandTimeout = CommandTimeOut;
			
				// execute the command
				cmd.ExecuteNonQuery();
			}
		}
		#endregion


		#region WebProcs

		/// <summary>
		/// Updates the name of the project
		/// </summary>
		/// <param name="projectID"></param>
		/// <param name="projectName"></param>
		/// <returns></returns>
		public override bool UpdateProjectName(int projectID, string projectName)
		{
			// PP doesn't use this feature
			if (AppConfig != null && AppConfig.ProjectLevelDataForOpportunities)
				return true;

			lock(m_oLockObject)
			{
				bool bOk = false;  // the base project name was changed, so the direct quote name should be set.

				// A null or empty name is never saved and the method returns false.
				if (projectName != null && projectName.Length > 0)
				{
					// Need to make a copy of the project's members so we can determine if the project object may have changed since we called getthelaterversion
					// we can tell that the project might have changed if the hashcode changes.
					TormeVex.Quotation.ProjectData proj = LoadProject(projectID);

					// Is the new project name different than the old project name?
					if (proj.ProjectName != projectName)
					{
						proj.ProjectName = projectName;

						// Now save the new project name
						using (SqlConnection pplusConn = GetSqlConnection())
						{
							// Attempt to execute the stored procedure
							SqlCommand cmd = new SqlCommand("UpdateProjectName", pplusConn);
							cmd.CommandType = CommandType.StoredProcedure;
							cmd.Parameters.Add("@ProjectID", SqlDbType.Int);
							cmd.Parameters[0].Value = projectID;
							cmd.Parameters.Add("@ProjectName", WeltaRia.DetermineI18NStatus.GetVarCharType(this.ConnectionString));
							cmd.Parameters[1].Value = projectName;
							cmd.Parameters.Add("@HashCode", SqlDbType.Int);
							// The hash code is taken after the new name is set on the loaded
							// project, so it reflects the renamed project state passed to the
							// procedure.
							cmd.Parameters[2].Value = proj.GetHashCode();
                            cmd.CommandTimeout = CommandTimeOut;
							using (SqlDataReader sqlReader = cmd.ExecuteReader())
							{
								if (sqlReader.Read())
								{
									// Check to see if the project name got changed
									if (sqlReader["ProjectName"] != DBNull.Value)
									{
										// Success is judged by the procedure returning the new
										// name in its first column; a NULL name or no row leaves
										// the result false.
										bOk = (sqlReader.GetString(0) == projectName);
									}
								} 
							}
						}
					}
				}
				return bOk;
			}
		}  // END OF FUNCTION(2) (UpdateProjectName)


		/// <summary>
		/// This retrieves the project configuration questions, which are loaded from the .reg file into the database
		/// by Data Access Product Entry Tool. The question has many answers, which are available in the details panel.
		/// </summary>
		/// <returns></returns>
		public override TormeVex.Quotation.ProjectConfigQuestionList LoadProjectQuestionsConfig()
		{
			lock(m_oLockObject)
			{
				TormeVex.Quotation.ProjectConfigQuestionList questionList = new TormeVex.Quotation.ProjectConfigQuestionList();

				// Attempt to execute the stored procedure
				using (SqlConnection pplusConn = GetSqlConnection())
				{
					SqlCommand cmd = new SqlCommand("LoadProjectConfigQuestions", pplusConn);
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;

					using (SqlDataReader sqlReader = cmd.ExecuteReader())
					{
						while (sqlReader.Read())
						{
							// Columns are read by position, so the procedure's column order must
							// be ID, DisplayOrder, Display, ReadOnly, QuestionType,
							// BusinessSegment, Required, Deleted; NULL columns leave the default
							// value.
							int count = 0;
							TormeVex.Quotation.ProjectConfigQuestion q = new TormeVex.Quotation.ProjectConfigQuestion();
							if (sqlReader[count] != DBNull.Value) q.ID = sqlReader.GetInt32(count);
							if (sqlReader[++count] != DBNull.Value) q.DisplayOrder = sqlReader.GetInt32(count);
							if (sqlReader[++count] != DBNull.Value) q.Display = sqlReader.GetString(count);
							if (sqlReader[++count] != DBNull.Value) q.ReadOnly = sqlReader.GetBoolean(count);
							// QuestionType is read as a byte, so the column must be tinyint for
							// GetByte to succeed.
							if (sqlReader[++count] != DBNull.Value) q.QuestionType = (TormeVex.Quotation.ProjectQuestionType)sqlReader.GetByte(count);
							if (sqlReader[++count] != DBNull.Value) q.BusinessSegment = sqlReader.GetInt32(count);
							if (sqlReader[++count] != DBNull.Value) q.Required = sqlReader.GetBoolean(count);
							if (sqlReader[++count] != DBNull.Value) q.Deleted = sqlReader.GetBoolean(count);
							questionList.Add(q);
						}
					}

					// load the answers for multiple choice questions
					cmd = new SqlCommand("LoadProjectConfigAnswers", pplusConn);
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;

					using (SqlDataReader sqlReader = cmd.ExecuteReader())
					{
						while (sqlReader.Read())
						{
							int count = 0;
							bool foundQuestion = false;
							TormeVex.Quotation.ProjectConfigQuestion theQuestion = null;
							TormeVex.Quotation.ProjectConfigAnswer ans = new TormeVex.Quotation.ProjectConfigAnswer();
							// Answer columns are read by position: QuestionID, AnswerID,
							// AnswerValue, Deleted.
							if (sqlReader[count] != DBNull.Value) ans.QuestionID = sqlReader.GetInt32(count);
							if (sqlReader[++count] != DBNull.Value) ans.AnswerID = sqlReader.GetInt32(count);
							if (sqlReader[++count] != DBNull.Value) ans.AnswerValue = sqlReader.GetString(count);
							if (sqlReader[++count] != DBNull.Value) ans.Deleted = sqlReader.GetBoolean(count);
							// find the question
							foreach (TormeVex.Quotation.ProjectConfigQuestion q in questionList)
							{
								if (q.ID == ans.QuestionID)
								{
									foundQuestion = true;
									theQuestion = q;
									break;
								}
							}
							// only include the answer if the question is not an auto save text question
							if (foundQuestion && theQuestion.QuestionType != TormeVex.Quotation.ProjectQuestionType.AutoSaveText)
							{
								theQuestion.AvailableAnswers.Add(ans);
							}
						}
					}
				}

				return questionList;
			}
		}

     
		/// <summary>
		/// Adds or Saves a project depending on whether an ID is specified.  All of the project's members are used 
		/// as stored procedure parameters; the references returned.
		/// All modified project orderitems are saved to database too.
		/// </summary>
		/// <param name="project"></param>
		/// <param name="projectID"></param>
		/// <param name="lastServerUpdate"></param>
		/// <returns>Returns true if projectID represents an existing project in the database</returns>
		public override bool AddOrSaveProject(TormeVex.Quotation.ProjectData project, out int projectID, DateTime lastServerUpdate)
		{
			using (SqlConnection pplusConn = GetSqlConnection())
			{
				// Returns ProjectID, not OrderID because copy might require new orderIDs (to Old Projects)
				return AddOrSaveProject(project, out projectID, lastServerUpdate, pplusConn);
			}
		}

		#endregion
	}
}
