/*
 * Builds outbound API messages for client records and for deletions of related records, sets up
 * this SQL-backed data access object, and reads two remoting message logs. SendClientUpdate turns
 * a ClientData into an indented JSON body and hands it to SendUpdateMessage. Each delete helper
 * builds a key type, key value and relative path and goes through SendDeleteMessage, which runs
 * the queue call inside the m_oRetry wrapper. Initialize has to run before the delete and log
 * methods, because it creates that wrapper and the other data access objects from the base
 * connection string. Dispose and the cache methods fan out to the per-vendor child instances in
 * m_oPKVendorClientDAs.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Windows.Forms;
using System.Xml;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.ApiMessageData;
using ZALDETIA.ConfiguratorSDK.Dto;
using ZALDETIA.ConfiguratorSDK.Dto.Structures;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using WeltaRia.WebCommon.SecurityData;
using WeltaRia.WebCommon.TemplateData;
using WeltaRia.WebCommon.UnitData;
using ZALDETIA.PDFFormsEngine;
using ZALDETIA.ResourceScheduling.Classes;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.User;
using CommonLibraryResources;
using Engines;
using Engines.DataObjects;
using LogUtility;
using Newtonsoft.Json;
using ParadigmPlusXMLv6;
using ParadigmPlusXMLv6.Configurator.SDK;
using ResourceSchedulingDataAccess;
using SecureBaseCampIntegration;
using StockUnitDataAccess;
using UpdatePKBusinessLogic;
using WebServicesCommon;
using FENMERO.Calendar;
using FENMERO.ParadigmSqlRetry.SqlServer;
using FENMERO.UnitConfigurationDataAccess;
using FENMEROCommon;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        private object m_oLockObject = new object();
        private object m_oUnitConfigHashLock = new object();
        /// <summary>
        /// Key and IV buffers, each allocated at 24 bytes; nothing in this part of the class writes
        /// to them.
        /// </summary>
        private byte[] m_EncryptionKey = new byte[24];
        private byte[] m_EncryptionIV = new byte[24];
        /// <summary>
        /// Plain Dictionary instances keyed by string, not concurrent collections, so any code that
        /// shares them across threads has to do its own locking.
        /// </summary>
        private Dictionary<string, Guid> m_dicVersionIDs = new Dictionary<string, Guid>();
        private Dictionary<string, ConfiguratorStruct> m_dicVersionInfo = new Dictionary<string, ConfiguratorStruct>();

        /// <summary>
        /// Any column with no meaningful value has to reach the API as JSON null, so each optional
        /// column below starts as DBNull and is replaced only when the client field holds a real
        /// value. The tests are sentinels: -1 for the markup and tax numbers, Guid.Empty for IDs,
        /// zero or non-positive for counts, and null or empty for strings.
        /// </summary>
        public void SendClientUpdate(ClientData client)
        {
            // The local names do not match the JSON keys they end up under, so trace each one
            // through the anonymous object. For example, client.Tax2 ends under billingTaxCodeID,
            // client.ClientTaxCodeID under taxIDStream, and client.SalesRepID under createdBy.
            var billingTaxCodeID = (object)DBNull.Value;
            var confirmationAckType = (object)DBNull.Value;
            var confirmationADStream = (object)DBNull.Value;
            var bExtraFieldString1 = (object)DBNull.Value;
            var bExtraFieldString2 = (object)DBNull.Value;
            var bExtraFieldString3 = (object)DBNull.Value;
            var bExtraFieldString4 = (object)DBNull.Value;
            var bExtraFieldString5 = (object)DBNull.Value;
            var bExtraFieldBit1 = (object)DBNull.Value;
            var bExtraFieldBit2 = (object)DBNull.Value;
            var bExtraFieldBit3 = (object)DBNull.Value;
            var bExtraFieldBit4 = (object)DBNull.Value;
            var bExtraFieldBit5 = (object)DBNull.Value;
            var taxID = (object)DBNull.Value;
            var integrationOrderADCaption = (object)DBNull.Value;
            var integrationOrderADStream = (object)DBNull.Value;
            var twoStepClientBit = (object)DBNull.Value;
            var requiresRetentionBit = (object)DBNull.Value;
            var defaultRetentionPctSingle = (object)DBNull.Value;
            var defaultHeldItemDeliveryMethodInt16 = (object)DBNull.Value;
            var invoiceEDIAssembly = (object)DBNull.Value;
            var invoiceEDIClass = (object)DBNull.Value;
            var invoiceEDIDirectory = (object)DBNull.Value;
            var orderEmailEDIAssembly = (object)DBNull.Value;
            var orderEmailEDIClass = (object)DBNull.Value;
            var orderEmailEDIDirectory = (object)DBNull.Value;
            var orderIntegrationAssembly = (object)DBNull.Value;
            var orderIntegrationClass = (object)DBNull.Value;
            var orderIntegrationCaption = (object)DBNull.Value;

            // The client's TaxID is read from the configurator record, not from the ClientData
            // argument, and it replaces DBNull only when it is non-empty.
            ClientInfo oClientInfo = GetConfiguratorClientInfo(client.ClientID);
            if (!string.IsNullOrEmpty(oClientInfo.TaxID))
            {
                taxID = oClientInfo.TaxID;
            }

            // A value of -1 means "not set". With MinMarkupPct = -1 the key bExtraFieldString1 is
            // sent as null, while with 0 it is sent as 0.
            if (client.MinMarkupPct != -1)
            {
                bExtraFieldString1 = client.MinMarkupPct;
            }
            if (client.MaxMarkupPct != -1)
            {
                bExtraFieldString2 = client.MaxMarkupPct;
            }
            if (client.MinMarkupAmt != -1)
            {
                bExtraFieldString3 = client.MinMarkupAmt;
            }
            if (client.MaxMarkupAmt != -1)
            {
                bExtraFieldString4 = client.MaxMarkupAmt;
            }
            if (client.Tax1 != -1)
            {
                bExtraFieldString5 = client.Tax1;
            }
            if (client.Tax2 != -1)
            {
                billingTaxCodeID = client.Tax2;
            }
            if (client.ClientTaxCodeID > 0)
            {
                confirmationAckType = client.ClientTaxCodeID;
            }
            if (client.DefaultShipAddressID != Guid.Empty)
            {
                confirmationADStream = client.DefaultShipAddressID;
            }
            if (client.ReleaseScreensOption != 0)
            {
                bExtraFieldBit1 = client.ReleaseScreensOption;
            }
            if (client.CurrencyID != 0)
            {
                // CurrencyID is converted to Int32 so the JSON carries a plain number.
                bExtraFieldBit2 = Convert.ToInt32(client.CurrencyID);
            }
            if (client.UseCustomerListPriceCodes)
            {
                bExtraFieldBit3 = true;
            }
            if (client.QuoteClientMarkupSetupCharge != 0d)
            {
                bExtraFieldBit4 = client.QuoteClientMarkupSetupCharge;
            }
            else
            {
                bExtraFieldBit4 = 0;
            }
            if (client.SalesTerritoryID > 0)
            {
                bExtraFieldBit5 = client.SalesTerritoryID;
            }
            if (!string.IsNullOrEmpty(client.IntegrationGroup))
            {
                integrationOrderADCaption = client.IntegrationGroup;
            }
            if (client.SalesRepID != Guid.Empty)
            {
                integrationOrderADStream = client.SalesRepID;
            }
            if (client.RequiresRetention)
            {
                twoStepClientBit = client.RequiresRetention;
            }
            if (client.DefaultRetentionPct > 0)
            {
                requiresRetentionBit = client.DefaultRetentionPct;
            }
            if (client.DefaultHeldItemDeliveryMethod > 0)
            {
                defaultRetentionPctSingle = client.DefaultHeldItemDeliveryMethod;
            }
            if (client.RetentionBillDateTimespan > 0)
            {
                defaultHeldItemDeliveryMethodInt16 = client.RetentionBillDateTimespan;
            }
            // For these six EDI strings, only null is treated as "not set", so an empty string is
            // sent as an empty string. The order-integration strings below also skip empty
            // strings.
            if (client.InvoiceEDIAssembly != null)
            {
                orderEmailEDIDirectory = client.InvoiceEDIAssembly;
            }
            if (client.InvoiceEDIClass != null)
            {
                orderEmailEDIClass = client.InvoiceEDIClass;
            }
            if (client.InvoiceEDIPath != null)
            {
                orderEmailEDIAssembly = client.InvoiceEDIPath;
            }
            if (client.OrderAckEDIAssembly != null)
            {
                invoiceEDIDirectory = client.OrderAckEDIAssembly;
            }
            if (client.OrderAckEDIClass != null)
            {
                invoiceEDIClass = client.OrderAckEDIClass;
            }
            if (client.OrderAckEDIDirectory != null)
            {
                invoiceEDIAssembly = client.OrderAckEDIDirectory;
            }
            if (client.OrderIntegrationAssembly != null && client.OrderIntegrationAssembly.Length > 0)
            {
                orderIntegrationAssembly = client.OrderIntegrationAssembly;
            }
            if (client.OrderIntegrationClass != null && client.OrderIntegrationClass.Length > 0)
            {
                orderIntegrationClass = client.OrderIntegrationClass;
            }
            if (client.OrderIntegrationCaption != null && client.OrderIntegrationCaption.Length > 0)
            {
                orderIntegrationCaption = client.OrderIntegrationCaption;
            }

            // Required text fields are normalised so that both null and empty become an empty
            // string, never JSON null. Booleans are sent as small integers or bytes through
            // Convert, for example CreditHold true becomes 1. ExtraFields is indexed up to
            // position 24, so it must hold at least 25 entries or the indexing throws.
            var json = JsonConvert.SerializeObject(new
            {
                id = client.ClientID,
                name = !string.IsNullOrEmpty(client.ClientName) ? client.ClientName : string.Empty,
                billingName = !string.IsNullOrEmpty(client.BillName) ? client.BillName : string.Empty,
                billingAddress1 = !string.IsNullOrEmpty(client.BillAddress1) ? client.BillAddress1 : string.Empty,
                billingAddress2 = !string.IsNullOrEmpty(client.BillAddress2) ? client.BillAddress2 : string.Empty,
                billingAddress3 = !string.IsNullOrEmpty(client.BillAddress3) ? client.BillAddress3 : string.Empty,
                billingCity = !string.IsNullOrEmpty(client.BillCity) ? client.BillCity : string.Empty,
                billingState = !string.IsNullOrEmpty(client.BillState) ? client.BillState : string.Empty,
                billingZip = !string.IsNullOrEmpty(client.BillZip) ? client.BillZip : string.Empty,
                billingPhone = !string.IsNullOrEmpty(client.BillPhone) ? client.BillPhone : string.Empty,
                billingFaX = !string.IsNullOrEmpty(client.BillFax) ? client.BillFax : string.Empty,
                integrationID = !string.IsNullOrEmpty(client.IntegrationID) ? client.IntegrationID : string.Empty,
                extraData = !string.IsNullOrEmpty(client.ExtraData) ? client.ExtraData : string.Empty,
                bExtraFieldString1 = bExtraFieldString1,
                bExtraFieldString2 = bExtraFieldString2,
                bExtraFieldString3 = bExtraFieldString3,
                bExtraFieldString4 = bExtraFieldString4,
                securityXMLData = !string.IsNullOrEmpty(client.clientSecurityXML) ? client.clientSecurityXML : string.Empty,
                bExtraFieldString5 = bExtraFieldString5,
                billingTaxCodeID = billingTaxCodeID,
                comment = !string.IsNullOrEmpty(client.Comment) ? client.Comment : string.Empty,
                terms = !string.IsNullOrEmpty(client.ClientTerms) ? client.ClientTerms : string.Empty,
                creditHold = Convert.ToInt16(client.CreditHold),
                creditLimit = client.CreditLimit,
                priority = client.ProductionPriority,
                billingCountry = !string.IsNullOrEmpty(client.BillCountry) ? client.BillCountry : string.Empty,
                status = client.Status,
                confirmationADStream = confirmationADStream,
                shippingAware = Convert.ToInt32(client.NeedsAttention),
                confirmationAckType = client.OrderAckType,
                invoiceType = client.InvoiceMethod,
                currencyCode = client.CurrencyCode,
                email = client.Email,
                markupType = client.MarkupType,
                taxID = taxID,
                billingSiteID = client.BillTo,
                extraField1 = client.ExtraFields[0],
                extraField2 = client.ExtraFields[1],
                extraField3 = client.ExtraFields[2],
                extraField4 = client.ExtraFields[3],
                extraField5 = client.ExtraFields[4],
                creditBalance = client.CreditBalance,
                autoOrderHolds = Convert.ToInt32(client.AutomaticOrderHold),
                prepayStatus = Convert.ToInt32(client.PrepayStatus),
                useShipToFax = Convert.ToInt16(client.UseShipToFax),
                taxIDStream = confirmationAckType,
                billingCounty = client.BillCounty,
                createdBy = integrationOrderADStream,
                autoOrderHoldDuration = client.AutomaticOrderHoldDuration,
                prOk = Convert.ToByte(client.PORequired),
                contractinAj = Convert.ToByte(client.ContractAdjustments),
                auaraniojA = Convert.ToByte(client.Installation),
                gbLimitType = Convert.ToInt16(client.ClientHasCreditLimit),
                ccorPcebj = client.CustomUpcharge,
                cmOk = Convert.ToInt16(client.RequireQuoteVerification),
                bExtraField6 = client.ExtraFields[5],
                bExtraField7 = client.ExtraFields[6],
                bExtraField8 = client.ExtraFields[7],
                bExtraField9 = client.ExtraFields[8],
                bExtraField10 = client.ExtraFields[9],
                bExtraField11 = client.ExtraFields[10],
                bExtraField12 = client.ExtraFields[11],
                bExtraField13 = client.ExtraFields[12],
                bExtraField14 = client.ExtraFields[NumberOfExtraFields - 12],
                bExtraField15 = client.ExtraFields[14],
                dealerClientType = client.DealerClientType,
                bExtraField16 = client.ExtraFields[15],
                bExtraField17 = client.ExtraFields[16],
                bExtraField18 = client.ExtraFields[17],
                bExtraField19 = client.ExtraFields[18],
                bExtraField20 = client.ExtraFields[19],
                bExtraField21 = client.ExtraFields[20],
                bExtraField22 = client.ExtraFields[21],
                bExtraField23 = client.ExtraFields[22],
                bExtraField24 = client.ExtraFields[23],
                bExtraField25 = client.ExtraFields[24],
                bExtraFieldBit2 = bExtraFieldBit2,
                lastPricingUpdate = client.LastPricingUpdate,
                bExtraFieldBit1 = bExtraFieldBit1,
                bExtraFieldBit3 = bExtraFieldBit3,
                bExtraFieldBit5 = bExtraFieldBit5,
                bExtraFieldBit4 = Convert.ToDouble(bExtraFieldBit4),
                taxIDString = integrationOrderADCaption,
                usedForTestingBit = Convert.ToInt16(client.UsedForTesting),
                taxIDGuid = twoStepClientBit,
                taxIDSStream = requiresRetentionBit,
                taxIDMoney = defaultRetentionPctSingle,
                taxIDByte = defaultHeldItemDeliveryMethodInt16,
                invoiceEDIAssembly = orderEmailEDIDirectory,
                invoiceEDIClass = orderEmailEDIClass,
                invoiceEDIPath = orderEmailEDIAssembly,
                orderAckEDIAssembly = invoiceEDIDirectory,
                orderAckEDIClass = invoiceEDIClass,
                orderAckEDIDirectory = invoiceEDIAssembly,
                sbOk = Convert.ToInt16(client.TwoStep),
                cbOk = Convert.ToInt16(client.AutoInvoice),
                csOk = Convert.ToInt16(client.AutoSendInvoice),
                confirmationADAssembly = orderIntegrationAssembly,
                confirmationADClass = orderIntegrationClass,
                confirmationADCaption = orderIntegrationCaption,
                avAgdocbe = Convert.ToInt16(client.AllowTwoStepCompanyDiscounts),
                costtringD = client.BillMobilePhone,
                creditLimitAddon = Convert.ToInt16(client.EnableAutoGenerateSentQuoteXMLFile),
            },
                new JsonSerializerSettings { Formatting = Newtonsoft.Json.Formatting.Indented });
            // The client ID is used both as the queue key value and as the identity inside the
            // body, and the body is sent with POST.
            SendUpdateMessage(SeparationMode.ApiMessageKeyType.Client, client.ClientID.ToString(), "fenmero/v1/client", json, "POST");
        }

        /// <summary>
        /// Relies on m_oRetry, which Initialize builds from the base connection string. The queue
        /// call receives a connection from the retry wrapper and can therefore run more than once
        /// if transient errors occur.
        /// </summary>
        public void SendDeleteMessage(SeparationMode.ApiMessageKeyType keyType, string keyValue, string path)
        {
            m_oRetry.ExecuteWithRetry(conn => ApiMessageQueueDataAccess.SendDeleteMessage(conn, keyType, keyValue, path));
        }

        public void SendGroupDelete(Guid groupID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.Group, groupID.ToString(), $"fenmero/v1/group/{groupID.ToString()}");
        }

        private void SendSecurityPermissionDelete(string securityPermissionName)
        {
            // The permission name goes into a query string, so it is URL-encoded. A name
            // containing spaces or an ampersand would otherwise split or corrupt the query.
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.SettingName, securityPermissionName, $"fenmero/v1/securitysetting?name={HttpUtility.UrlEncode(securityPermissionName)}");
        }

        public void SendClientShipAddressDelete(Guid id)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientShipAddress, id.ToString(), $"fenmero/v1/clientsshipaddress/{id}");
        }

        /// <summary>
        /// Queues one or two messages per contact. When forClient is true, the client-to-contact
        /// link delete is queued first, then the contact itself. When it is false, only the contact
        /// delete is sent. An empty list queues nothing.
        /// </summary>
        public void SendClientContactsDelete(ClientContactList contacts, bool forClient, Guid clientID)
        {
            foreach (ClientContact contact in contacts)
            {
                if (forClient)
                {
                    SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientContact,
                        contact.ClientContactID.ToString(), $"fenmero/v1/clienttoclientcontact?clientId={clientID}&clientContactId={contact.ClientContactID}");
                }
                SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientContact,
                    contact.ClientContactID.ToString(), $"fenmero/v1/clientcontact/{contact.ClientContactID}");
            }
        }

        public void SendShippingBranchDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShipBranch, ID.ToString(), $"fenmero/v1/shippingbranch/{ID}");
        }

        public void SendShippingMethodDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShipMethod, ID.ToString(), $"fenmero/v1/shippingMethod/{ID}");
        }

        public void SendShippingZoneDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ShipZone, ID.ToString(), $"fenmero/v1/shippingZone/{ID}");
        }

        public void SendSalesRepDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.SalesRep, ID.ToString(), $"fenmero/v1/salesrep/{ID}");
        }

        public void SendPayTermsDelete(Guid ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.PayTerm, ID.ToString(), $"fenmero/v1/payterm/{ID}");
        }

        public void SendSalesTerritoryDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.SalesTerritory, ID.ToString(), $"fenmero/v1/salesterritory/{ID}");
        }

        public void SendOrderTypeDelete(int orderTypeID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.OrderType, orderTypeID.ToString(), $"fenmero/v1/ordertype/{orderTypeID}");
        }

        public void SendBusinessSegmentDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.BusinessSegment, ID.ToString(), $"fenmero/v1/businesssegment/{ID}");
        }

        public void SendClientTaxCodeDelete(int ID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.ClientShipAddress, ID.ToString(), $"fenmero/v1/clientstaxcode/{ID}");
        }

        public void SendDiscounts2ClientsDelete(Guid clientID, Guid discountID)
        {
            // The queue key is the discount ID alone, while the path carries both the client and
            // discount IDs.
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.Discount2Client, discountID.ToString(), $"fenmero/v1/discount2client/?clientId={clientID}&discountId={discountID}");
        }

        public void SendDiscounts2ClientsShipAddressesDelete(Guid clientShipAddressID, Guid discountID)
        {
            SendDeleteMessage(SeparationMode.ApiMessageKeyType.Discount2Client, discountID.ToString(), $"fenmero/v1/discount2clientsshipaddress?discountId={discountID}&clientShipAddressId={clientShipAddressID}");
        }

        /// <summary>
        /// The SKU data access object exists from construction but receives its connection string
        /// only in Initialize.
        /// </summary>
        public RemoteDataAccessSQL() : base()
        {
            m_oSKUDataAccess = new SKURemoteDataAccessSQL();
        }

        /// <summary>
        /// Load the initialize parameters
        /// </summary>
        public override void Initialize(string overrideDataBaseLocation, clsApplicationConfiguration appConfig, Action<DataAccessLoggingMessage> loggingAction = null)
        {
            // The property pattern is false when appConfig is null, so a missing configuration
            // does not switch schema versions. The blob configuration passed on is also null in
            // that case.
            var switchToLatestDBSchemaVersion = appConfig is { SwitchToLatestDBSchemaVersion: true };
            Initialize(false, overrideDataBaseLocation, appConfig, switchToLatestDBSchemaVersion, appConfig?.UnitConfigurationBlobStorageConfiguration, loggingAction);
        }

        /// <summary>
        /// Lets the caller choose the schema switch and blob storage explicitly, and wires no
        /// logging action.
        /// </summary>
        public void InitializeForPushOrders(string overrideDataBaseLocation, clsApplicationConfiguration appConfig, bool switchToLatestDBSchemaVersion, UnitConfigurationBlobStorageConfiguration unitConfigurationBlobStorageConfiguration)
        {
           Initialize(false, overrideDataBaseLocation, appConfig, switchToLatestDBSchemaVersion, unitConfigurationBlobStorageConfiguration, null);
        }

        /// <summary>
        /// The base initialisation must come first, because ConnectionString, AppConfig and
        /// LoggingAction are all read from the base class afterwards. Both public overloads pass
        /// forPKVendor as false, so they always create resource scheduling.
        /// </summary>
        private void Initialize(bool forPKVendor, string overrideDataBaseLocation, clsApplicationConfiguration appConfig, bool switchToLatestDBSchemaVersion, UnitConfigurationBlobStorageConfiguration unitConfigurationBlobStorageConfiguration, Action<DataAccessLoggingMessage> loggingAction)
        {
            base.Initialize(overrideDataBaseLocation, appConfig, loggingAction);

            base.SwitchToLatestDBSchemaVersion = switchToLatestDBSchemaVersion;

            //Connections made through m_oRetryNoEnlist are not enlisted in an ambient transaction
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder(base.ConnectionString)
            {
                Enlist = false
            };
            // Clones the main connection string with Enlist turned off; every other setting is
            // kept.
            string noEnlistConnectionString = builder.ToString();

            m_oRetry = CreateSqlServerRetry(base.ConnectionString);
            // Two retry wrappers share the same retry settings and differ only in transaction
            // enlistment.
            m_oRetryNoEnlist = CreateSqlServerRetry(noEnlistConnectionString);

            if (!forPKVendor)
            {
                ResourceSchedulingConfiguration config;
                // Uses the configured resource scheduling settings when present, and otherwise
                // builds them from the connection string alone.
                if (base.AppConfig != null && base.AppConfig.ResourceSchedulingConfiguration != null)
                {
                    config = new ResourceSchedulingConfiguration(base.AppConfig.ResourceSchedulingConfiguration, base.ConnectionString);
                }
                else
                {
                    config = new ResourceSchedulingConfiguration(base.ConnectionString);
                }
                m_oResourceSchedulingDataAccess = new ResourceSchedulingDataAccess.ResourceSchedulingDataAccess(config, true);
            }

            m_oArchiveConfiguration = appConfig?.ArchiveConfiguraton;

            m_oSKUDataAccess.Initialize(base.ConnectionString);

            // With blob storage configured, unit configurations use both SQL and blob settings.
            // Without it, they use the SQL connection only. Either way, logging is routed through
            // UnitConfigurationLogging.
            if (unitConfigurationBlobStorageConfiguration != null)
            {
                m_oUnitConfigurationDataAccess = new DataAccess(new Configuration(
                                                        new Configuration.SqlConfiguration(base.ConnectionString),
                                                        new Configuration.BlobConfiguration(Extensions.Convert(unitConfigurationBlobStorageConfiguration.StorageLocation),
                                                                                            unitConfigurationBlobStorageConfiguration.UnitConfigurationLocation,
                                                                                            unitConfigurationBlobStorageConfiguration.UnitConfigurationToken,
                                                                                            unitConfigurationBlobStorageConfiguration.UnitConfigurationKey)),
                                                            UnitConfigurationLogging);
            }
            else
            {
                m_oUnitConfigurationDataAccess = new DataAccess(new Configuration(
                                                        new Configuration.SqlConfiguration(base.ConnectionString)),
                                                            UnitConfigurationLogging);
            }
        }


        /// <summary>
        /// Disposes the SKU data access and each per-vendor child, then clears the child
        /// dictionary. Because the dictionary is set to null, later ClearCache and ClearPKCache
        /// calls find nothing to visit, and a second Dispose skips the loop.
        /// </summary>
        public override void Dispose()
        {
            if (m_oSKUDataAccess != null)
            {
                m_oSKUDataAccess.Dispose();
            }
            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL pkVendorClientDA in m_oPKVendorClientDAs.Values)
                {
                    pkVendorClientDA.Dispose();
                }
                m_oPKVendorClientDAs = null;
            }
        }

        /// <summary>
        /// Clears cache that shouldn't live between calls
        /// </summary>
        public override void ClearCache()
        {
            // Only the per-vendor child instances are cleared here; the loop is skipped when none
            // exist.
            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL pkVendorClientDA in m_oPKVendorClientDAs.Values)
                {
                    pkVendorClientDA.ClearCache();
                }
            }
        }

        public override void ClearPKCache()
        {
            if (m_oPKVendorClientDAs != null)
            {
                foreach (RemoteDataAccessSQL pkVendorClientDA in m_oPKVendorClientDAs.Values)
                {
                    pkVendorClientDA.ClearPKCache();
                }
            }
        }

        private SqlServerRetry CreateSqlServerRetry(string connectionString)
        {
            // Without an AppConfig the retry uses its constructor defaults. Otherwise the retry
            // count, the retry-all-exceptions flag and the chaos settings come from the
            // configuration.
            return AppConfig == null ? new SqlServerRetry(connectionString, RetryLogging) : new SqlServerRetry(connectionString, RetryLogging, AppConfig.SqlRetryAllExceptions, AppConfig.SqlRetryCount, AppConfig.SqlRetryEnableChaos, AppConfig.SqlRetryChaosRate, AppConfig.SqlRetryChaosFailAtMostOnce);
        }

        private void UnitConfigurationLogging(UnitDataAccessLoggingMessage message)
        {
            // Adapts the unit configuration logger's level and text to this class's logging
            // message type. Nothing is logged when no LoggingAction was supplied.
            LoggingAction?.Invoke(new DataAccessLoggingMessage(message.Level, message.Message));
        }

        private void RetryLogging(RetryError message)
        {
            // Each retried error is logged as a warning that gives the sleep duration, then the
            // error on a new line.
            LoggingAction?.Invoke(new DataAccessLoggingMessage(DataAccessLoggingLevel.Warning, $"An error has occurred that will be retried in {message.CurrentSleepDuration}{Environment.NewLine}{message.Error}"));
        }

        public override TokenRemotingMessageLogDisplayList GetTokenRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            // DateTime.MinValue marks an unset date, and both bounds are required before the
            // stored procedure is called.
            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            return m_oRetry.ExecuteWithRetry(conn =>
            {
                // The list is created inside the retried lambda, so a retry starts from an empty
                // list and never duplicates rows from a failed attempt.
                var toReturn = new TokenRemotingMessageLogDisplayList();
                using (var cmd = new SqlCommand("dbo.GetTokenRemotingMessageLog", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    cmd.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    cmd.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    // The optional filters are added only when set: a positive token ID, or a
                    // non-empty machine or user GUID. Otherwise the parameter is left off the
                    // call.
                    if (search.TokenID > 0)
                    {
                        cmd.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@UserID", search.UserID);
                    }

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var display = new TokenRemotingMessageLogDisplay();
                            // Columns are read by position (0 token, 1 user name, 2 machine name,
                            // 3 entry date). A NULL column leaves that property at its default.
                            if (!reader.IsDBNull(0))
                            {
                                display.TokenID = reader.GetInt64(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                display.UserName = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                display.MachineName = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                display.EntryDate = reader.GetDateTime(3);
                            }
                            toReturn.Add(display);
                        }
                    }
                }

                return toReturn;
            });
        }

        public override ExceptionRemotingMessageLogDisplayList GetExceptionRemotingMessageLogForDisplay(BaseRemotingMessageLogSearch search)
        {
            if (search.StartDate == DateTime.MinValue || search.StopDate == DateTime.MinValue)
            {
                throw new Exception("ERROR - start/stop dates must be specified");
            }

            return m_oRetry.ExecuteWithRetry(conn =>
            {
                var toReturn = new ExceptionRemotingMessageLogDisplayList();
                using (var cmd = new SqlCommand("dbo.GetExceptionRemotingMessageLog", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                    cmd.Parameters.AddWithValue("@StartDate", GetValidSQLDateTime(search.StartDate));
                    cmd.Parameters.AddWithValue("@StopDate", GetValidSQLDateTime(search.StopDate));
                    if (search.TokenID > 0)
                    {
                        cmd.Parameters.AddWithValue("@TokenID", search.TokenID);
                    }
                    if (search.MachineID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@MachineID", search.MachineID);
                    }
                    if (search.UserID != Guid.Empty)
                    {
                        cmd.Parameters.AddWithValue("@UserID", search.UserID);
                    }
                    // Unlike the token log, this procedure also receives a fixed machine ID and
                    // machine name taken from clsMachine and the Strings resources.
                    cmd.Parameters.AddWithValue("@WebBraberenMachineID", clsMachine.WEB_BRABEREN_MACHINE_ID);
                    cmd.Parameters.AddWithValue("@WebBraberenMachineName", Strings.WebBraberenMachineName);

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var display = new ExceptionRemotingMessageLogDisplay();
                            // Column 0 is read with no null check, so this call expects the ID
                            // column to be non-null in every row. Columns 1 to 5 follow the same
                            // null-skipping pattern as the token log.
                            display.ID = reader.GetInt32(0);
                            if (!reader.IsDBNull(1))
                            {
                                display.TokenID = reader.GetInt64(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                display.ErrorMessage = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                display.UserName = reader.GetString(3);
                            }
                            if (!reader.IsDBNull(4))
                            {
                                display.MachineName = reader.GetString(4);
                            }
                            if (!reader.IsDBNull(5))
                            {
                                display.EntryDate = reader.GetDateTime(5);
                            }
                            toReturn.Add(display);
                        }
                    }
                }

                return toReturn;
            });
        }
    }
}
