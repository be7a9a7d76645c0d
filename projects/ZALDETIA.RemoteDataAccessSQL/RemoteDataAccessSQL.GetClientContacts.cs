/*
 * Loads the contacts linked to a client or a shipping address, and saves one client record with
 * its related data. GetClientContacts builds one of two joined queries and maps each row to a
 * ClientContact. SaveClient first reads the Clients row with a SqlDataAdapter. It then copies each
 * ClientData field into that row, turning empty strings and sentinel numbers into NULL, and writes
 * the row back as an insert or an update. After that it calls helpers for brands, warranties,
 * parent link, companies and contacts, and then saves or deletes the client preferences. Last, it
 * pushes the client to the ERP when configuration asks for it.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Web.Security;

using TormeVex.Security;
using TormeVex.Preferences;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using System.Collections.Concurrent;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		/// <summary>
		/// When bForClient is true, gClientID is a client ID matched through
		/// ClientsToClientContacts. When it is false, gClientID is a shipping address ID matched
		/// through ClientShippingAddressesToClientContacts. No matching rows gives an empty list,
		/// not null.
		/// </summary>
		public ClientContactList GetClientContacts(Guid gClientID, Boolean bForClient)
		{
			ClientContactList ccList = new ClientContactList();
			// The lock covers the whole connection and read, so concurrent calls on one instance
			// run one at a time. SaveClient does not take this lock.
			lock (this.m_oLockObject)
			{
				using (var conn = new SqlConnection())
				{
					conn.ConnectionString = this.sDataBaseLocation;
					conn.Open();
					// The trailing spaces separate the pieces once they are appended. Dropping the
					// space before JOIN or WHERE would run two SQL words together.
					var query = "SELECT ClientContacts.* FROM ClientContacts ";
					if (bForClient)
					{
						// NOLOCK applies only to the link table. ClientContacts is read with the
						// default locking.
						query += "JOIN ClientsToClientContacts WITH (NOLOCK) ON ClientsToClientContacts.ClientContactID = ClientContacts.ClientContactID ";
						query += "WHERE ClientsToClientContacts.ClientID = @ClientID";
					}
					else
					{
						query += "JOIN ClientShippingAddressesToClientContacts WITH (NOLOCK) ON ClientShippingAddressesToClientContacts.ClientContactID = ClientContacts.ClientContactID ";
						query += "WHERE ClientShippingAddressesToClientContacts.ClientShippingAddressID = @ClientID";					
					}
			
					using (var cmd = new SqlCommand(query, conn))
					{
						cmd.CommandType = CommandType.Text;
						// Both branches use the parameter name @ClientID, even when it carries a
						// shipping address ID.
						cmd.Parameters.AddWithValue("@ClientID", gClientID);
						using (SqlDataReader reader = cmd.ExecuteReader())
						{
							while (reader.Read())
							{
								ClientContact cc = new ClientContact();
								// These direct casts need non-null values of the matching SQL
								// types. A NULL in Name, Role, FaxNumber, PhoneNumber,
								// EmailAddress or SendOrderAckToThisFax throws
								// InvalidCastException. Only MobilePhoneNumber is null-checked.
								cc.ClientContactID = (Int32)reader["ClientContactID"];
								cc.Name = (String)reader["Name"];
								cc.Role = (String)reader["Role"];
								cc.Fax = (String)reader["FaxNumber"];
								cc.Phone = (String)reader["PhoneNumber"];
								if (reader["MobilePhoneNumber"] != DBNull.Value)
								{
									cc.MobilePhone = (String)reader["MobilePhoneNumber"];
								}
								else
								{
									// A NULL mobile number becomes an empty string, so callers
									// never see null in MobilePhone.
									cc.MobilePhone = String.Empty;
								}
								cc.Email = (String)reader["EmailAddress"];
                                cc.SendOrderAckToThisFax = (Boolean)reader["SendOrderAckToThisFax"];								
								
								ccList.Add(cc);
							}
							reader.Close();
							conn.Close();
						}
					}
				}
			}
			
			return ccList;
		}

		/// <summary>
		/// Saves the client as an upsert keyed by ClientID. An existing row is updated in place,
		/// and a missing one is inserted. Related data is written afterwards by helper calls, and
		/// there is no transaction. If a later helper throws, the Clients row stays saved.
		/// </summary>
		public override void SaveClient(ClientData updateClients)
		{
			using (var conn = new SqlConnection())
			{
				conn.ConnectionString = this.sDataBaseLocation;
				conn.Open();
				
				// SELECT * brings every column into the DataTable. Each ClientDr["..."] assignment
				// below needs its column to exist there, or it throws ArgumentException.
				var ClientRecordSelect = "Select * from Clients where ClientID = @ClientID";
				var ClientSelectCommand = new SqlCommand(ClientRecordSelect, conn)
																		{
					                                                    	CommandType = CommandType.Text,
					                                                    	CommandTimeout = CommandTimeOut
				                                                    	};
				ClientSelectCommand.Parameters.AddWithValue("@ClientID", updateClients.ClientID);
				var ClientUpdateAdapter = new SqlDataAdapter(ClientSelectCommand);

				var ClientDs = new DataSet();
				// The command builder generates the INSERT and UPDATE commands from the select
				// when Update runs. It can only do this because the select includes the table's
				// key.
				SqlCommandBuilder cb = new SqlCommandBuilder(ClientUpdateAdapter);
				// AddWithKey loads the primary key and full schema even when no row is found, so
				// NewRow still gets every column and the builder can form the WHERE clause of its
				// UPDATE.
				ClientUpdateAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				ClientUpdateAdapter.Fill(ClientDs, "Clients");

				DataRow ClientDr;

				bool UpdateClientRecord;

				// One row found means an update. Zero rows means a new row with ClientID set,
				// which is added to the table only after every column is filled.
				if(ClientDs.Tables[0].Rows.Count > 0)
				{
					ClientDr = ClientDs.Tables[0].Rows[0];
					UpdateClientRecord = true;
				}
				else
				{
					ClientDr = ClientDs.Tables[0].NewRow();
					ClientDr["ClientID"] = updateClients.ClientID;
					UpdateClientRecord = false;
				}

				ClientDr["Status"] = updateClients.Status;
				ClientDr["OrderAckType"] = updateClients.OrderAckType;
				ClientDr["InvoiceMethod"] = updateClients.InvoiceMethod;

				// Null and empty strings are both stored as NULL, so an empty string is never
				// written. GetClientData skips NULL columns, so the property is simply left unset
				// on reload.
				if(updateClients.ClientName != null && updateClients.ClientName.Length > 0)
				{
					ClientDr["ClientName"] = updateClients.ClientName;
				}
				else
				{
					ClientDr["ClientName"] = DBNull.Value;
				}

				if(updateClients.BillName != null && updateClients.BillName.Length > 0)
				{
					ClientDr["BillName"] = updateClients.BillName;
				}
				else
				{
					ClientDr["BillName"] = DBNull.Value;
				}

				if(updateClients.BillCounty != null && updateClients.BillCounty.Length > 0)
				{
					ClientDr["BillCounty"] = updateClients.BillCounty;
				}
				else
				{
					ClientDr["BillCounty"] = DBNull.Value;
				}

				if(updateClients.BillTo != null && updateClients.BillTo.Length > 0)
				{
					ClientDr["BillTo"] = updateClients.BillTo;
				}
				else
				{
					ClientDr["BillTo"] = DBNull.Value;
				}

				if(updateClients.BillAddress1 != null && updateClients.BillAddress1.Length > 0)
				{
					ClientDr["BillAddress1"] = updateClients.BillAddress1;
				}
				else
				{
					ClientDr["BillAddress1"] = DBNull.Value;
				}

				if(updateClients.BillAddress2 != null && updateClients.BillAddress2.Length > 0)
				{
					ClientDr["BillAddress2"] = updateClients.BillAddress2;
				}
				else
				{
					ClientDr["BillAddress2"] = DBNull.Value;
				}

				if(updateClients.BillAddress3 != null && updateClients.BillAddress3.Length > 0)
				{
					ClientDr["BillAddress3"] = updateClients.BillAddress3;
				}
				else
				{
					ClientDr["BillAddress3"] = DBNull.Value;
				}

				if(updateClients.BillCity != null && updateClients.BillCity.Length > 0)
				{
					ClientDr["BillCity"] = updateClients.BillCity;
				}
				else
				{
					ClientDr["BillCity"] = DBNull.Value;
				}

				if(updateClients.BillState != null && updateClients.BillState.Length > 0)
				{
					ClientDr["BillState"] = updateClients.BillState;
				}
				else
				{
					ClientDr["BillState"] = DBNull.Value;
				}

				if(updateClients.BillZip != null && updateClients.BillZip.Length > 0)
				{
					ClientDr["BillZip"] = updateClients.BillZip;
				}
				else
				{
					ClientDr["BillZip"] = DBNull.Value;
				}

				if(updateClients.BillCountry != null && updateClients.BillCountry.Length > 0)
				{
					ClientDr["BillCountry"] = updateClients.BillCountry;
				}
				else
				{
					ClientDr["BillCountry"] = DBNull.Value;
				}

				if(updateClients.BillPhone != null && updateClients.BillPhone.Length > 0)
				{
					ClientDr["BillPhone"] = updateClients.BillPhone;
				}
				else
				{
					ClientDr["BillPhone"] = DBNull.Value;
				}

				if(updateClients.BillMobilePhone != null && updateClients.BillMobilePhone.Length > 0)
				{
					ClientDr["BillMobilePhone"] = updateClients.BillMobilePhone;
				}
				else
				{
					ClientDr["BillMobilePhone"] = DBNull.Value;
				}

				if(updateClients.BillFax != null && updateClients.BillFax.Length > 0)
				{
					ClientDr["BillFax"] = updateClients.BillFax;
				}
				else
				{
					ClientDr["BillFax"] = DBNull.Value;
				}

				if(updateClients.IntegrationID != null && updateClients.IntegrationID.Length > 0)
				{
					ClientDr["IntegrationID"] = updateClients.IntegrationID;
				}
				else
				{
					ClientDr["IntegrationID"] = DBNull.Value;
				}

				if(updateClients.ExtraData != null && updateClients.ExtraData.Length > 0)
				{
					ClientDr["ExtraData"] = updateClients.ExtraData;
				}
				else
				{
					ClientDr["ExtraData"] = DBNull.Value;
				}
				
				// ExtraField1 comes from ExtraFields[0]. With NumberOfExtraFields at 3,
				// ExtraField1 through ExtraField3 take indexes 0 to 2. The array must have at
				// least that many entries, or this throws IndexOutOfRangeException.
				for (int i = 1; i <= NumberOfExtraFields; i++)
				{
					var columnName = "ExtraField" + i.ToString();
					var strValue = updateClients.ExtraFields[i - 1];
					
					if (string.IsNullOrEmpty(strValue))
					{
						ClientDr[columnName] = DBNull.Value;
					}
					else
					{
						ClientDr[columnName] = strValue;
					}
				}

				// -1 is the sentinel for no value and is stored as NULL. A MinMarkupPct of -1
				// becomes NULL, while 0 is stored as 0. The same rule applies to the other markup
				// and tax fields below.
				if(updateClients.MinMarkupPct != -1)
				{
					ClientDr["MinMarkupPct"] = updateClients.MinMarkupPct;
				}
				else
				{
					ClientDr["MinMarkupPct"] = DBNull.Value;
				}

				if(updateClients.MaxMarkupPct != -1)
				{
					ClientDr["MaxMarkupPct"]= updateClients.MaxMarkupPct;
				}
				else
				{
					ClientDr["MaxMarkupPct"] = DBNull.Value;
				}

				if(updateClients.MinMarkupAmt != -1)
				{
					ClientDr["MinMarkupAmt"] = updateClients.MinMarkupAmt;
				}
				else
				{
					ClientDr["MinMarkupAmt"] = DBNull.Value;
				}

				if(updateClients.MaxMarkupAmt != -1)
				{
					ClientDr["MaxMarkupAmt"] = updateClients.MaxMarkupAmt;
				}
				else
				{
					ClientDr["MaxMarkupAmt"] = DBNull.Value;
				}

				if(updateClients.Tax1 != -1)
				{
					ClientDr["Tax1"] = updateClients.Tax1;
				}
				else
				{
					ClientDr["Tax1"] = DBNull.Value;
				}

				if(updateClients.Tax2 != -1)
				{
					ClientDr["Tax2"] = updateClients.Tax2;
				}
				else
				{
					ClientDr["Tax2"] = DBNull.Value;
				}

				if(updateClients.clientSecurityXML != null && updateClients.clientSecurityXML.Length > 0)
				{
					ClientDr["clientSecurityXML"] = updateClients.clientSecurityXML;
				}
				else
				{
					ClientDr["clientSecurityXML"] = DBNull.Value;
				}

				if(updateClients.Comment != null && updateClients.Comment.Length > 0)
				{
					ClientDr["Comment"] = updateClients.Comment;
				}
				else 
				{
					ClientDr["Comment"] = DBNull.Value;
				}

				if(updateClients.ClientTerms != null && updateClients.ClientTerms.Length > 0)
				{
					ClientDr["ClientTerms"] = updateClients.ClientTerms;
				}
				else
				{
					ClientDr["ClientTerms"] = DBNull.Value;
				}

				// These flags are stored through Convert.ToInt32, so true becomes 1 and false
				// becomes 0. UsedForTesting and the other plain assignments pass their values as
				// they are.
				ClientDr["CreditHold"] = Convert.ToInt32(updateClients.CreditHold);
				ClientDr["NeedsAttention"] = Convert.ToInt32(updateClients.NeedsAttention);
				ClientDr["UsedForTesting"] = updateClients.UsedForTesting;
				ClientDr["AutomaticOrderHold"] = Convert.ToInt32(updateClients.AutomaticOrderHold);
				ClientDr["AutomaticOrderHoldDuration"] = updateClients.AutomaticOrderHoldDuration;
				ClientDr["PrepayStatus"] = Convert.ToInt32(updateClients.PrepayStatus);
				ClientDr["CreditLimit"] = updateClients.CreditLimit;
				ClientDr["HasCreditLimit"] = updateClients.ClientHasCreditLimit;
				ClientDr["ProductionPriority"] = updateClients.ProductionPriority;
				ClientDr["MarkupType"] = updateClients.MarkupType;
				if (updateClients.Email != null && updateClients.Email.Length > 0)
				{
					ClientDr["Email"] = updateClients.Email;
				}
				else
				{
					ClientDr["Email"] = DBNull.Value;
				}

				ClientDr["UseShipToFax"] = updateClients.UseShipToFax;

				// Zero or negative IDs are stored as NULL. Only positive IDs are written.
				if (updateClients.ClientTaxCodeID > 0)
				{
					ClientDr["ClientTaxCodeID"] = updateClients.ClientTaxCodeID;
				}
				else
				{
					ClientDr["ClientTaxCodeID"] = DBNull.Value;
				}

				ClientDr["CustomUpcharge"] = updateClients.CustomUpcharge;

				ClientDr["RequireQuoteVerification"] = updateClients.RequireQuoteVerification;

				// Guid.Empty marks no default ship address and becomes NULL.
				if (updateClients.DefaultShipAddressID != Guid.Empty)
				{
					ClientDr["DefaultShipAddressID"] = updateClients.DefaultShipAddressID;
				}
				else
				{
					ClientDr["DefaultShipAddressID"] = System.DBNull.Value;
				}

				// Convert.ToByte turns a bool into 1 or 0 for these columns.
				ClientDr["ContractAdjustments"] = Convert.ToByte(updateClients.ContractAdjustments);
				ClientDr["PORequired"] = Convert.ToByte(updateClients.PORequired);
				ClientDr["Installation"] = Convert.ToByte(updateClients.Installation);

				// Zero means no option and is stored as NULL. GetClientData then leaves
				// ReleaseScreensOption unset.
				if (updateClients.ReleaseScreensOption == 0)
				{
					ClientDr["ReleaseScreensOption"] = DBNull.Value;
				}
				else
				{
					ClientDr["ReleaseScreensOption"] = updateClients.ReleaseScreensOption;
				}

				// A CurrencyID of 0 leaves the column untouched. An existing row keeps its stored
				// currency, and a new row keeps whatever NewRow gave that column.
				if (updateClients.CurrencyID != 0)
				{
					ClientDr["CurrencyID"] = Convert.ToInt32(updateClients.CurrencyID);
				}

				ClientDr["DealerClientType"] = Convert.ToInt16(updateClients.DealerClientType);
				ClientDr["CreditCardType"] = Convert.ToInt16(updateClients.CreditCardType);

				if (updateClients.CreditCardNumber != null && updateClients.CreditCardNumber.Length > 0)
				{
					// The card number is stored encrypted with this instance's key and IV.
					// GetClientData decrypts with the same pair, so rows written under a different
					// key or IV cannot be read back.
					ClientDr["CreditCardNumberEnc"] = EncryptionTripleDES.EnCrypt(updateClients.CreditCardNumber, this.m_EncryptionKey, this.m_EncryptionIV);
				}
				else
				{
					ClientDr["CreditCardNumberEnc"] = DBNull.Value;
				}

				if (updateClients.CreditCardExpirationDate != null && updateClients.CreditCardExpirationDate.Length > 0)
				{
					ClientDr["CreditCardExpirationDate"] = updateClients.CreditCardExpirationDate;
				}
				else
				{
					ClientDr["CreditCardExpirationDate"] = DBNull.Value;
				}

				if (!string.IsNullOrEmpty(updateClients.CreditCardNameOnCard))
				{
					ClientDr["CreditCardNameOnCard"] = updateClients.CreditCardNameOnCard;
				}
				else
				{
					ClientDr["CreditCardNameOnCard"] = DBNull.Value;
				}

				if (!string.IsNullOrEmpty(updateClients.CreditCardStreetAddress))
				{
					ClientDr["CreditCardStreetAddress"] = updateClients.CreditCardStreetAddress;
				}
				else
				{
					ClientDr["CreditCardStreetAddress"] = DBNull.Value;
				}

				if (!string.IsNullOrEmpty(updateClients.CreditCardZipCode))
				{
					ClientDr["CreditCardZipCode"] = updateClients.CreditCardZipCode;
				}
				else
				{
					ClientDr["CreditCardZipCode"] = DBNull.Value;
				}

				// False is stored as NULL rather than as false. GetClientData leaves the property
				// unset for NULL, so the value still reads back as whatever the property starts
				// with. RequiresRetention follows the same rule.
				if (updateClients.UseCustomerListPriceCodes)
				{
					ClientDr["UseCustomerListPriceCodes"] = true;
				}
				else
				{
					ClientDr["UseCustomerListPriceCodes"] = DBNull.Value;
				}

				// Unlike the neighbouring fields, zero is stored as 0 here, not NULL. Both
				// branches end up writing the property's value.
				if (updateClients.QuoteClientMarkupSetupCharge != 0)
				{
					ClientDr["QuoteClientMarkupSetupChargePct"] = updateClients.QuoteClientMarkupSetupCharge;
				}
				else
				{
					ClientDr["QuoteClientMarkupSetupChargePct"] = 0;
				}

				if (updateClients.SalesTerritoryID > 0)
				{
					ClientDr["SalesTerritoryID"] = updateClients.SalesTerritoryID;
				}
				else
				{
					ClientDr["SalesTerritoryID"] = DBNull.Value;
				}

				if (!string.IsNullOrEmpty(updateClients.IntegrationGroup))
				{
					ClientDr["IntegrationGroup"] = updateClients.IntegrationGroup;
				}
				else
				{
					ClientDr["IntegrationGroup"] = DBNull.Value;
				}

				if (updateClients.SalesRepID != Guid.Empty)
				{
					ClientDr["DefaultSalesRep"] = updateClients.SalesRepID;
				}
				else
				{
					ClientDr["DefaultSalesRep"] = DBNull.Value;
				}

				if (updateClients.RequiresRetention)
				{
					ClientDr["RequiresRetention"] = updateClients.RequiresRetention;
				}
				else
				{
					ClientDr["RequiresRetention"] = DBNull.Value;
				}

				if (updateClients.DefaultRetentionPct > 0)
				{
					ClientDr["DefaultRetentionPct"] = updateClients.DefaultRetentionPct;
				}
				else
				{
					ClientDr["DefaultRetentionPct"] = DBNull.Value;
				}

				if (updateClients.DefaultHeldItemDeliveryMethod > 0)
				{
					ClientDr["DefaultHeldItemDeliveryMethod"] = updateClients.DefaultHeldItemDeliveryMethod;
				}
				else
				{
					ClientDr["DefaultHeldItemDeliveryMethod"] = DBNull.Value;
				}

				if (updateClients.RetentionBillDateTimespan > 0)
				{
					ClientDr["RetentionBillDateTimespan"] = updateClients.RetentionBillDateTimespan;
				}
				else
				{
					ClientDr["RetentionBillDateTimespan"] = DBNull.Value;
				}

				// These EDI fields check only for null, so an empty string is stored as an empty
				// string. The order integration fields below turn empty strings into NULL.
				if (updateClients.InvoiceEDIAssembly != null)
				{
					ClientDr["InvoiceEDIAssembly"] = updateClients.InvoiceEDIAssembly;
				}
				else
				{
					ClientDr["InvoiceEDIAssembly"] = DBNull.Value;
				}

				if (updateClients.InvoiceEDIClass != null)
				{
					ClientDr["InvoiceEDIClass"] = updateClients.InvoiceEDIClass;
				}
				else
				{
					ClientDr["InvoiceEDIClass"] = DBNull.Value;
				}

				if (updateClients.InvoiceEDIPath != null)
				{
					ClientDr["InvoiceEDIPath"] = updateClients.InvoiceEDIPath;
				}
				else
				{
					ClientDr["InvoiceEDIPath"] = DBNull.Value;
				}

				if (updateClients.OrderAckEDIAssembly != null)
				{
					ClientDr["OrderAckEDIAssembly"] = updateClients.OrderAckEDIAssembly;
				}
				else
				{
					ClientDr["OrderAckEDIAssembly"] = DBNull.Value;
				}

				if (updateClients.OrderAckEDIClass != null)
				{
					ClientDr["OrderAckEDIClass"] = updateClients.OrderAckEDIClass;
				}
				else
				{
					ClientDr["OrderAckEDIClass"] = DBNull.Value;
				}

				if (updateClients.OrderAckEDIDirectory != null)
				{
					ClientDr["OrderAckEDIDirectory"] = updateClients.OrderAckEDIDirectory;
				}
				else
				{
					ClientDr["OrderAckEDIDirectory"] = DBNull.Value;
				}

				if (updateClients.OrderIntegrationAssembly != null && updateClients.OrderIntegrationAssembly.Length > 0)
				{
					ClientDr["OrderIntegrationAssembly"] = updateClients.OrderIntegrationAssembly;
				}
				else
				{
					ClientDr["OrderIntegrationAssembly"] = DBNull.Value;
				}

				if (updateClients.OrderIntegrationClass != null && updateClients.OrderIntegrationClass.Length > 0)
				{
					ClientDr["OrderIntegrationClass"] = updateClients.OrderIntegrationClass;
				}
				else
				{
					ClientDr["OrderIntegrationClass"] = DBNull.Value;
				}

				if (updateClients.OrderIntegrationCaption != null && updateClients.OrderIntegrationCaption.Length > 0)
				{
					ClientDr["OrderIntegrationCaption"] = updateClients.OrderIntegrationCaption;
				}
				else
				{
					ClientDr["OrderIntegrationCaption"] = DBNull.Value;
				}

				ClientDr["TwoStep"] = updateClients.TwoStep;
				ClientDr["AutoInvoice"] = updateClients.AutoInvoice;
				ClientDr["AutoSendInvoice"] = updateClients.AutoSendInvoice;
				ClientDr["AllowTwoStepCompanyDiscounts"] = updateClients.AllowTwoStepCompanyDiscounts;
				ClientDr["EnableAutoGenerateSentQuoteXMLFile"] = updateClients.EnableAutoGenerateSentQuoteXMLFile;
				ClientDr["AutoAddNewBrands"] = updateClients.AutoAddNewBrands;

				// A new row joins the table only after every column is set. Update then sees it as
				// Added and issues an INSERT.
				if (!UpdateClientRecord)
				{
					ClientDs.Tables[0].Rows.Add(ClientDr);
				}

				// This writes only the Clients row. The helper calls that follow use the same
				// ClientID. Parent, user update, companies and contacts also receive the
				// still-open conn.
				ClientUpdateAdapter.Update(ClientDs, "Clients");
				AddClientsToBrands(updateClients.ClientID, updateClients.BrandIDs);

				//Update the client to warranty records
				AddClientsToWarranties(updateClients.ClientID, updateClients.WarrantyIDs);

				UpdateParentClient(updateClients.ParentID, updateClients.ClientID, conn);
				UpdateUsersLastServerUpdate(conn);

				SaveCompanies(updateClients.ClientID, updateClients.Company, conn);
				SaveClientContacts(updateClients.ClientID, updateClients.ClientContacts, conn, true);
			}
			// Preferences are handled after the connection's using block has ended. A non-empty
			// serialization is parsed into QuotingPreferences and saved for the client.
			if (!string.IsNullOrEmpty(updateClients.SerializedQuotingPreferences))
			{
				var qp = new QuotingPreferences();
				qp.LoadSerialization(updateClients.SerializedQuotingPreferences);
				SaveClientPreferences(updateClients.ClientID, qp);
			}
			else
			{
				// Delete any saved values as sometimes they are just disabled
				DeleteClientPreferences(updateClients.ClientID);
				// With no serialized preferences, the Quoting and Retail discount code sets are
				// cleared along with the preferences.
				DeleteClientDiscountCodes(updateClients.ClientID, CommonLibrary.DiscountCodesContext.Quoting);
				DeleteClientDiscountCodes(updateClients.ClientID, CommonLibrary.DiscountCodesContext.Retail);
			}

			// The ERP sync runs only after every local save above has finished. It is skipped when
			// AppConfig is null or SyncClientDataToERP is false.
			if (this.AppConfig != null)
			{
				if (this.AppConfig.DataSyncConfiguration.SyncClientDataToERP)
				{
					SendClientUpdate(updateClients);
				}
			}
		}
	}
}
