/*
 * Turns local records (groups, users, clients, ship addresses, pay terms, and shipping and sales
 * setup) into indented JSON bodies. Each body is handed, with a key type, a key value and a
 * relative API path, to ApiMessageQueueDataAccess through SendUpdateMessage, or removals through
 * SendDeleteMessage. Those two methods are the only points here that take a database connection:
 * each call gets its own connection from GetSqlConnection and disposes it afterwards, so a loop
 * that sends n messages opens n connections. Link-list methods queue every removal as a delete
 * before queuing additions as updates. SendClientUpdate first maps per-field "unset" values to
 * DBNull, which Json.NET writes as null.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using TormeVex.SeparationMode;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using Newtonsoft.Json;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// RemoteDataAccessSQL
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Private Fields
        private const int CommandTimeOut = 90;

        private const int canceledManufacturingStatus = 7;

        // These fields have been added to adapt to bd schema changes.
        // This should be synched up with UPDATEPKViaFENMERO code.
        // It helps to identify the ExtraFields that have to be updated in the QuoteItemLineUpcharges table regardless of the following else-if block in the code.
        private const int NumberOfExtraFields = 25;

        private Guid gUserID;
        private Guid gMachineID;
        private const string MASTER_DATA_API_VERSION = "1";
        private string m_sFENMEROConnectionNoEnlist;
        private ArchiveConfiguraton m_oArchiveConfiguration;
        private ResourceSchedulingDataAccess.ResourceSchedulingDataAccess m_oResourceSchedulingDataAccess;
        private StockUnitDataAccess.SKURemoteDataAccessSQL m_oSKUDataAccess;
        /// <summary>
        /// Maps an integer key to further instances of this same class.
        /// </summary>
        private Dictionary<int, RemoteDataAccessSQL> m_oPKVendorClientDAs;
        private bool m_bRunningFromApplication;
        private FENMERO.UnitConfigurationDataAccess.DataAccess m_oUnitConfigurationDataAccess;
        private CommonLibrary.DeferredConversionDataList m_lDeferredConversionData;
        /// <summary>
        /// Nullable, so it can hold a third state besides true and false.
        /// </summary>
        private bool? m_IsCalnovioEnvironment;

        /// <summary>
        /// Set to null at construction, a third state distinct from true and false.
        /// </summary>
        private bool? SnapshotIsolationEnabled = null;

        private const int STD_QUOTE_FIELDS = 30;
        /// <summary>
        /// Holds 13. SendClientUpdate reads ExtraFields[STD_LIM_FIELDS] for extraField14, so
        /// changing this value changes which slot is sent under that key.
        /// </summary>
        private const int STD_LIM_FIELDS = 13;
        private const int STD_LI_FIELDS = 45;
        private const int DRAWING_FIELDS = 3;
        private const int UNIT_CONFIG_FIELDS = 4;

        #endregion

        /// <summary>
        /// Queues one create or update message rather than calling the remote API directly. The key
        /// type, key value, path, body and HTTP verb go to ApiMessageQueueDataAccess together with
        /// a connection from GetSqlConnection. The verb defaults to POST, and each sender below
        /// relies on that default.
        /// </summary>
        public void SendUpdateMessage(ApiMessageKeyType keyType, string keyValue, string path, string data, string method = "POST")
        {
            // The using block disposes the connection when the queue call returns and also when it
            // throws, before the exception propagates to the sender.
            using (var connection = GetSqlConnection())
            {
                ApiMessageQueueDataAccess.SendUpdateMessage(connection, keyType, keyValue, path, data, method);
            }
        }

        /// <summary>
        /// The group id goes out twice in the body, as guid and as groupId, and it is also the
        /// message key. Every update for one group therefore carries the same key value.
        /// </summary>
        public void SendGroupUpdate(GroupSecuritys groupToUpdate)
        {
            // Indented formatting only adds whitespace. The keys and values are the same as with
            // compact output.
            var body = JsonConvert.SerializeObject(
                new
                {
                    guid = groupToUpdate.GroupID,
                    groupId = groupToUpdate.GroupID,
                    integrationId = groupToUpdate.IntegrationID,
                    groupName = groupToUpdate.GroupName,
                    groupCanEditXml = groupToUpdate.GroupCanEditXML,
                    groupDescription = groupToUpdate.GroupDescription,
                    groupSecurityLevel = groupToUpdate.GroupSecurityLevel,
                    groupSecurityXml = groupToUpdate.GroupSecurityXML,
                    orderBy = groupToUpdate.OrderBy,
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented });

            SendUpdateMessage(ApiMessageKeyType.GroupUpdate, groupToUpdate.GroupID.ToString(), "fenmero/v1/group", body);
        }

        /// <summary>
        /// Syncs a group's application links as separate messages, all keyed by the group id: one
        /// delete per id in appsToRemove, then one POST per id in appsToAdd. For group G with
        /// appsToRemove [A] and appsToAdd [B], the queue gets a delete for the path with
        /// groupid=G&amp;applicationid=A, then an update with body {groupId: G, applicationId: B}.
        /// Empty lists send nothing, and a null list throws when its loop starts.
        /// </summary>
        public void SendGroupToApplicationUpdate(Guid groupID, List<Guid> appsToAdd, List<Guid> appsToRemove)
        {
            // Removals are queued before additions, so an id that appears in both lists ends with
            // its add message last.
            foreach (var appToRemove in appsToRemove)
            {
                SendDeleteMessage(ApiMessageKeyType.GroupApplication, groupID.ToString(), $"fenmero/v1/grouptoapplication/?groupid={groupID}&applicationid={appToRemove}");
            }

            foreach (var appToAdd in appsToAdd)
            {
                var body = JsonConvert.SerializeObject(
                    new
                    {
                        groupId = groupID,
                        applicationId = appToAdd,
                    },
                    new JsonSerializerSettings() { Formatting = Formatting.Indented });
                SendUpdateMessage(ApiMessageKeyType.GroupApplication, groupID.ToString(), "fenmero/v1/grouptoapplication", body);
            }
        }

        /// <summary>
        /// ApplicationID is a projection, so its JSON key keeps the property's name and casing,
        /// unlike the camelCase keys around it. applicationName is always sent as an empty string.
        /// The setting's name, not an id, becomes the message key.
        /// </summary>
        private void SendSecuritySettingUpdate(SecuritySettings securitySetting)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    securityName = securitySetting.SecurityName,
                    securitySetting.ApplicationID,
                    shortDescription = securitySetting.ShortDescription,
                    longDescription = securitySetting.LongDescription,
                    applicationName = string.Empty
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented });

            SendUpdateMessage(ApiMessageKeyType.SecuritySetting, securitySetting.SecurityName, "fenmero/v1/securitysetting", body);
        }

        /// <summary>
        /// Booleans are sent as numbers through Convert.ToInt16, with true giving 1 and false
        /// giving 0. The other senders repeat this pattern for their flags. The rep id keys the
        /// message.
        /// </summary>
        public void SendSalesRepUpdate(SalesRep rep)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    salesRepID = rep.SalesRepID,
                    active = Convert.ToInt16(rep.Active),
                    associatedClientExtraField1 = rep.AssociatedClientExtraField1,
                    commission = rep.Commission,
                    extraData = rep.ExtraData,
                    notes = rep.Notes,
                    repName = rep.RepName,
                    salesRepCode = rep.SalesRepCode,
                    salesTerritoryID = rep.SalesTerritoryID,
                    userID = rep.UserID,
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented });

            SendUpdateMessage(ApiMessageKeyType.SalesRep, rep.SalesRepID.ToString(), "fenmero/v1/salesrep", body);
        }

        /// <summary>
        /// The zone id is sent as both guid and zoneID, and Name is sent under zoneName.
        /// </summary>
        public void SendShippingZoneUpdate(ShippingZone zone)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    guid = zone.ShippingZoneID,
                    zoneID = zone.ShippingZoneID,
                    zoneName = zone.Name,
                    notes = zone.Notes
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented });

            SendUpdateMessage(ApiMessageKeyType.ShippingZone, zone.ShippingZoneID.ToString(), "fenmero/v1/shippingzone", body);
        }

        /// <summary>
        /// Four flags become 0/1 numbers. For example, AlwaysVisible true and NeedTrailer false
        /// give alwaysVisible 1 and needTrailer 0. Name is sent as methodName.
        /// </summary>
        public void SendShippingMethodUpdate(ShippingMethod method)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    guid = method.ShippingMethodID,
                    shippingMethodID = method.ShippingMethodID,
                    alwaysVisible = Convert.ToInt16(method.AlwaysVisible),
                    defaultFOB = method.DefaultFOB,
                    freightCode = method.FreightCode,
                    methodName = method.Name,
                    needTrailer = Convert.ToInt16(method.NeedTrailer),
                    notes = method.Notes,
                    shippingAddressDefaultFOB = method.ShippingAddressDefaultFOB,
                    truckingMethodType = method.TruckingMethodType,
                    useCalender = Convert.ToInt16(method.UseCalender),
                    visibleToConsumer = Convert.ToInt16(method.VisibleToConsumer)
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented });

            SendUpdateMessage(ApiMessageKeyType.ShippingMethod, method.ShippingMethodID.ToString(), "fenmero/v1/shippingmethod", body);
        }

        /// <summary>
        /// Pay-term links for one client. Each id in lPayTermsToRemove becomes a delete addressed
        /// by clientId and PayTermID query values. Each entry in alData then becomes a POST whose
        /// payTermsId is the entry's ID; any name the entry carries is not sent. All of these
        /// messages use the ClientShipAddress key type, with the client id as key value.
        /// </summary>
        public void SendClientsToPayTermsUpdate(Guid clientID, NameGUIDList alData, List<Guid> lPayTermsToRemove)
        {
            foreach (Guid payTermID in lPayTermsToRemove)
            {
                SendDeleteMessage(ApiMessageKeyType.ClientShipAddress, clientID.ToString(), $"fenmero/v1/clienttopayterm?clientId={clientID}&PayTermID={payTermID}");
            }

            foreach (NameGUID pair in alData)
            {
                var body = JsonConvert.SerializeObject(
                    new
                    {
                       clientId = clientID,
                       payTermsId = pair.ID,
                    },
                    new JsonSerializerSettings() { Formatting = Formatting.Indented }
                );
                // Sent once per alData entry, so two entries give two POSTs with the same key
                // value.
                SendUpdateMessage(ApiMessageKeyType.ClientShipAddress, clientID.ToString(), "fenmero/v1/clienttopayterm", body);
            }
        }

        /// <summary>
        /// Sends the tax code record field for field, keyed by its ID. Rates, groups and the
        /// multiplicative flag are passed without conversion, so their JSON types follow the
        /// property types.
        /// </summary>
        public void SendClientTaxCodeUpdate(ClientTaxCode taxCode)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    id = taxCode.ID,
                    name = taxCode.Name,
                    city = taxCode.City,
                    cityGroup = taxCode.CityGroup,
                    cityRate = taxCode.CityRate,
                    county = taxCode.County,
                    countyGroup = taxCode.CountyGroup,
                    countyRate = taxCode.CountyRate,
                    groupOneName = taxCode.GroupOneName,
                    groupTwoName = taxCode.GroupTwoName,
                    groupTwoMultiplicative = taxCode.GroupTwoMultiplicative,
                    handlingTaxableDefault = taxCode.HandlingTaxableDefault,
                    miscTaxableDefault = taxCode.MiscTaxableDefault,
                    shippingTaxableDefault = taxCode.ShippingTaxableDefault,
                    otherGroup = taxCode.OtherGroup,
                    otherRate = taxCode.OtherRate,
                    state = taxCode.State,
                    stateGroup = taxCode.StateGroup,
                    stateRate = taxCode.StateRate,
                    surTaxLimit = taxCode.SurTaxLimit,
                    surTaxRate = taxCode.SurTaxRate,
                    taxExemptType = taxCode.TaxExemptType,
                    vendorId = taxCode.VendorID
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.ClientShipAddress, taxCode.ID.ToString(), "fenmero/v1/clientstaxcode", body);
        }

        /// <summary>
        /// Uses the same remove-then-add order as the other link methods: deletes for
        /// salesRepsToRemove, then one POST per entry of salesRepsToAdd. Only the entry's ID is
        /// sent.
        /// </summary>
        public void SendClientToSalesRepUpdate(Guid clientID, NameGUIDList salesRepsToAdd, List<Guid> salesRepsToRemove)
        {
            foreach (var salesRep in salesRepsToRemove)
            {
                SendDeleteMessage(ApiMessageKeyType.ClientShipAddress, clientID.ToString(), $"fenmero/v1/clienttosalesrep?clientId={clientID}&SalesRepID={salesRep}");
            }

            foreach (NameGUID salesRep in salesRepsToAdd)
            {
                var body = JsonConvert.SerializeObject(
                    new
                    {
                        clientId = clientID,
                        salesRepId = salesRep.ID
                    },
                    new JsonSerializerSettings() { Formatting = Formatting.Indented }
                );
                SendUpdateMessage(ApiMessageKeyType.ClientShipAddress, clientID.ToString(), "fenmero/v1/clienttosalesrep", body);
            }
        }

        /// <summary>
        /// lastUpdated is stamped from the local clock when the body is built, not read from the
        /// segment, and order is always 0. Convert.ToDateTime on a DateTime returns the same value.
        /// IsDefault becomes 0 or 1.
        /// </summary>
        public void SendBusinessSegmentUpdate(BusinessSegment segment)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    id = segment.ID,
                    code = segment.Code,
                    isDefault = Convert.ToInt16(segment.IsDefault),
                    name = segment.Name,
                    securitySetting = segment.SecuritySetting,
                    lastUpdated = Convert.ToDateTime(DateTime.Now),
                    order = 0
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.BusinessSegment, segment.ID.ToString(), "fenmero/v1/businesssegment", body);
        }

        /// <summary>
        /// Unlike most senders, IsDefault is passed without Convert.ToInt16, so its JSON form
        /// follows the property's own type.
        /// </summary>
        public void SendOrderTypeUpdate(OrderType order)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    id = order.ID,
                    displayName = order.DisplayName,
                    hardcodedType = order.HardcodedType,
                    isDefault = order.IsDefault,
                    securitySetting = order.SecuritySetting
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.OrderType, order.ID.ToString(), "fenmero/v1/ordertype", body);
        }

        /// <summary>
        /// The user id serves both as the message key and as the last path segment.
        /// </summary>
        public void SendUserDelete(Guid userID)
        {
            SendDeleteMessage(ApiMessageKeyType.FENMEROUserUpdate, userID.ToString(), $"fenmero/v1/user/{userID.ToString()}");
        }

        /// <summary>
        /// Mirrors SendGroupToApplicationUpdate for a user: deletes for appsToRemove go first, then
        /// one POST per id in appsToAdd, all keyed by the user id.
        /// </summary>
        public void SendUserToAppUpdate(Guid userID, List<Guid> appsToAdd, List<Guid> appsToRemove)
        {
            foreach (var appToRemove in appsToRemove)
            {
                SendDeleteMessage(ApiMessageKeyType.FENMEROUserToApplication, userID.ToString(), $"fenmero/v1/usertoapplication?userid={userID}&applicationid={appToRemove}");
            }

            foreach (var appToAdd in appsToAdd)
            {
                var body = JsonConvert.SerializeObject(
                    new
                    {
                        userId = userID,
                        applicationId = appToAdd,
                    },
                    new JsonSerializerSettings() { Formatting = Formatting.Indented });
                SendUpdateMessage(ApiMessageKeyType.FENMEROUserToApplication, userID.ToString(), "fenmero/v1/usertoapplication", body);
            }
        }

        /// <summary>
        /// Copies user DataRow columns by name into the body. A name the row's table lacks makes
        /// the DataRow indexer throw before anything is queued, so the row must come from a table
        /// with every listed column. Null columns hold DBNull, which Json.NET writes as null.
        /// ManufSalesRepID is filled from the GroupID column, and the password argument is placed
        /// in the body as given.
        /// </summary>
        public void SendUserUpdate(DataRow user, bool isUpdate, string password)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    guid = user["userid"],
                    userid = user["userid"],
                    username = user["UserName"],
                    password = password,
                    QuoteHeaderConfig = user["QuoteHeaderConfig"],
                    LastUpdated = user["LastUpdated"],
                    LastServerLogin = user["LastServerLogin"],
                    bSuperUser = user["bSuperUser"],
                    FullName = user["FullName"],
                    Email = user["Email"],
                    Manufacturer = user["Manufacturer"],
                    SecurityXML = user["SecurityXML"],
                    ManufSalesRepID = user["GroupID"],
                    userFirstName = user["userFirstName"],
                    userLastName = user["userLastName"],
                    userPhone = user["userPhone"],
                    userFax = user["userFax"],
                    userAddress1 = user["userAddress1"],
                    userAddress2 = user["userAddress2"],
                    userCity = user["userCity"],
                    userState = user["userState"],
                    userZip = user["userZip"],
                    userProjects = user["userProjects"],
                    MinMarkupPct = user["MinMarkupPct"],
                    MaxMarkupPct = user["MaxMarkupPct"],
                    MinMarkupAmt = user["MinMarkupAmt"],
                    MaxMarkupAmt = user["MaxMarkupAmt"],
                    TwoStepMarkupAmt = user["TwoStepMarkupAmt"],
                    TwoStepMarkupPct = user["TwoStepMarkupPct"],
                    LastMsgOfTheDayUpdated = user["LastMsgOfTheDayUpdated"],
                    CompanyName = user["CompanyName"],
                    CompanyAddress1 = user["CompanyAddress1"],
                    CompanyAddress2 = user["CompanyAddress2"],
                    CompanyAddress3 = user["CompanyAddress3"],
                    CompanyCity = user["CompanyCity"],
                    CompanyState = user["CompanyState"],
                    CompanyFax = user["CompanyFax"],
                    CompanyPhone = user["CompanyPhone"],
                    CompanyZip = user["CompanyZip"],
                    CompanyEmail = user["CompanyEmail"],
                    MarkupDisplayType = user["MarkupDisplayType"],
                    UpdatePermissions = user["UpdatePermissions"],
                    Status = user["Status"],
                    SalesRepID = user["SalesRepID"],
                    WindowStoreDefaultID = user["WindowStoreDefaultID"],
                    BusinessSegmentDefaultID = user["BusinessSegmentDefaultID"],
                    ClientDefaultID = user["ClientDefaultID"],
                    Custom1 = user["Custom1"],
                    Custom2 = user["Custom2"],
                    Custom3 = user["Custom3"],
                    Custom4 = user["Custom4"],
                    DealerAdmin = user["DealerAdmin"],
                    UserNamePrefix = user["UserNamePrefix"],
                    PasswordExpirationDate = user["PasswordExpirationDate"],
                    CustomDBLastUpdate = user["CustomDBLastUpdate"],
                    ContactID = user["ContactID"],
                    ContactName = user["ContactName"],
                    Engineer = user["Engineer"],
                    Custom5 = user["Custom5"],
                    Custom6 = user["Custom6"],
                    CacheOptionsComp = user["CacheOptionsComp"],
                    RemoteSQLServerID = user["RemoteSQLServerID"],
                    Schedulable = user["Schedulable"],
                    LastDataModified = user["LastDataModified"],
                    ResourceSchedulingContactType = user["ResourceSchedulingContactType"],
                    UserContext = user["UserContext"],
                    TwoStep = user["TwoStep"],
                    LastLoginTerminalServer = user["LastLoginTerminalServer"],
                    CellPhone = user["CellPhone"],
                    IntegrationID = user["IntegrationID"],
                    ManufacturerRestrictedClients = user["ManufacturerRestrictedClients"],
                    CompanyLogo = user["CompanyLogo"],
                    EULAVersion = user["EULAVersion"],
                    PrintHeaderLastUpdated = user["PrintHeaderLastUpdated"],
                    LastClientGrpChngViewed = user["LastClientGrpChngViewed"],
                    Salt = user["Salt"],
                    HashedPassword = user["HashedPassword"]
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            // The key is read through "UserID" while the body uses "userid". DataRow name lookup
            // falls back to a case-insensitive match, so both reach the same column when only one
            // such column exists.
            SendUpdateMessage(ApiMessageKeyType.FENMEROUserUpdate, user["UserID"].ToString(), "fenmero/v1/user", body);
        }

        /// <summary>
        /// Sends only the id and name, keyed by the territory id.
        /// </summary>
        public void SendSalesTerritoryUpdate(SalesTerritory territory)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    id = territory.ID,
                    name = territory.Name
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.SalesTerritory, territory.ID.ToString(), "fenmero/v1/salesterritory", body);
        }

        /// <summary>
        /// AlwaysVisible is the only flag and is sent as 0 or 1. The day and percent values are
        /// copied as they are.
        /// </summary>
        public void SendPayTermsUpdate(PayTerms payTerm)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    payTermsID = payTerm.PayTermsID,
                    abbrev = payTerm.Abbrev,
                    alwaysVisible = Convert.ToInt16(payTerm.AlwaysVisible),
                    discountDay = payTerm.DiscountDay,
                    discountPct = payTerm.DiscountPct,
                    invoiceDay = payTerm.InvoiceDay,
                    notes = payTerm.Notes,
                    payTermsCode = payTerm.PayTermsCode,
                    terms = payTerm.Terms,
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.PaymentTerms, payTerm.PayTermsID.ToString(), "fenmero/v1/payterm", body);
        }

        /// <summary>
        /// The branch id is sent as both guid and shippingBranchID. IsActive becomes 0 or 1, and
        /// ParentBranchID is copied unchanged.
        /// </summary>
        public void SendShippingBranchUpdate(ShippingBranch branch)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    guid = branch.ShippingBranchID,
                    shippingBranchID = branch.ShippingBranchID,
                    name = branch.Name,
                    address1 = branch.Address1,
                    address2 = branch.Address2,
                    city = branch.City,
                    state = branch.State,
                    zip = branch.Zip,
                    countryID = branch.CountryID,
                    email = branch.Email,
                    fax = branch.Fax,
                    phone = branch.Phone,
                    isActive = Convert.ToInt16(branch.IsActive),
                    parentBranchID = branch.ParentBranchID,
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );

            SendUpdateMessage(ApiMessageKeyType.ShippingBranch, branch.ShippingBranchID.ToString(), "fenmero/v1/shippingbranch", body);
        }

        /// <summary>
        /// Sends each contact as its own update keyed by its contact id. When forClient is true, a
        /// second message links that contact to clientID; when it is false, clientID is not used.
        /// Three contacts with forClient true give six messages, in the order contact, link,
        /// contact, link, contact, link.
        /// </summary>
        public void SendClientContactsUpdate(ClientContactList contacts, bool forClient, Guid clientID)
        {
            foreach (var contact in contacts)
            {
                var body = JsonConvert.SerializeObject(
                    new
                    {
                        clientContactID = contact.ClientContactID,
                        email = contact.Email,
                        fax = contact.Fax,
                        mobilePhone = contact.MobilePhone,
                        name = contact.Name,
                        phone = contact.Phone,
                        role = contact.Role,
                        sendOrderAckToThisFax = Convert.ToInt16(contact.SendOrderAckToThisFax)
                    },
                    new JsonSerializerSettings() { Formatting = Formatting.Indented }
                );
                SendUpdateMessage(ApiMessageKeyType.ClientContact, contact.ClientContactID.ToString(), "fenmero/v1/clientcontact", body);

                if (forClient)
                {
                    var contactBody = JsonConvert.SerializeObject(
                        new
                        {
                            clientId = clientID,
                            clientContactId = contact.ClientContactID,
                        },
                        new JsonSerializerSettings() { Formatting = Formatting.Indented });
                    // The link message is keyed with Guid.Empty rather than with the client or
                    // contact id. The ids travel only in the body.
                    SendUpdateMessage(ApiMessageKeyType.ClientContact, Guid.Empty.ToString(), "fenmero/v1/clienttoclientcontact", contactBody);
                }
            }
        }

        /// <summary>
        /// ExtraFields is read at indexes 0 through 4, so it needs at least five entries. TwoStep
        /// becomes 0 or 1. The address id is the message key.
        /// </summary>
        public void SendClientShipAddressUpdate(ClientShipData shipAddress)
        {
            var body = JsonConvert.SerializeObject(
                new
                {
                    id = shipAddress.ID,
                    address1 = shipAddress.Address1,
                    address2 = shipAddress.Address2,
                    address3 = shipAddress.Address3,
                    city = shipAddress.City,
                    clientID = shipAddress.ClientID,
                    clientTaxCodeID = shipAddress.ClientTaxCodeID,
                    comment = shipAddress.Comment,
                    country = shipAddress.Country,
                    county = shipAddress.County,
                    dropNumber = shipAddress.DropNumber,
                    email = shipAddress.Email,
                    extraData = shipAddress.ExtraData,
                    extraField1 = shipAddress.ExtraFields[0],
                    extraField2 = shipAddress.ExtraFields[1],
                    extraField3 = shipAddress.ExtraFields[2],
                    extraField4 = shipAddress.ExtraFields[3],
                    extraField5 = shipAddress.ExtraFields[4],
                    fax = shipAddress.Fax,
                    integrationID = shipAddress.IntegrationID,
                    mobilePhone = shipAddress.MobilePhone,
                    name = shipAddress.Name,
                    phone = shipAddress.Phone,
                    price_AdjustmentFactor = shipAddress.PriceAdjustmentFactor,
                    routeCode = shipAddress.RouteCode,
                    shipLeadTime = shipAddress.ShipLeadTime, 
                    shippingBranchID = shipAddress.ShippingBranchID,
                    shippingMethodID = shipAddress.ShippingMethodID,
                    state = shipAddress.State,
                    tax1 = shipAddress.Tax1,
                    tax2 = shipAddress.Tax2,
                    twoStep = Convert.ToInt16(shipAddress.TwoStep),
                    zip = shipAddress.Zip,
                    shipZone = shipAddress.ShipZone // This property is deprecated
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );
            SendUpdateMessage(ApiMessageKeyType.ClientShipAddress, shipAddress.ID.ToString(), "fenmero/v1/clientsshipaddress", body);
        }

        /// <summary>
        /// Builds the full client body. Optional values start as DBNull.Value and are replaced only
        /// when the client holds a real value, and each field has its own test for "unset". For
        /// example, MinMarkupPct -1 gives minMarkupPct null while 0 is sent as 0, and
        /// ClientTaxCodeID 0 gives null. Plain strings fall back to an empty string instead of
        /// null. The tax id comes from GetConfiguratorClientInfo, not from the ClientData.
        /// </summary>
        public void SendClientUpdate(ClientData client)
        {
            // Get some fields not on the client data.
            object clientMinMarkupPct = DBNull.Value;
            // Each slot starts as DBNull so that an unset value reaches the body as null rather
            // than as a default number or an empty string.
            object clientMaxMarkupPct = DBNull.Value;
            object clientMinMarkupAmt = DBNull.Value;
            object clientMaxMarkupAmt = DBNull.Value;
            object clientOrderIntegrationClass = DBNull.Value;
            object clientOrderIntegrationAssembly = DBNull.Value;
            object clientOrderIntegrationCaption = DBNull.Value;
            object clientOrderAckEDIDirectory = DBNull.Value;
            object clientOrderAckEDIClass = DBNull.Value;
            object clientOrderAckEDIAssembly = DBNull.Value;
            object clientInvoiceEDIPath = DBNull.Value;
            object clientInvoiceEDIClass = DBNull.Value;
            object clientInvoiceEDIAssembly = DBNull.Value;
            object clientTwoStepDefaultRetentionPct = DBNull.Value;
            object clientTwoStepDefaultHeldItemDeliveryMethod = DBNull.Value;
            object clientTwoStepRetentionBillDateTimespan = DBNull.Value;
            object clientTwoStepRequiresRetention = DBNull.Value;
            object clientSalesRepID = DBNull.Value;
            object clientIntegrationGroup = DBNull.Value;
            object clientSalesTerritoryID = DBNull.Value;
            object clientQuoteClientMarkupSetupCharge = DBNull.Value;
            object clientUseCustomerListPriceCodes = DBNull.Value;
            object clientReleaseScreensOption = DBNull.Value;
            object clientCurrencyID = DBNull.Value;
            object clientDefaultShipAddressID = DBNull.Value;
            object clientTax1 = DBNull.Value;
            object clientTax2 = DBNull.Value;
            object clientClientTaxCodeID = DBNull.Value;
            object clientTaxID = DBNull.Value;

            // Only TaxID is taken from this lookup; every other value comes from the client
            // argument.
            ClientInfo clientInfo = GetConfiguratorClientInfo(client.ClientID);

            // A null or empty TaxID leaves taxID null.
            if (!string.IsNullOrEmpty(clientInfo.TaxID))
            {
                clientTaxID = clientInfo.TaxID;
            }

            // -1 marks an unset markup or tax value. Any other number is sent, including 0 and
            // negatives other than -1.
            if (client.MinMarkupPct != -1)
            {
                clientMinMarkupPct = client.MinMarkupPct;
            }

            if (client.MaxMarkupPct != -1)
            {
                clientMaxMarkupPct = client.MaxMarkupPct;
            }

            if (client.MinMarkupAmt != -1)
            {
                clientMinMarkupAmt = client.MinMarkupAmt;
            }

            if (client.MaxMarkupAmt != -1)
            {
                clientMaxMarkupAmt = client.MaxMarkupAmt;
            }

            if (client.Tax1 != -1)
            {
                clientTax1 = client.Tax1;
            }

            if (client.Tax2 != -1)
            {
                clientTax2 = client.Tax2;
            }

            // Tax code and sales territory ids count only when positive, so an id of 0 or below is
            // sent as null.
            if (client.ClientTaxCodeID > 0)
            {
                clientClientTaxCodeID = client.ClientTaxCodeID;
            }

            // Guid.Empty stands for no default ship address and is sent as null.
            if (client.DefaultShipAddressID != Guid.Empty)
            {
                clientDefaultShipAddressID = client.DefaultShipAddressID;
            }
            // For ReleaseScreensOption and CurrencyID, 0 means unset. A set currency is sent as an
            // int through Convert.ToInt32.
            if (client.ReleaseScreensOption != 0)
            {
                clientReleaseScreensOption = client.ReleaseScreensOption;
            }
            if (client.CurrencyID != 0)
            {
                clientCurrencyID = Convert.ToInt32(client.CurrencyID);
            }
            // Only true is sent; false becomes null rather than false.
            if (client.UseCustomerListPriceCodes)
            {
                clientUseCustomerListPriceCodes = true;
            }

            if (client.QuoteClientMarkupSetupCharge != 0)
            {
                clientQuoteClientMarkupSetupCharge = client.QuoteClientMarkupSetupCharge;
            }
            else
            {
                clientQuoteClientMarkupSetupCharge = 0;
            }

            if (client.SalesTerritoryID > 0)
            {
                clientSalesTerritoryID = client.SalesTerritoryID;
            }

            if (!string.IsNullOrEmpty(client.IntegrationGroup))
            {
                clientIntegrationGroup = client.IntegrationGroup;
            }

            if (client.SalesRepID != Guid.Empty)
            {
                clientSalesRepID = client.SalesRepID;
            }

            // RequiresRetention is sent as true or as null. The three two-step values below are
            // sent only when positive, so a value of 0 becomes null.
            if (client.RequiresRetention)
            {
                clientTwoStepRequiresRetention = client.RequiresRetention;
            }

            if (client.DefaultRetentionPct > 0)
            {
                clientTwoStepDefaultRetentionPct = client.DefaultRetentionPct;
            }

            if (client.DefaultHeldItemDeliveryMethod > 0)
            {
                clientTwoStepDefaultHeldItemDeliveryMethod = client.DefaultHeldItemDeliveryMethod;
            }

            if (client.RetentionBillDateTimespan > 0)
            {
                clientTwoStepRetentionBillDateTimespan = client.RetentionBillDateTimespan;
            }

            // EDI strings are tested for null only. An empty string is sent as empty, and only
            // null goes out as null.
            if (client.InvoiceEDIAssembly != null)
            {
                clientInvoiceEDIAssembly = client.InvoiceEDIAssembly;
            }

            if (client.InvoiceEDIClass != null)
            {
                clientInvoiceEDIClass = client.InvoiceEDIClass;
            }

            if (client.InvoiceEDIPath != null)
            {
                clientInvoiceEDIPath = client.InvoiceEDIPath;
            }

            if (client.OrderAckEDIAssembly != null)
            {
                clientOrderAckEDIAssembly = client.OrderAckEDIAssembly;
            }

            if (client.OrderAckEDIClass != null)
            {
                clientOrderAckEDIClass = client.OrderAckEDIClass;
            }

            if (client.OrderAckEDIDirectory != null)
            {
                clientOrderAckEDIDirectory = client.OrderAckEDIDirectory;
            }

            // Order integration strings must be both non-null and non-empty, so an empty string
            // becomes null here, unlike the EDI strings above.
            if (client.OrderIntegrationAssembly != null && client.OrderIntegrationAssembly.Length > 0)
            {
                clientOrderIntegrationAssembly = client.OrderIntegrationAssembly;
            }

            if (client.OrderIntegrationClass != null && client.OrderIntegrationClass.Length > 0)
            {
                clientOrderIntegrationClass = client.OrderIntegrationClass;
            }

            if (client.OrderIntegrationCaption != null && client.OrderIntegrationCaption.Length > 0)
            {
                clientOrderIntegrationCaption = client.OrderIntegrationCaption;
            }

            // Strings read straight from ClientData are coalesced to empty, never null. Flags go
            // out as numbers through Convert.ToInt16, ToInt32 or ToByte, each giving 1 for true.
            // Some keys differ from their sources: billCountry1 carries BillCounty,
            // purchaseOrderRequired carries PORequired, and
            // supportsCustomerProvidedCreditApplications carries ContractAdjustments. ExtraFields
            // is read at indexes 0 to 24, with extraField14 taken through STD_LIM_FIELDS (13), so
            // it needs at least 25 entries.
            var body = JsonConvert.SerializeObject(
                new
                {
                    clientID = client.ClientID,
                    clientName = !string.IsNullOrEmpty(client.ClientName) ? client.ClientName : string.Empty,
                    billName = !string.IsNullOrEmpty(client.BillName) ? client.BillName : string.Empty,
                    billAddress1 = !string.IsNullOrEmpty(client.BillAddress1) ? client.BillAddress1 : string.Empty,
                    billAddress2 = !string.IsNullOrEmpty(client.BillAddress2) ? client.BillAddress2 : string.Empty,
                    billAddress3 = !string.IsNullOrEmpty(client.BillAddress3) ? client.BillAddress3 : string.Empty,
                    billCity = !string.IsNullOrEmpty(client.BillCity) ? client.BillCity : string.Empty,
                    billState = !string.IsNullOrEmpty(client.BillState) ? client.BillState : string.Empty,
                    billZip = !string.IsNullOrEmpty(client.BillZip) ? client.BillZip : string.Empty,
                    billPhone = !string.IsNullOrEmpty(client.BillPhone) ? client.BillPhone : string.Empty,
                    billFax = !string.IsNullOrEmpty(client.BillFax) ? client.BillFax : string.Empty,
                    integrationID = !string.IsNullOrEmpty(client.IntegrationID) ? client.IntegrationID : string.Empty,
                    extraData = !string.IsNullOrEmpty(client.ExtraData) ? client.ExtraData : string.Empty,
                    minMarkupPct = clientMinMarkupPct,
                    maxMarkupPct = clientMaxMarkupPct,
                    minMarkupAmt = clientMinMarkupAmt,
                    maxMarkupAmt = clientMaxMarkupAmt,
                    securityXML = !string.IsNullOrEmpty(client.clientSecurityXML) ? client.clientSecurityXML : string.Empty,
                    tax1 = clientTax1,
                    tax2 = clientTax2,
                    comment = !string.IsNullOrEmpty(client.Comment) ? client.Comment : string.Empty,
                    clientTerms = !string.IsNullOrEmpty(client.ClientTerms) ? client.ClientTerms : string.Empty,
                    creditHold = Convert.ToInt16(client.CreditHold),
                    creditLimit = client.CreditLimit,
                    productionPriority = client.ProductionPriority,
                    billCountry = !string.IsNullOrEmpty(client.BillCountry) ? client.BillCountry : string.Empty,
                    status = client.Status,
                    defaultShipAddressID = clientDefaultShipAddressID,
                    needsAttention = Convert.ToInt32(client.NeedsAttention),
                    orderAckType = client.OrderAckType,
                    invoiceMethod = client.InvoiceMethod,
                    currencyCode = client.CurrencyCode,
                    email = client.Email,
                    markupType = client.MarkupType,
                    taxID = clientTaxID,
                    billTo = client.BillTo,
                    extraField1 = client.ExtraFields[0],
                    extraField2 = client.ExtraFields[1],
                    extraField3 = client.ExtraFields[2],
                    extraField4 = client.ExtraFields[3],
                    extraField5 = client.ExtraFields[4],
                    creditBalance = client.CreditBalance,
                    automaticOrderHold = Convert.ToInt32(client.AutomaticOrderHold),
                    prepayStatus = Convert.ToInt32(client.PrepayStatus),
                    useShipToFax = Convert.ToInt16(client.UseShipToFax),
                    clientTaxCodeID = clientClientTaxCodeID,
                    billCountry1 = client.BillCounty,
                    salesRepID = clientSalesRepID,
                    automaticOrderHoldDuration = client.AutomaticOrderHoldDuration,
                    purchaseOrderRequired = Convert.ToByte(client.PORequired),
                    supportsCustomerProvidedCreditApplications = Convert.ToByte(client.ContractAdjustments),
                    installation = Convert.ToByte(client.Installation),
                    clientHasCreditLimit = Convert.ToInt16(client.ClientHasCreditLimit),
                    customUpcharge = client.CustomUpcharge,
                    requireQuoteVerification = Convert.ToInt16(client.RequireQuoteVerification),
                    extraField6 = client.ExtraFields[5], // These are the defaults.
                    extraField7 = client.ExtraFields[6], // These are the defaults.
                    extraField8 = client.ExtraFields[7], // These are the defaults.
                    extraField9 = client.ExtraFields[8], // These are the defaults.
                    extraField10 = client.ExtraFields[9], // These are the defaults.
                    extraField11 = client.ExtraFields[10], // These are the defaults.
                    extraField12 = client.ExtraFields[11], // These are the defaults.
                    extraField13 = client.ExtraFields[12], // These are the defaults.
                    extraField14 = client.ExtraFields[STD_LIM_FIELDS], // These are the defaults.
                    extraField15 = client.ExtraFields[14], // These are the defaults.
                    dealerClientType = client.DealerClientType,
                    extraField16 = client.ExtraFields[15], // These are the user configurable ones.
                    extraField17 = client.ExtraFields[16],
                    extraField18 = client.ExtraFields[17],
                    extraField19 = client.ExtraFields[18],
                    extraField20 = client.ExtraFields[19],
                    extraField21 = client.ExtraFields[20],
                    extraField22 = client.ExtraFields[21],
                    extraField23 = client.ExtraFields[22],
                    extraField24 = client.ExtraFields[23],
                    extraField25 = client.ExtraFields[24],
                    currencyID = clientCurrencyID,
                    lastPricingUpdate = client.LastPricingUpdate,
                    releaseScreensOption = clientReleaseScreensOption,
                    useCustomerListPriceCodes = clientUseCustomerListPriceCodes,
                    salesTerritoryID = clientSalesTerritoryID,
                    setupCharge = Convert.ToDouble(clientQuoteClientMarkupSetupCharge),
                    integrationGroup = clientIntegrationGroup,
                    testDealer = Convert.ToInt16(client.UsedForTesting),
                    twoStepRequiresRetention = clientTwoStepRequiresRetention,
                    twoStepDefaultRetentionPct = clientTwoStepDefaultRetentionPct,
                    twoStepDefaultHeldItemDeliveryMethod = clientTwoStepDefaultHeldItemDeliveryMethod,
                    twoStepRetentionBillDateTimespan = clientTwoStepRetentionBillDateTimespan,
                    invoiceEDIAssembly = clientInvoiceEDIAssembly,
                    invoiceEDIClass = clientInvoiceEDIClass,
                    invoiceEDIPath = clientInvoiceEDIPath,
                    orderAckEDIAssembly = clientOrderAckEDIAssembly,
                    orderAckEDIClass = clientOrderAckEDIClass,
                    orderAckEDIDirectory = clientOrderAckEDIDirectory,
                    twoStep = Convert.ToInt16(client.TwoStep),
                    autoInvoice = Convert.ToInt16(client.AutoInvoice),
                    autoSendInvoice = Convert.ToInt16(client.AutoSendInvoice),
                    orderIntegrationAssembly = clientOrderIntegrationAssembly,
                    orderIntegrationClass = clientOrderIntegrationClass,
                    orderIntegrationCaption = clientOrderIntegrationCaption,
                    allowTwoStepCompanyDiscounts = Convert.ToInt16(client.AllowTwoStepCompanyDiscounts),
                    billMobilePhone = client.BillMobilePhone,
                    enableAutoGenerateSentQuoteXMLFile = Convert.ToInt16(client.EnableAutoGenerateSentQuoteXMLFile)
                },
                new JsonSerializerSettings() { Formatting = Formatting.Indented }
            );
            // Keyed by the client id. The whole client goes out as one POST, so every field above
            // is resent on each update.
            SendUpdateMessage(ApiMessageKeyType.Client, client.ClientID.ToString(), "fenmero/v1/client", body);
        }

        /// <summary>
        /// Counterpart of SendUpdateMessage for removals. No body or verb is passed, only the key
        /// type, the key value and a path that carries the record's id or query values. It takes
        /// its own connection, which is disposed when the using block ends.
        /// </summary>
        public void SendDeleteMessage(ApiMessageKeyType keyType, string keyValue, string path)
        {
            using (var connection = GetSqlConnection())
            {
                ApiMessageQueueDataAccess.SendDeleteMessage(connection, keyType, keyValue, path);
            }
        }

        /// <summary>
        /// The group id serves both as the key and as the path segment.
        /// </summary>
        public void SendGroupDelete(Guid groupID)
        {
            SendDeleteMessage(ApiMessageKeyType.GroupUpdate, groupID.ToString(), $"fenmero/v1/group/{groupID.ToString()}");
        }

        /// <summary>
        /// The name is URL-encoded for the query string so spaces and symbols stay inside the name
        /// value; for example, "Edit &amp; View" becomes Edit+%26+View. The message key keeps the
        /// raw name.
        /// </summary>
        private void SendSecurityPermissionDelete(string securityPermissionName)
        {
            SendDeleteMessage(ApiMessageKeyType.SecuritySetting, securityPermissionName, $"fenmero/v1/securitysetting?name={System.Web.HttpUtility.UrlEncode(securityPermissionName)}");
        }

        /// <summary>
        /// The address id serves both as the message key and as the path segment, matching the key
        /// that SendClientShipAddressUpdate uses for the same address.
        /// </summary>
        public void SendClientShipAddressDelete(Guid id)
        {
            SendDeleteMessage(ApiMessageKeyType.ClientShipAddress, id.ToString(), $"fenmero/v1/clientsshipaddress/{id.ToString()}");
        }
    }
}
